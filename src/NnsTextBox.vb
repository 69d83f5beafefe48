Option Explicit On

Namespace Global.NnsTextBox

    ''' <summary>
    ''' A TextBox that takes no more typed input than MaxByte Shift_JIS bytes (0: no limit).
    ''' </summary>
    Public Class NnsTextBox
        Inherits System.Windows.Forms.TextBox

        Private Shared ReadOnly Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

        Public Property MaxByte As Integer

        Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
            ' Zero or less disables the check, and control characters such as Backspace always
            ' pass.
            If MaxByte > 0 AndAlso Not Char.IsControl(e.KeyChar) Then
                ' Bytes after the key are the text, minus the selection it replaces, plus the key.
                ' With MaxByte 10, 9 bytes and nothing selected, a 2-byte character gives 11 and
                ' is refused.
                If Shift_JIS.GetByteCount(Me.Text) - Shift_JIS.GetByteCount(Me.SelectedText) + _
                   Shift_JIS.GetByteCount(e.KeyChar.ToString) > MaxByte Then
                    e.Handled = True
                End If
            End If
            MyBase.OnKeyPress(e)
        End Sub
    End Class

End Namespace
