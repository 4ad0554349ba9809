' Computes MD5 or SHA-1 digests as lowercase hex text, for byte arrays or for strings. Each string
' overload encodes its text as ASCII and hands the bytes to the byte-array overload, which hashes
' them and renders the digest.
Imports System.Security.Cryptography
Imports System.Text

Public Module HashHelper

    Public Function GetMD5Hash(bytes() As Byte) As String
        Dim md5Obj As New System.Security.Cryptography.MD5CryptoServiceProvider()

        Dim bytesForHash() As Byte = md5Obj.ComputeHash(bytes)

        Dim hexText As New StringBuilder()


        For Each b In bytesForHash

            ' "x2" pads each byte to two lowercase digits, so a 16-byte MD5 digest yields 32
            ' characters and SHA-1's 20 bytes yield 40.
            hexText.Append(b.ToString("x2"))
        Next
        Return hexText.ToString()

    End Function
    Public Function GetMD5Hash(str As String) As String
        Return GetMD5Hash(ASCIIEncoding.ASCII.GetBytes(str))
    End Function

    Public Function GetSHA1Hash(bytes() As Byte) As String
        Dim sha1Obj As New System.Security.Cryptography.SHA1CryptoServiceProvider()

        Dim bytesForHash() As Byte = sha1Obj.ComputeHash(bytes)

        Dim hexText As New StringBuilder()


        For Each b In bytesForHash

            hexText.Append(b.ToString("x2"))
        Next
        Return hexText.ToString()
    End Function
    Public Function GetSHA1Hash(str As String) As String
        Return GetSHA1Hash(ASCIIEncoding.ASCII.GetBytes(str))
    End Function
End Module
