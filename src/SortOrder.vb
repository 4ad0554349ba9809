''' <summary>
''' Numbers four sort choices: ascending, descending, unsorted and a default.
''' </summary>
Public Enum SortOrder As Integer
    Ascending = 0
    Descending = 1
    Unsorted = 2
    [Default] = 3
End Enum
