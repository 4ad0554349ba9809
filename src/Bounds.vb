''' <summary>
''' Groups four unsigned edge values, Left, Top, Right and Bottom, into one value.
''' </summary>
Friend Structure Bounds
    Public Left As UInteger
    Public Top As UInteger
    Public Right As UInteger
    Public Bottom As UInteger
End Structure
