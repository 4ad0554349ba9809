<Global.System.Diagnostics.DebuggerNonUserCode(),
 Global.System.CodeDom.Compiler.GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")>
Friend Class UpdateStrings

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    Friend Shared ReadOnly Property GetResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("dranotia.ApplicationServices.Strings", GetType(UpdateStrings).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property

    Friend Shared ReadOnly Property ErrorBoxContinue() As String
        Get
            Return GetResourceManager.GetString("ErrorBox_Continue", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ErrorBoxUnexpectedError() As String
        Get
            Return GetResourceManager.GetString("ErrorBox_UnexpectedError", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property FeedbackContinue() As String
        Get
            Return GetResourceManager.GetString("FeedbackContinue", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property FeedbackEmailNotValid() As String
        Get
            Return GetResourceManager.GetString("FeedbackEmailNotValid", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property FeedbackEmptyText() As String
        Get
            Return GetResourceManager.GetString("FeedbackEmptyText", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property FeedbackError() As String
        Get
            Return GetResourceManager.GetString("FeedbackError", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property FeedbackHelpBugReport() As String
        Get
            Return GetResourceManager.GetString("FeedbackHelpBugReport", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property FeedbackHelpComments() As String
        Get
            Return GetResourceManager.GetString("FeedbackHelpComments", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property FeedbackHelpQuestion() As String
        Get
            Return GetResourceManager.GetString("FeedbackHelpQuestion", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property FeedbackHelpSuggestion() As String
        Get
            Return GetResourceManager.GetString("FeedbackHelpSuggestion", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property FeedbackHelpUninstall() As String
        Get
            Return GetResourceManager.GetString("FeedbackHelpUninstall", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property FeedbackIgnore() As String
        Get
            Return GetResourceManager.GetString("FeedbackIgnore", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property FeedbackQuestionNoEmail() As String
        Get
            Return GetResourceManager.GetString("FeedbackQuestionNoEmail", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property FeedbackSending() As String
        Get
            Return GetResourceManager.GetString("FeedbackSending", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property FeedbackTextNotSent() As String
        Get
            Return GetResourceManager.GetString("FeedbackTextNotSent", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property UninstallCommentsGeneric() As String
        Get
            Return GetResourceManager.GetString("UninstallComments_Generic", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property UninstallReasonOther() As String
        Get
            Return GetResourceManager.GetString("UninstallReason_Other", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property UpdateAvailableWindowTitle() As String
        Get
            Return GetResourceManager.GetString("UpdateAvailableWindowTitle", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property UpdateDownloadError() As String
        Get
            Return GetResourceManager.GetString("UpdateDownloadError", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property UpdateDownloadingWindowTitle() As String
        Get
            Return GetResourceManager.GetString("UpdateDownloadingWindowTitle", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property UpdateError() As String
        Get
            Return GetResourceManager.GetString("UpdateError", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property UpdateProgressWindowTitle() As String
        Get
            Return GetResourceManager.GetString("UpdateProgressWindowTitle", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property UpdateUpToDate() As String
        Get
            Return GetResourceManager.GetString("UpdateUpToDate", resourceCulture)
        End Get
    End Property
End Class
