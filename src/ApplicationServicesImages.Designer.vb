'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")>  _
Friend Module ApplicationServicesImages

    Private resourceMan As Global.System.Resources.ResourceManager

    Private resourceCulture As Global.System.Globalization.CultureInfo

    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    Friend ReadOnly Property ResourceManagerInstance() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("dranotia.ApplicationServices.Resources", GetType(ApplicationServicesImages).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property

    Friend ReadOnly Property ErrorImage() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManagerInstance.GetObject("_error", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property FeedbackBugReportImage() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManagerInstance.GetObject("feedback_bugreport", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property FeedbackCommentImage() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManagerInstance.GetObject("feedback_comment", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property FeedbackQuestionImage() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManagerInstance.GetObject("feedback_question", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property FeedbackSuggestionImage() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManagerInstance.GetObject("feedback_suggestion", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Friend ReadOnly Property FeedbackUninstallImage() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManagerInstance.GetObject("feedback_uninstall", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
End Module
