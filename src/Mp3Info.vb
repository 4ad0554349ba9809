''' <summary>
''' Bitrate and duration of an MP3, read from the first MPEG audio Layer III frame header found in
''' the start of the file.
''' </summary>
Public Class Mp3Info
    ' Layer III bitrates in kbps by the header's bitrate index. Index 0 (free format) and 15 (bad)
    ' are refused.
    Private Shared ReadOnly Mpeg1Bitrates As Integer() = {0, 32, 40, 48, 56, 64, 80, 96, 112, 128, 160, 192, 224, 256, 320}
    Private Shared ReadOnly Mpeg2Bitrates As Integer() = {0, 8, 16, 24, 32, 40, 48, 56, 64, 80, 96, 112, 128, 144, 160}
    ' Sample rates in Hz by the version bits (0 = MPEG-2.5, 1 is reserved, 2 = MPEG-2, 3 = MPEG-1)
    ' and the sample rate index (3 is reserved).
    Private Shared ReadOnly SampleRates As Integer()() = {New Integer() {11025, 12000, 8000}, Nothing, New Integer() {22050, 24000, 16000}, New Integer() {44100, 48000, 32000}}

    Public IsParsed As Boolean
    ''' <summary>In kbps.</summary>
    Public Bitrate As Integer
    ''' <summary>In seconds.</summary>
    Public Duration As Integer
    ''' <summary>The length of the whole file in bytes.</summary>
    Public Size As Long

    ''' <summary>
    ''' Finds the first frame header in the first length bytes of buffer. A header counts only when
    ''' the next frame starts inside those bytes with a header too, so a false sync does not pass.
    ''' totalLength is the length of the whole file. A Xing or Info header in the first frame gives
    ''' the frame count, and so the duration and the average bitrate of a VBR file.
    ''' </summary>
    Public Sub Parse(buffer As Byte(), length As Integer, totalLength As Integer)
        For offset = 0 To length - 4
            Dim kbps, sampleRate As Integer
            Dim frameLength = ReadHeader(buffer, offset, kbps, sampleRate)
            If frameLength = 0 Then Continue For
            If offset + frameLength + 4 > length OrElse ReadHeader(buffer, offset + frameLength, 0, 0) = 0 Then Continue For

            Dim isMpeg1 = sampleRate >= 32000
            Dim audioBytes As Long = totalLength - offset
            Dim seconds = audioBytes * 8 / (kbps * 1000)
            ' The Xing/Info tag follows the side information: 17 or 32 bytes for MPEG-1 (mono or
            ' not), 9 or 17 for MPEG-2.
            Dim isMono = buffer(offset + 3) >> 6 = 3
            Dim tag = offset + 4 + If(isMpeg1, If(isMono, 17, 32), If(isMono, 9, 17))
            If tag + 12 <= length Then
                Dim id = Text.Encoding.ASCII.GetString(buffer, tag, 4)
                If (id = "Xing" OrElse id = "Info") AndAlso (ReadInt32(buffer, tag + 4) And 1) <> 0 Then
                    seconds = ReadInt32(buffer, tag + 8) * If(isMpeg1, 1152, 576) / sampleRate
                    kbps = CInt(audioBytes * 8 / seconds / 1000)
                End If
            End If
            Bitrate = kbps
            Duration = CInt(seconds)
            Size = totalLength
            IsParsed = True
            Return
        Next
    End Sub

    ''' <summary>
    ''' Checks the Layer III frame header at offset and returns the frame's length in bytes with its
    ''' bitrate (kbps) and sample rate, or 0 when the bytes are no valid header.
    ''' </summary>
    Private Shared Function ReadHeader(b As Byte(), offset As Integer, ByRef kbps As Integer, ByRef sampleRate As Integer) As Integer
        ' 11 sync bits, then version (2 bits), layer (2 bits, 1 = Layer III), protection bit;
        ' bitrate index (4 bits), sample rate index (2 bits), padding bit.
        If b(offset) <> &HFF OrElse (b(offset + 1) And &HE0) <> &HE0 Then Return 0
        Dim version = (b(offset + 1) >> 3) And 3
        Dim layer = (b(offset + 1) >> 1) And 3
        Dim bitrateIndex = b(offset + 2) >> 4
        Dim rateIndex = (b(offset + 2) >> 2) And 3
        If version = 1 OrElse layer <> 1 OrElse bitrateIndex = 0 OrElse bitrateIndex = 15 OrElse rateIndex = 3 Then Return 0
        kbps = If(version = 3, Mpeg1Bitrates, Mpeg2Bitrates)(bitrateIndex)
        sampleRate = SampleRates(version)(rateIndex)
        Dim padding = (b(offset + 2) >> 1) And 1
        ' A frame holds 1152 samples (MPEG-1) or 576 (MPEG-2 and 2.5): 144 or 72 bytes per kbps.
        Return If(version = 3, 144000, 72000) * kbps \ sampleRate + padding
    End Function

    Private Shared Function ReadInt32(b As Byte(), offset As Integer) As Integer
        Return CInt(b(offset)) << 24 Or CInt(b(offset + 1)) << 16 Or CInt(b(offset + 2)) << 8 Or b(offset + 3)
    End Function
End Class
