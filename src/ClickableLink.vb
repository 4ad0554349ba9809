''' <summary>
''' A link label whose underline shows only under the mouse (the default), or never.
''' </summary>
Public Class ClickableLink
    Inherits LinkLabel

    Public Sub New()
        Me.New(True)
    End Sub

    Public Sub New(underlineOnHover As Boolean)
        Me.UnderlineOnHover = underlineOnHover
    End Sub

    Public Property UnderlineOnHover As Boolean
        Get
            Return LinkBehavior = Windows.Forms.LinkBehavior.HoverUnderline
        End Get
        Set(value As Boolean)
            LinkBehavior = If(value, Windows.Forms.LinkBehavior.HoverUnderline, Windows.Forms.LinkBehavior.NeverUnderline)
        End Set
    End Property
End Class
