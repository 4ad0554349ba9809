Imports System.Collections.Specialized
Imports System.IO
Imports System.Net
Imports System.Text

''' <summary>
''' The program as its services see it: name, version, install ID, registry root, update checker,
''' error reporter, and the calls to the program's own web service.
''' </summary>
Public Class ApplicationInfo
    Public ReadOnly ApplicationName As String = "Garbefen"
    Public ReadOnly RegistryRoot As String = "HKEY_CURRENT_USER\Software\dranotia\Garbefen"
    Public ReadOnly ServerUrl As String = "http://dranotia.example/services/garbefen.php"
    Public ReadOnly UpdateManager As UpdateChecker
    Public AnonymousReportingManager As ErrorReporter
    Private ReadOnly _random As New Random()

    Public Sub New()
        UpdateManager = New UpdateChecker(Me)
    End Sub

    Public ReadOnly Property Version As Version
        Get
            Return Reflection.Assembly.GetExecutingAssembly().GetName().Version
        End Get
    End Property

    ''' <summary>This installation's ID, made once and kept in the registry.</summary>
    Public ReadOnly Property ID As String
        Get
            Dim value = CStr(Microsoft.Win32.Registry.GetValue(RegistryRoot, "ID", Nothing))
            If String.IsNullOrEmpty(value) Then
                value = Guid.NewGuid().ToString()
                Microsoft.Win32.Registry.SetValue(RegistryRoot, "ID", value)
            End If
            Return value
        End Get
    End Property

    Public Function GetWindowsVersion() As Version
        Return Environment.OSVersion.Version
    End Function

    ''' <summary>True, on about one call in n, when the user lets the program help improve it.</summary>
    Public Function HelpImproveThrottle(n As Integer) As Boolean
        SyncLock _random
            Return Bootstrap.Settings.HelpImprove AndAlso _random.Next(n) = 0
        End SyncLock
    End Function

    ''' <summary>Calls the service and applies the settings it pushes with its answer.</summary>
    Public Function CallService(name As String, values As NameValueCollection) As ProtocolResponse
        Dim response = Post("call", name, values)
        Bootstrap.Settings.LoadSettings(response)
        Return response
    End Function

    Public Function SendEvent(name As String, values As NameValueCollection) As ProtocolResponse
        Return Post("event", name, values)
    End Function

    Public Function SendReport(kind As String, values As NameValueCollection) As ProtocolResponse
        Return Post("report", kind, values)
    End Function

    ''' <summary>
    ''' Sends a report under a progress dialog owned by the given window; says so when it fails.
    ''' True when it was sent.
    ''' </summary>
    Public Function SendReport(kind As String, values As NameValueCollection, owner As Form) As Boolean
        Dim operation = New FunctionOperation(Of ProtocolResponse)(Function(progress) SendReport(kind, values))
        ProgressDialog.ShowProgress(UpdateStrings.FeedbackSending, operation, owner)
        If operation.HasError() Then MessageBox.Show(owner, UpdateStrings.FeedbackError, owner.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return operation.IsSucceeded()
    End Function

    Private Function Post(action As String, name As String, values As NameValueCollection) As ProtocolResponse
        Dim all As New NameValueCollection(values) From {{"Version", Version.ToString()}, {"ID", ID}, {"Product", ApplicationName}}
        Using client As New WebClient()
            Return New ProtocolResponse(client.UploadValues(ServerUrl & "?" & action & "=" & Uri.EscapeDataString(name), all))
        End Using
    End Function

    ''' <summary>Sends the values as one multipart form, as a file upload.</summary>
    Public Function HttpUploadFile(name As String, values As NameValueCollection) As ProtocolResponse
        Dim boundary = "----" & Guid.NewGuid().ToString("N")
        Dim body As New StringBuilder()
        For Each key As String In values
            body.Append("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & key & """; filename=""" & key & """" & vbCrLf & "Content-Type: text/plain" & vbCrLf & vbCrLf & values(key) & vbCrLf)
        Next
        body.Append("--" & boundary & "--" & vbCrLf)
        Using client As New WebClient()
            client.Headers(HttpRequestHeader.ContentType) = "multipart/form-data; boundary=" & boundary
            Return New ProtocolResponse(client.UploadData(ServerUrl & "?upload=" & Uri.EscapeDataString(name), Encoding.UTF8.GetBytes(body.ToString())))
        End Using
    End Function

    Public Sub ShowFeedbackDialog(owner As IWin32Window, kind As ErrorDialogKind, details As String)
        Using dialog As New ErrorDialog(kind, Me, details)
            dialog.ShowDialog(owner)
        End Using
    End Sub
End Class
