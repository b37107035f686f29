Namespace Global.NnsTextBox
    '--------------------------------------------------------------------------------
    '　機能：数値入力テキストボックス（NnsMode 0:数値 1:日付 yyyy/MM/dd 2:文字）
    '--------------------------------------------------------------------------------
    Public Class NnsTextBox
        Inherits TextBox
        Public NnsMinValue As Long = 0            '最小値
        Public Nnsﾏｲﾅｽ As Boolean = False         'マイナス入力可
        ''' <summary>
        ''' Mode 2 accepts any key, mode 0 also allows a leading minus, and mode 1 also allows "/".
        ''' </summary>
        Public NnsMode As Integer = 0             '入力の種類

        '数字以外のキーは受け付けない（マイナスは先頭のみ、日付は「/」も可）
        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            ' Control characters such as Backspace always pass, and in mode 2 nothing is filtered.
            If NnsMode <> 2 AndAlso Not Char.IsControl(e.KeyChar) AndAlso Not Char.IsDigit(e.KeyChar) Then
                ' The minus is allowed only at caret position 0, and only when the text left
                ' outside the selection has no "-". For example, "-5" fully selected leaves "", so
                ' typing "-" replaces it.
                If e.KeyChar = "-"c AndAlso Nnsﾏｲﾅｽ AndAlso NnsMode = 0 AndAlso SelectionStart = 0 AndAlso Not Text.Remove(0, SelectionLength).Contains("-") Then
                ElseIf e.KeyChar = "/"c AndAlso NnsMode = 1 Then
                Else
                    e.Handled = True
                End If
            End If
            ' The base is called after Handled is set, so KeyPress handlers still see the key.
            MyBase.OnKeyPress(e)
        End Sub
    End Class
End Namespace
