''' <summary>
''' Numbers four view styles, from Compact at 0 to Icons at 3.
''' </summary>
Public Enum ViewMode As Integer
    Compact = 0
    Detailed = 1
    Tiles = 2
    Icons = 3
End Enum
