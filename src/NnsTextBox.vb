Namespace Global.NnsTextBox
    '--------------------------------------------------------------------------------
    '　機能：数値入力テキストボックス
    '--------------------------------------------------------------------------------
    Public Class NnsTextBox
        Inherits TextBox
        Public NnsMinValue As Long = 0            '最小値
        Public Nnsﾏｲﾅｽ As Boolean = False         'マイナス入力可
    End Class
End Namespace
