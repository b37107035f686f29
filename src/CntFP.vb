'--------------------------------------------------------------------------------
'　機能：ファンクションキー・メッセージ・進捗バー
'--------------------------------------------------------------------------------
Public Class CntFP
    Inherits UserControl
    Public mcntFPintF_FUNC(0 To 24) As Boolean
    Public mcntFPstrL_NAME(0 To 24) As String
    Public mcntFPstrB_NAME(0 To 24) As String
    Public mcntFPcolBColor(0 To 24) As Color
    Public mcntFPcolFColor(0 To 24) As Color
    Public mcntFPstrMsg As String = ""
    Public mcntFPintPbar(0 To 1) As Integer

    Public Sub mcntFP_Init()
    End Sub

    Public Sub cntsubFP_Disp(ByVal intMode As Integer)
    End Sub
End Class
