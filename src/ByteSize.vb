''' <summary>Formats a count of bytes in the unit that fits it, such as "3.4 MB".</summary>
Public Class ByteSize
    Public Enum Unit
        Bytes
        Auto
    End Enum

    Private Shared ReadOnly Units As String() = {"bytes", "KB", "MB", "GB"}

    ''' <summary>format is a number format such as "0.0"; Nothing gives two decimals.</summary>
    Public Shared Function Format(size As Long, numberFormat As String, unit As Unit) As String
        Dim value As Double = size
        Dim index = 0
        If unit = ByteSize.Unit.Auto Then
            Do While value >= 1024 AndAlso index < Units.Length - 1
                value /= 1024
                index += 1
            Loop
        End If
        Return value.ToString(If(index = 0, "0", If(numberFormat, "0.00"))) & " " & Units(index)
    End Function
End Class
