Namespace My
    ''' <summary>
    ''' The start: settings, the context and its error reporter first, then the streaming proxy
    ''' (/Proxy), the uninstall survey (/Uninstall) or a window (/AutomaticMode opens the automatic
    ''' download, else the main window).
    ''' </summary>
    Partial Friend Class MyApplication
        Protected Overrides Function OnStartup(e As ApplicationServices.StartupEventArgs) As Boolean
            Bootstrap.InitializeSettings()
            Bootstrap.Context.AnonymousReportingManager = New ErrorReporter(Bootstrap.Context)
            If e.CommandLine.Contains("/Proxy") Then
                StreamingProxy.StartListening()
                Return False
            End If
            ' The uninstaller's survey runs alone: the program ends when it closes.
            If e.CommandLine.Contains("/Uninstall") Then
                Bootstrap.ShowUninstallSurvey()
                Return False
            End If
            Return MyBase.OnStartup(e)
        End Function

        Protected Overrides Sub OnCreateMainForm()
            ShutdownStyle = ApplicationServices.ShutdownMode.AfterAllFormsClose
            If CommandLineArgs.Contains("/AutomaticMode") Then
                MyBase.MainForm = New AutoDownloadForm(Nothing)
            Else
                MyBase.MainForm = New HistoryForm(CommandLineArgs.Contains("/DownloadFromYouTube"))
            End If
            Bootstrap.StartPollTimer()
        End Sub

        Public Shadows ReadOnly Property MainForm As Form
            Get
                Return MyBase.MainForm
            End Get
        End Property

        ''' <summary>True once the main window is gone, as when the program restarts itself.</summary>
        Public ReadOnly Property IsRefreshing As Boolean
            Get
                Return MainForm Is Nothing OrElse MainForm.IsDisposed
            End Get
        End Property
    End Class
End Namespace
