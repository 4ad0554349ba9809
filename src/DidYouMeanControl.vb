''' <summary>
''' The list of choices shown under a search box (the search types, or suggestions under a
''' HeaderText). Clicking a row, or pressing Enter in the attached box or clicking the attached
''' button, raises ItemSelected. Up and Down in the box move the highlighted row.
''' </summary>
Public Class DidYouMeanControl
    Inherits Control

    Public WithEvents AttachedTextBox As PlaceholderTextBox
    Public WithEvents AttachedButton As Button
    Public ReadOnly Items As New List(Of String)
    ''' <summary>Drawn above the items when set; read by ShowItems.</summary>
    Public HeaderText As String
    Private _selectedIndex As Integer
    Private _pressedIndex As Integer

    ''' <summary>
    ''' keepControlStyle is True when the choice came from the box (Enter or the attached button), so
    ''' the box keeps its focus and look; False when a row was clicked.
    ''' </summary>
    Public Event ItemSelected(index As Integer, keepControlStyle As Boolean)

    Public Sub New()
        DoubleBuffered = True
        ResizeRedraw = True
        BackColor = SystemColors.Window
        Visible = False
    End Sub

    Public Property SelectedIndex As Integer
        Get
            Return _selectedIndex
        End Get
        Set(value As Integer)
            _selectedIndex = value
            Invalidate()
        End Set
    End Property

    Private ReadOnly Property RowHeight As Integer
        Get
            Return Font.Height + 6
        End Get
    End Property

    Private ReadOnly Property HeaderRows As Integer
        Get
            Return If(String.IsNullOrEmpty(HeaderText), 0, 1)
        End Get
    End Property

    ''' <summary>Sizes the control to its rows and shows it over its neighbours.</summary>
    Public Sub ShowItems()
        Height = RowHeight * (HeaderRows + Items.Count) + 2
        Visible = True
        BringToFront()
        Invalidate()
    End Sub

    Public Sub CloseItems()
        Visible = False
    End Sub

    ''' <summary>
    ''' A mouse button went down on the parent form at lParam (client coordinates: x in the low word,
    ''' y in the high word). The choices close unless the click was on them or on the attached box.
    ''' </summary>
    Public Sub OnParentMouseDown(lParam As Integer)
        Dim point = FindForm().PointToScreen(New Point(lParam And &HFFFF, lParam >> 16))
        If RectangleToScreen(ClientRectangle).Contains(point) Then Return
        If AttachedTextBox IsNot Nothing AndAlso AttachedTextBox.RectangleToScreen(AttachedTextBox.ClientRectangle).Contains(point) Then Return
        CloseItems()
    End Sub

    ''' <summary>The item row at y, or -1 (header, border, below the rows).</summary>
    Private Function IndexAt(y As Integer) As Integer
        Dim index = (y - 1) \ RowHeight - HeaderRows
        Return If(y >= 1 AndAlso index < Items.Count, index, -1)
    End Function

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim flags = TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix
        If HeaderRows = 1 Then TextRenderer.DrawText(e.Graphics, HeaderText, Font, New Rectangle(5, 1, Width - 10, RowHeight), SystemColors.GrayText, flags)
        For i = 0 To Items.Count - 1
            Dim row As New Rectangle(1, 1 + (HeaderRows + i) * RowHeight, Width - 2, RowHeight)
            If i = SelectedIndex Then e.Graphics.FillRectangle(SystemBrushes.Highlight, row)
            TextRenderer.DrawText(e.Graphics, Items(i), Font, Rectangle.Inflate(row, -4, 0), If(i = SelectedIndex, SystemColors.HighlightText, ForeColor), flags)
        Next
        ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        Dim index = IndexAt(e.Y)
        If Visible AndAlso index >= 0 AndAlso index <> SelectedIndex Then SelectedIndex = index
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        _pressedIndex = IndexAt(e.Y)
    End Sub

    Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
        MyBase.OnMouseClick(e)
        Dim index = _pressedIndex
        If index < 0 Then Return
        SelectedIndex = index
        RaiseEvent ItemSelected(index, False)
    End Sub

    Private Sub AttachedButton_Click(sender As Object, e As EventArgs) Handles AttachedButton.Click
        RaiseEvent ItemSelected(SelectedIndex, True)
    End Sub

    Private Sub AttachedTextBox_KeyDown(sender As Object, e As KeyEventArgs) Handles AttachedTextBox.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' Suppressed so the box does not beep.
                e.SuppressKeyPress = True
                RaiseEvent ItemSelected(SelectedIndex, True)
            Case Keys.Up, Keys.Down
                e.Handled = True
                If Not Visible Then
                    ShowItems()
                Else
                    SelectedIndex = Math.Max(0, Math.Min(Items.Count - 1, SelectedIndex + If(e.KeyCode = Keys.Up, -1, 1)))
                End If
        End Select
    End Sub

    Private Sub AttachedTextBox_TextChanged(sender As Object, e As EventArgs) Handles AttachedTextBox.TextChanged
        ' Typing (or focusing the box, which clears the hint) brings back choices that a click
        ' elsewhere closed; putting the hint back does not.
        If Not Visible AndAlso Items.Count > 0 AndAlso Not AttachedTextBox.IsShowingPlaceholder Then ShowItems()
    End Sub
End Class
