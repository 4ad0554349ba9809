''' <summary>
''' Numbers fifteen slots, 0 through 14, naming only slots 10 and 13 by purpose.
''' </summary>
Public Enum ItemSlot As Integer
    Slot0 = 0
    Slot1 = 1
    Slot2 = 2
    Slot3 = 3
    Slot4 = 4
    Slot5 = 5
    Slot6 = 6
    Slot7 = 7
    Slot8 = 8
    Slot9 = 9
    DownloadHost = 10
    Slot11 = 11
    Slot12 = 12
    FileSaveDialog = 13
    Slot14 = 14
End Enum
