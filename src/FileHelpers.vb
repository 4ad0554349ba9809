' Builds unique temporary file names and toggles the Hidden attribute. A temporary name is "$"
' plus a new GUID in the given folder, ending in ".tmp" or a chosen suffix, so concurrent
' downloads into one folder don't collide. MoveFile renames the file, then clears Hidden on the
' destination, so a file hidden while in progress becomes visible.
Imports System.IO

Public Module FileHelpers
    Public Function CreateTempPath(folder As String) As String
        Return Path.Combine(folder, "$" & Guid.NewGuid().ToString() & ".tmp")
    End Function

    Public Function CreateTempPathBeside(filePath As String) As String
        Return CreateTempPath(Path.GetDirectoryName(filePath))
    End Function

    Public Function CreateTempPathWithSuffix(filePath As String, suffix As String) As String
        Return Path.Combine(Path.GetDirectoryName(filePath), "$" & Guid.NewGuid().ToString() & suffix)
    End Function

    Public Sub SetHidden(filePath As String, hidden As Boolean)
        Dim attributes As FileAttributes = File.GetAttributes(filePath)
        If hidden Then
            attributes = attributes Or FileAttributes.Hidden
        Else
            attributes = attributes And Not FileAttributes.Hidden
        End If
        File.SetAttributes(filePath, attributes)
    End Sub

    Public Sub MoveFile(source As String, destination As String)
        File.Move(source, destination)
        SetHidden(destination, False)
    End Sub
End Module
