''' <summary>
''' Opens the drop-down list in place of handling the mouse wheel or the arrow keys while the list
''' is closed, so the closed box never changes its selection by wheel or arrows.
''' </summary>
Public Class ArrowKeyComboBox
    Inherits ComboBox
    'Combobox

    Private Const WM_MOUSEWHEEL As Integer = &H20A

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = WM_MOUSEWHEEL Then
            If Not DroppedDown Then
                DroppedDown = True
            End If
        Else
            ' Wheel messages are never passed to the base procedure; all other messages are.
            MyBase.WndProc(m)
        End If
    End Sub

    Private Sub ArrowKeyComboBox_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If Me.DroppedDown Then
            Return
        End If

        Select Case e.KeyCode
            Case Keys.Down, Keys.Up, Keys.Left, Keys.Right
                e.SuppressKeyPress = True
                Me.DroppedDown = True
        End Select

    End Sub

End Class
