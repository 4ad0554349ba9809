' Chooses where a download is saved. With NeverAskDownloadLocation it builds an unused path in the
' downloads folder without asking. Otherwise a save dialog loops until the user cancels, picks a
' new file, or confirms overwriting a file that can be opened for writing. Both ways clean the
' suggested name with SanitizeFileName. The dialog way returns 0 on cancel and remembers the
' chosen folder per short extension.
Imports System.IO
Imports System.Text

Public Class SaveDialogHelper
    Public Shared Function ShowSaveDialog(ByVal defaultName As String, ByRef savePath As String,
                                          ByVal filter As String, filterIndex As Integer,
                                          ByVal owner As IWin32Window) As Integer
        ' "Never ask where to save": straight into the downloads folder, under a name not yet taken.
        If Settings.NeverAskDownloadLocation Then
            Settings.EnsureDownloadsFolder()
            savePath = GetUniqueFilePath(Settings.DownloadsFolder, Path.GetFileNameWithoutExtension(defaultName), Path.GetExtension(defaultName))
            Return filterIndex
        End If
        Using dialog As New SaveFileDialog
            Do
                dialog.SupportMultiDottedExtensions = True
                dialog.Filter = filter
                dialog.FilterIndex = filterIndex
                dialog.AddExtension = True
                ' The built-in overwrite prompt is off because the loop below tests that the file
                ' can be opened for writing before asking its own question.
                dialog.OverwritePrompt = False
                dialog.FileName = SanitizeFileName(defaultName)

                If dialog.ShowDialog(owner) <> DialogResult.OK Then
                    Return 0
                End If

                savePath = dialog.FileName

                If File.Exists(savePath) Then
                    Dim writeable As Boolean
                    Try
                        ' OpenWrite does not truncate, so the test leaves the content intact; a
                        ' locked or read-only file throws and sends the user back to the dialog.
                        Dim f = File.OpenWrite(savePath)
                        f.Close()
                        writeable = True
                    Catch ex As Exception
                        writeable = False
                    End Try

                    If Not writeable Then
                        MessageBox.Show(String.Format(StringResources.SaveFileOverwriteNotAvailable, Path.GetFileName(savePath)),
                                        Context.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Continue Do
                    End If

                    ' No is the default button, and any answer but Yes reopens the dialog.
                    If MessageBox.Show(String.Format(StringResources.SaveFileOverwritePrompt, Path.GetFileName(savePath)),
                                       Context.ApplicationName, MessageBoxButtons.YesNo,
                                       MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
                        Continue Do
                    End If
                End If
                Exit Do
            Loop

            Dim ext = Path.GetExtension(savePath).ToLowerInvariant().Replace(".", "")
            ' Only extensions of up to four characters have their folder stored, under keys such
            ' as SaveAsLastFolder_mp3.
            If ext.Length < 5 Then
                Settings("SaveAsLastFolder_" & ext) = Path.GetDirectoryName(savePath)
            End If

            Return dialog.FilterIndex

        End Using
    End Function

    ''' <summary>
    ''' Replaces each invalid file-name character with a dash and trims dashes and spaces from both
    ''' ends, so "a/b?.mp3" becomes "a-b-.mp3". A base name over 100 characters is cut to 90, and
    ''' the extension is kept.
    ''' </summary>
    Public Shared Function SanitizeFileName(ByVal file As String) As String
        Dim badChars As Char() = Path.GetInvalidFileNameChars()
        Dim str As New StringBuilder(file)

        For i As Integer = 0 To file.Length - 1
            If Array.IndexOf(badChars, file(i)) <> -1 Then
                str(i) = "-"c
            End If
        Next

        Dim result = str.ToString().Trim("-"c, " "c)

        Dim name As String = Path.GetFileNameWithoutExtension(result)
        If name.Length > 100 Then
            Dim ext As String = Path.GetExtension(result)
            result = name.Substring(0, 90) & ext
        End If

        Return result
    End Function

    ''' <summary>
    ''' Tries name plus suffix first, then "name (2)", "name (3)" and so on; the counter is raised
    ''' before its first use, so no "(1)" is ever produced. If "song.mp3" exists and "song (2).mp3"
    ''' does not, the latter is returned.
    ''' </summary>
    Public Shared Function GetUniqueFilePath(ByVal folder As String, ByVal name As String, ByVal suffix As String) As String
        name = SanitizeFileName(name)

        Dim path As String = folder & "\" & name & suffix

        If Not File.Exists(path) Then
            Return path
        End If

        Dim counter As Integer = 1

        Do
            counter += 1

            path = folder & "\" & name & " (" & counter.ToString() & ")" & suffix

        Loop While File.Exists(path)

        Return path
    End Function
End Class
