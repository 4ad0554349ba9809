' Parses a byte response: a fixed ASCII header, then NUL-terminated key=value records ending at a
' record that starts with a zero byte. It stores the pairs in a dictionary and throws unless
' "Successful" equals "1".
Imports System.Text

Public Class ProtocolResponse

    Private values As New Dictionary(Of String, String)

    Public Sub New(ByVal output As Byte())

        If Encoding.ASCII.GetString(output, 0, "Dranotia Application Services Protocol;".Length) <> "Dranotia Application Services Protocol;" Then Throw New Exception("Bad header")

        ' The +1 skips one byte after the header, so records start at header length plus one.
        Dim i As Integer = "Dranotia Application Services Protocol;".Length + 1
        Do

            ' If the bytes end before a zero byte at a record start, output(i) throws
            ' IndexOutOfRangeException.
            If output(i) = &H0 Then Exit Do
            Dim terminatorIndex As Integer = Array.IndexOf(Of Byte)(output, &H0, i)
            If terminatorIndex = -1 Then Throw New Exception("Terminator not found")
            ' For "a=1" plus NUL at i, equalsIndex is i+1 and terminatorIndex is i+3, giving key
            ' "a" and a value of length 3-1-1 = 1, "1".
            Dim equalsIndex As Integer = Array.IndexOf(Of Byte)(output, &H3D, i)
            Dim newKey As String = Encoding.ASCII.GetString(output, i, equalsIndex - i)
            Dim newValue As String = Encoding.ASCII.GetString(output, equalsIndex + 1, terminatorIndex - equalsIndex - 1)
            ' A repeated key makes Dictionary.Add throw.
            values.Add(newKey, newValue)
            i = terminatorIndex + 1
        Loop

        ' A response without "Successful" throws KeyNotFoundException from the indexer, not this
        ' message.
        If Me("Successful") <> "1" Then
            Throw New Exception("Successful tag not received")
        End If

    End Sub

    Default Public ReadOnly Property GetValue(ByVal key As String) As String
        Get
            ' A missing key throws KeyNotFoundException, so callers can check HasKey first.
            Return values(key)
        End Get
    End Property

    Public Function HasKey(ByVal key As String) As Boolean
        Return values.ContainsKey(key)
    End Function

End Class
