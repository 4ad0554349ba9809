' STAND-IN helper for the WMPLib stand-in (see WindowsMediaPlayer.vb): finds the bitrate of the first
' MPEG audio frame header in a stream, after any ID3v2 tag, so network.bitRate has a value as a real
' player's would. Not part of the real WMPLib.
Option Strict Off
Option Explicit On

Namespace Global.WMPLib

    Friend NotInheritable Class Mp3Probe

        ' How many bytes after the ID3v2 tag are searched for a frame header.
        Private Const SearchLimit As Integer = 65536

        ' kbps by bitrate index 1 to 14.
        Private Shared ReadOnly V1L1 As Integer() = {32, 64, 96, 128, 160, 192, 224, 256, 288, 320, 352, 384, 416, 448}
        Private Shared ReadOnly V1L2 As Integer() = {32, 48, 56, 64, 80, 96, 112, 128, 160, 192, 224, 256, 320, 384}
        Private Shared ReadOnly V1L3 As Integer() = {32, 40, 48, 56, 64, 80, 96, 112, 128, 160, 192, 224, 256, 320}
        Private Shared ReadOnly V2L1 As Integer() = {32, 48, 56, 64, 80, 96, 112, 128, 144, 160, 176, 192, 224, 256}
        Private Shared ReadOnly V2L23 As Integer() = {8, 16, 24, 32, 40, 48, 56, 64, 80, 96, 112, 128, 144, 160}

        Private ReadOnly _window As New List(Of Byte)
        Private _tagChecked As Boolean
        Private _skip As Long
        Private _scanFrom As Integer

        ''' <summary>The first frame's bitrate in kbps, or 0.</summary>
        Public Kbps As Integer

        ''' <summary>True once a header was found or the search gave up.</summary>
        Public Settled As Boolean

        Public Sub Feed(ByVal buffer As Byte(), ByVal count As Integer)
            Dim i As Integer = 0
            Do While i < count AndAlso Not Settled
                If _skip > 0 Then
                    Dim n = CInt(Math.Min(_skip, count - i))
                    _skip -= n
                    i += n
                    Continue Do
                End If
                _window.Add(buffer(i))
                i += 1
                If Not _tagChecked Then
                    If _window.Count < 10 Then Continue Do
                    _tagChecked = True
                    If _window(0) = AscW("I"c) AndAlso _window(1) = AscW("D"c) AndAlso _window(2) = AscW("3"c) Then
                        ' ID3v2: 10 byte header with a syncsafe size, and a 10 byte footer when flag 0x10 is set.
                        _skip = (CLng(_window(6) And &H7F) << 21) Or (CLng(_window(7) And &H7F) << 14) Or
                                (CLng(_window(8) And &H7F) << 7) Or CLng(_window(9) And &H7F)
                        If (_window(5) And &H10) <> 0 Then _skip += 10
                        _window.Clear()
                    End If
                End If
            Loop
            If _tagChecked Then Scan()
        End Sub

        Private Sub Scan()
            Do While Not Settled AndAlso _scanFrom + 4 <= _window.Count
                Dim found = ParseHeader(_window(_scanFrom), _window(_scanFrom + 1), _window(_scanFrom + 2), _window(_scanFrom + 3))
                If found > 0 Then
                    Kbps = found
                    Settled = True
                    Return
                End If
                _scanFrom += 1
            Loop
            If _window.Count >= SearchLimit Then Settled = True
        End Sub

        ''' <summary>The bitrate in kbps of an MPEG audio frame header, or 0 when these bytes are none.</summary>
        Public Shared Function ParseHeader(ByVal b0 As Byte, ByVal b1 As Byte, ByVal b2 As Byte, ByVal b3 As Byte) As Integer
            If b0 <> &HFF OrElse (b1 And &HE0) <> &HE0 Then Return 0
            Dim version = (b1 >> 3) And 3     ' 3 = MPEG 1, 2 = MPEG 2, 0 = MPEG 2.5, 1 reserved
            Dim layer = (b1 >> 1) And 3       ' 3 = layer I, 2 = layer II, 1 = layer III, 0 reserved
            Dim index = (b2 >> 4) And &HF     ' 0 = free format, 15 = bad
            Dim sampleRate = (b2 >> 2) And 3  ' 3 reserved
            Dim emphasis = b3 And 3           ' 2 reserved
            If version = 1 OrElse layer = 0 OrElse index = 0 OrElse index = 15 OrElse sampleRate = 3 OrElse emphasis = 2 Then Return 0
            Dim table As Integer()
            If version = 3 Then
                table = If(layer = 3, V1L1, If(layer = 2, V1L2, V1L3))
            Else
                table = If(layer = 3, V2L1, V2L23)
            End If
            Return table(index - 1)
        End Function

    End Class

End Namespace
