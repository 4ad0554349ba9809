''' <summary>
''' Numbers six item states, from Idle at 0 to Failed at 5.
''' </summary>
Public Enum ItemState As Integer
    Idle = 0
    Starting = 1
    Running = 2
    Paused = 3
    Stopped = 4
    Failed = 5
End Enum
