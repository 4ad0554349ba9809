''' <summary>
''' Checks a web service for updates, either on request with a progress dialog and message boxes, or
''' automatically at most every two days when the registry setting allows it. When the response
''' reports UpdateAvailable = "1", the user is offered a dialog to download and run the installer.
''' The auto-check flag and the last check time live under the application's registry root.
''' _offeringUpdate stops overlapping offers, and a successful install launches the downloaded
''' installer and ends the process.
''' </summary>
Public Class UpdateChecker

    Public Sub New(ByVal app As ApplicationInfo)
        _app = app
    End Sub


    ''' <summary>
    ''' The request carries the check mode, ForceExe=1, and Installed, which is "1" when the
    ''' lowercased assembly path starts with the lowercased Program Files path, for example
    ''' "c:\program files\app\app.exe".
    ''' </summary>
    Private Function CheckUpdates(ByVal progress As FunctionOperation(Of ProtocolResponse), ByVal manual As Boolean) As ProtocolResponse
        Dim values = New Specialized.NameValueCollection From _
            {
                {
                    "UpdatesData",
                    If(manual, "ManualUpdate", "AutomaticUpdate")
                },
                {
                    "ForceExe",
                    "1"
                }
            }
        Dim location = System.Reflection.Assembly.GetExecutingAssembly().Location.ToLower()
        Dim programFiles = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles).ToLower()
        Dim isInstalled = location.StartsWith(programFiles)
        values.Add("Installed", If(isInstalled, "1", "0"))
        Dim response = _app.CallService("CheckUpdates", values)
        ' Recorded only after the service call returns, so a call that throws keeps the old time,
        ' and the automatic check stays due.
        SetLastCheckTicks(Now.Ticks)
        RaiseEvent UpdateChecked(Me, EventArgs.Empty)
        Return response
    End Function

    Public Event UpdateChecked As EventHandler

    ''' <summary>
    ''' An operation flagged IsFailed returns with no message, and one with an error shows the error
    ''' box. Otherwise the user gets either an update offer or an up-to-date notice.
    ''' </summary>
    Public Sub CheckForUpdates(ByVal owner As IWin32Window)
        Dim operation = New FunctionOperation(Of ProtocolResponse)(Function(progress) CheckUpdates(progress, True))
        ProgressDialog.ShowProgress(UpdateStrings.UpdateProgressWindowTitle, operation, owner)
        If (operation.IsFailed) Then
            Return
        End If

        If (operation.HasError()) Then
            MessageBox.Show(owner, String.Format(UpdateStrings.UpdateError, _app.ApplicationName), _app.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        Dim response = operation.GetResult()
        If (response.GetValue("UpdateAvailable") = "1") Then
            OfferUpdate(response)
            Return
        End If

        MessageBox.Show(String.Format(UpdateStrings.UpdateUpToDate, _app.ApplicationName), _app.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
    End Sub

    Public Sub CheckAutomatically()
        If (Not IsAutoCheckEnabled()) Then
            CloseUpdateWindow()
            Return
        End If

        Dim lastChecked = GetLastCheckTicks()
        ' Ticks are 100-nanosecond units; a check stored three days ago gives 3 >= 2, so the check
        ' runs. A missing stamp reads as 0, which makes the span the whole current tick count, so
        ' it also runs.
        If (New TimeSpan(Now.Ticks - lastChecked).TotalDays >= 2) Then
            Dim operation = New FunctionOperation(Of ProtocolResponse)(Function(progress) CheckUpdates(progress, False))
            AddHandler operation.Completed, AddressOf CheckUpdatesAutomaticCallback
            ' The result arrives through the Completed handler instead of being awaited here.
            operation.StartOnCurrentContext()
        Else
            CloseUpdateWindow()
        End If
    End Sub

    ''' <summary>
    ''' Any outcome other than an available update ends by closing the update window.
    ''' </summary>
    Private Sub CheckUpdatesAutomaticCallback(ByVal operation As FunctionOperation(Of ProtocolResponse))
        If (Not operation.IsSucceeded) Then
            CloseUpdateWindow()
            Return
        End If

        Dim response = operation.GetResult()
        If (Not response.GetValue("UpdateAvailable") = "1") Then
            CloseUpdateWindow()
            Return
        End If

        OfferUpdate(response)
    End Sub

    Private Sub CloseUpdateWindow()
        If (_updateWindow Is Nothing) Then
            Return
        End If

        ' The field is cleared after closing, so repeated calls do nothing.
        _updateWindow.Close()
        _updateWindow = Nothing
    End Sub

    Private Sub OfferUpdate(ByVal response As ProtocolResponse)
        ' Set while the modal dialog and download run, so a second check finishing meanwhile does
        ' not open another offer.
        If (_offeringUpdate) Then
            Return
        End If

        _offeringUpdate = True
        ' The last argument is True only when the response supplies a non-empty UpdateUrl.
        Using dialog = New UpdateDialog(_app.ApplicationName, response.GetValue("UpdateShortText"), response.GetValue("UpdateLongText"), Not (String.IsNullOrEmpty(response.GetValue("UpdateUrl"))))
            If (dialog.ShowDialog() = DialogResult.OK) Then
                Dim op = New ProgressOperation(Sub(progress As ProgressOperation) UpdateApplicationWorker(progress, response))
                ProgressDialog.ShowProgress(UpdateStrings.UpdateDownloadingWindowTitle, op, dialog)
                If (op.HasError()) Then
                    _app.AnonymousReportingManager.ReportError(UpdateStrings.UpdateDownloadError, op.GetError(), Nothing)
                End If
            Else
                CloseUpdateWindow()
            End If
        End Using
        _offeringUpdate = False
    End Sub

    ''' <summary>
    ''' The primary URL is tried first, then UpdateUrl2 if the first failed and the second is
    ''' non-empty. Cancellation is checked after each attempt, and if both attempts fail, the last
    ''' download error is thrown.
    ''' </summary>
    Private Sub UpdateApplicationWorker(ByVal progress As ProgressOperation, ByVal response As ProtocolResponse)
        Dim url = response.GetValue("UpdateUrl")
        Dim url2 = response.GetValue("UpdateUrl2")
        progress.SetActive(True)
        progress.SetEnabled(False)
        Dim installError As Exception = Nothing
        Dim installerPath = DownloadInstaller(progress, url, installError)
        If (progress.IsCancellationRequested) Then
            Throw CancellationErrors.CanceledError
        End If

        If (installerPath Is Nothing AndAlso Not String.IsNullOrEmpty(url2)) Then
            installerPath = DownloadInstaller(progress, url2, installError)
        End If

        If (progress.IsCancellationRequested) Then
            Throw CancellationErrors.CanceledError
        End If

        If (installerPath Is Nothing) Then
            Throw installError
        End If

        progress.SetProgress(1.0F)
        Dim args = String.Empty
        Try
            ' If the directory can't be read, the installer is started with empty arguments.
            args = "/path """ & IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + """"
        Catch ex As Exception
        End Try

        Process.Start(installerPath, args)
        ' Exits immediately after launching the installer, so the caller's code after ShowProgress
        ' never runs on success.
        Environment.[Exit](0)
    End Sub

    ''' <summary>
    ''' Returns the temp file path on success, or Nothing with ex set to the download error. A
    ''' cancellation is rethrown instead of being reported through ex. A new GUID per call means the
    ''' two attempts write to different files.
    ''' </summary>
    Private Function DownloadInstaller(ByVal progress As ProgressOperation, ByVal url As String, ByRef ex As Exception) As String
        Dim installerPath = IO.Path.GetTempPath() & "\" & _app.ID & "_Update_" & Guid.NewGuid().ToString() & ".exe"
        Try
            Dim download = New FileDownloader(url, installerPath)
            AddHandler download.ProgressChanged, Sub(value As Single) progress.SetProgress(value)
            AddHandler download.EnabledChanged, Sub(value As Boolean) progress.SetEnabled(value)
            download.SetExpectedSize(20000)
            download.Invoke()
            If (download.IsFailed) Then
                Throw CancellationErrors.CanceledError
            End If

            If (download.HasError()) Then
                Throw download.GetError()
            End If
        Catch ex2 As Exception
            If ex2 Is CancellationErrors.CanceledError Then
                Throw
            End If
            ex = ex2
            Return Nothing
        End Try
        Return installerPath
    End Function

    ''' <summary>
    ''' A missing value counts as enabled; otherwise only a value equal to the boxed Integer 1, as
    ''' SetAutoCheckEnabled writes it, counts as enabled.
    ''' </summary>
    Public Function IsAutoCheckEnabled() As Boolean
        Dim value = Microsoft.Win32.Registry.GetValue(_app.RegistryRoot, "CheckForUpdates", Nothing)
        If (value Is Nothing) Then
            Return True
        End If

        Return value.Equals(1)
    End Function

    Public Sub SetAutoCheckEnabled(ByVal value As Boolean)
        Microsoft.Win32.Registry.SetValue(_app.RegistryRoot, "CheckForUpdates", (If(value, 1, 0)), Microsoft.Win32.RegistryValueKind.DWord)
    End Sub

    Public Function GetLastCheckTicks() As Long
        Dim value = Microsoft.Win32.Registry.GetValue(_app.RegistryRoot, "LastAutomaticUpdateCheck", Nothing)
        If (value IsNot Nothing) Then
            ' SetLastCheckTicks stores the ticks as a string, which CType parses back into a Long.
            Return CType(value, Long)
        End If

        Return 0
    End Function

    Private Sub SetLastCheckTicks(ByVal value As Long)
        Microsoft.Win32.Registry.SetValue(_app.RegistryRoot, "LastAutomaticUpdateCheck", value.ToString(), Microsoft.Win32.RegistryValueKind.String)
    End Sub

    Private _app As ApplicationInfo
    Private _offeringUpdate As Boolean
    Private _updateWindow As Form

End Class
