''' <summary>
''' Hooks the process-wide unhandled-exception event and the Windows Forms thread-exception event
''' when constructed, and shows a ReportDialog for those and for explicit reports. ReportError tags
''' the exception's Data with product name, version, OS, time and the caller's text before showing
''' it. The event handlers tag only ExceptionType. If the dialog itself throws, ShowFatalError falls
''' back to a message box that can open a web report and then ends the process. ShowErrorDialog
''' instead hands ExceptionFormatter's XML to an ErrorDialog.
''' </summary>
Public Class ErrorReporter
    Private _app As ApplicationInfo

    Public Sub New(ByVal app As ApplicationInfo)
        _app = app
        ' Nothing removes these handlers. A second reporter would also handle each exception, and
        ' its Data.Add of "ExceptionType" would throw on the duplicate key.
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Me.OnUnhandledException
        AddHandler Application.ThreadException, AddressOf Me.OnThreadException
    End Sub

    Private Sub AddContextData(ByVal ex As Exception)
        ' Exception.Data.Add throws on an existing key, so reporting the same exception object
        ' twice fails here.
        ex.Data.Add("ProductName", _app.ApplicationName)
        ex.Data.Add("ProductVersion", _app.Version.ToString())
        ex.Data.Add("OSVersion", Environment.OSVersion.ToString())
        ex.Data.Add("Time", Now)
    End Sub

    Friend Sub ShowErrorDialog(ByVal ex As Exception, ByVal owner As IWin32Window)
        Call New ErrorDialog(ErrorDialogKind.BugReport, _app, ExceptionFormatter.ToXmlString(ex)).ShowDialog(owner)
    End Sub

    Public Sub ReportError(ByVal errorText As String, ByVal ex As Exception, Optional ByVal owner As IWin32Window = Nothing)
        AddContextData(ex)
        ex.Data.Add("ErrorText", errorText)
        Dim dialog As New ReportDialog(Me, errorText, _app, ex, False)
        dialog.ShowDialog(owner)
    End Sub

    Public Sub ShowMessageReport(ByVal message As String, Optional ByVal owner As IWin32Window = Nothing)
        Dim bugReportDialog As New ReportDialog(Me, message, _app, Nothing, False)
        bugReportDialog.ShowDialog(owner)
    End Sub

    Private Sub ShowFatalError(ByVal ex As Exception)
        Dim heading As String = "Unable to continue: "
        Try
            Dim exText As String
            ' When the trace contains this marker, only the marker is sent rather than the message
            ' and trace. A null StackTrace throws here and lands in the Catch.
            If ex.StackTrace.Contains("_SerializationInvoke") Then
                exText = "_SerializationInvoke"
            Else
                exText = ex.Message & vbNewLine & ex.StackTrace
            End If
            If ex.InnerException IsNot Nothing Then exText &= vbNewLine & ex.InnerException.Message & vbNewLine & ex.InnerException.StackTrace
            ' The box shows only the outer message, while exText, including the inner exception,
            ' goes into the report query.
            If MessageBox.Show(heading & vbNewLine & vbNewLine & ex.Message & vbNewLine & vbNewLine & "Do you want to report this bug?", "Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                ' The version comes from the entry assembly, not from _app.Version.
                Process.Start("http://dranotia.example/services/startup-error.php?os=" & Uri.EscapeDataString(Environment.OSVersion.ToString()) & "&p=" & _app.ApplicationName & "&ver=" & New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetEntryAssembly()).Version.ToString() & "&data=" & Uri.EscapeDataString(exText))
            End If
            ' Exit code 5 is used whether the user answered Yes or No.
            Environment.[Exit](5)
        Catch ex2 As Exception
            ' Only the secondary error is shown on this path, and the process is not exited here.
            MessageBox.Show(ex2.Message & ex2.StackTrace)
        End Try
    End Sub

    Public Sub OnUnhandledException(ByVal sender As Object, ByVal args As UnhandledExceptionEventArgs)
        CType(args.ExceptionObject, Exception).Data.Add("ExceptionType", "UnhandledException")
        Try
            ' Passes True, where the explicit report methods pass False.
            Dim bugReportDialog As New ReportDialog(Me, UpdateStrings.ErrorBoxUnexpectedError(), _app, CType(args.ExceptionObject, Exception), True)
            bugReportDialog.ShowDialog()
        Catch ex As Exception
            ' The fallback shows the original exception, not the one thrown by the dialog.
            ShowFatalError(CType(args.ExceptionObject, Exception))
        End Try
    End Sub

    Public Sub OnThreadException(ByVal sender As Object, ByVal args As Threading.ThreadExceptionEventArgs)
        args.Exception.Data.Add("ExceptionType", "ThreadException")
        Try
            Dim bugReportDialog As New ReportDialog(Me, UpdateStrings.ErrorBoxUnexpectedError(), _app, args.Exception, True)
            bugReportDialog.ShowDialog()
        Catch ex As Exception
            ShowFatalError(args.Exception)
        End Try
    End Sub

End Class
