''' <summary>
'''   A strongly-typed resource class, for looking up localized strings, etc.
''' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend Class Messages

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    ''' <summary>
    '''   Returns the cached ResourceManager instance used by this class.
    ''' </summary>
    Friend Shared Function GetResourceManager() As Global.System.Resources.ResourceManager
        If Object.ReferenceEquals(resourceMan, Nothing) Then
            Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("dranotia.Threading.Strings", GetType(Messages).Assembly)
            resourceMan = temp
        End If
        Return resourceMan
    End Function

    Friend Shared Function GetDownloadUnexpectedSize() As String
        Return GetResourceManager().GetString("DownloadUnexpectedSize", resourceCulture)
    End Function

    Friend Shared Function GetOperationCanceled() As String
        Return GetResourceManager().GetString("OperationCanceled", resourceCulture)
    End Function

    Friend Shared Function GetOperationCanceling() As String
        Return GetResourceManager().GetString("OperationCanceling", resourceCulture)
    End Function

    Friend Shared Function GetOperationError() As String
        Return GetResourceManager().GetString("OperationError", resourceCulture)
    End Function
End Class
