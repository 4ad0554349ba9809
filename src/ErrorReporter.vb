Public Class ErrorReporter
    Private p As ApplicationInfo

    Public Sub New(ByVal p As ApplicationInfo)
        Me.p = p
        ' Both hooks are needed: ThreadException covers errors on the Windows Forms UI thread, and
        ' the domain event covers the rest.
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Me.OnUnhandledException
        AddHandler Application.ThreadException, AddressOf Me.OnThreadException
    End Sub

    Private Sub AddContextData(ByVal ex As Exception)
        ' Data.Add throws on keys that already exist, so the same exception must not go through
        ' this twice.
        ex.Data.Add("ProductName", Me.p.ApplicationName)
        ex.Data.Add("ProductVersion", Me.p.Version.ToString())
        ex.Data.Add("OSVersion", Environment.OSVersion.ToString())
        ex.Data.Add("Time", Now)
    End Sub

    Friend Sub ShowErrorDialog(ByVal ex As Exception, ByVal owner As IWin32Window)
        Call New ErrorDialog(ErrorDialogKind.BugReport, p, ExceptionFormatter.ToXmlString(ex)).ShowDialog(owner)
    End Sub

    Public Sub ReportError(ByVal errorText As String, ByVal ex As Exception, Optional ByVal owner As IWin32Window = Nothing)
        AddContextData(ex)
        ex.Data.Add("ErrorText", errorText)
        Dim bugReportForm1 As New ReportDialog(Me, errorText, p, ex, False)
        bugReportForm1.ShowDialog(owner)
    End Sub

    Public Sub ShowMessageReport(ByVal message As String, Optional ByVal owner As IWin32Window = Nothing)
        Dim bugReportDialog As New ReportDialog(Me, message, p, Nothing, False)
        bugReportDialog.ShowDialog(owner)
    End Sub

    Private Sub ShowFatalError(ByVal ex As Exception)
        Dim T As String = "Unable to continue: "
        Try
            Dim exText As String
            ' The stack trace is read before the Try's other work, so a missing one lands in the
            ' Catch.
            If ex.StackTrace.Contains("_SerializationInvoke") Then
                exText = "_SerializationInvoke"
            Else
                exText = ex.Message & vbNewLine & ex.StackTrace
            End If
            If ex.InnerException IsNot Nothing Then exText &= vbNewLine & ex.InnerException.Message & vbNewLine & ex.InnerException.StackTrace
            If MessageBox.Show(T & vbNewLine & vbNewLine & ex.Message & vbNewLine & vbNewLine & "Do you want to report this bug?", "Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                ' The OS text and the exception text are escaped because they hold spaces and line
                ' breaks.
                Process.Start("http://dranotia.example/services/startup-error.php?os=" & Uri.EscapeDataString(Environment.OSVersion.ToString()) & "&p=" & p.ApplicationName & "&ver=" & New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetEntryAssembly()).Version.ToString() & "&data=" & Uri.EscapeDataString(exText))
            End If
            ' Exit code 5 ends the process whether or not the user chose to report.
            Environment.[Exit](5)
        Catch ex2 As Exception
            ' Any failure above shows only its own text, and the exit is skipped.
            MessageBox.Show(ex2.Message & ex2.StackTrace)
        End Try
    End Sub

    Public Sub OnUnhandledException(ByVal sender As Object, ByVal args As UnhandledExceptionEventArgs)
        ' This tag is added outside the Try, so it is written even when the dialog fails.
        CType(args.ExceptionObject, Exception).Data.Add("ExceptionType", "UnhandledException")
        Try
            Dim bugReportDialog As New ReportDialog(Me, UpdateStrings.ErrorBoxUnexpectedError(), p, CType(args.ExceptionObject, Exception), True)
            bugReportDialog.ShowDialog()
        Catch ex As Exception
            ' The fallback shows the original exception, not the one thrown by the dialog.
            ShowFatalError(CType(args.ExceptionObject, Exception))
        End Try
    End Sub

    Public Sub OnThreadException(ByVal sender As Object, ByVal args As Threading.ThreadExceptionEventArgs)
        args.Exception.Data.Add("ExceptionType", "ThreadException")
        Try
            Dim bugReportDialog As New ReportDialog(Me, UpdateStrings.ErrorBoxUnexpectedError(), p, args.Exception, True)
            bugReportDialog.ShowDialog()
        Catch ex As Exception
            ShowFatalError(args.Exception)
        End Try
    End Sub

End Class
