'--------------------------------------------------------------------------------
'　機能：プリント範囲（範囲入力・ファンクションキー）
'--------------------------------------------------------------------------------
Public Class Frmプリント範囲
    Inherits Form

    Public Event Frmプリント範囲_ShownGo()
    Public Event Frmプリント範囲_Disp_New_Go()
    Public Event Frmプリント範囲_Out(ByVal e As Integer)
    Public Event Frmプリント範囲_TxtIn(ByVal e As Integer)
    Public Event Frmプリント範囲_Lost(ByVal e As Integer)
    Public Event Frmプリント範囲_Got(ByVal e As Integer)
    Public Event Frmプリント範囲_Txtchg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn2Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn3Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk2chg(ByVal e As Integer)

    Public mstr画面定義_File As String = ""
    Public gudtCommandData() As CommandData
    Public gudtチェックボックス項目Data() As ボックス項目Data
    Public gudtラジオボックス項目Data() As ボックス項目Data
    Public gudt項目Data() As 項目Data
    Public mcnnMate As Npgsql.NpgsqlConnection
    Public gobjCommDB As clsCommDB
    Public Fkey(0 To 24) As Boolean
    Public mblnChk_Cancel As Boolean
    Public mblnERR_On As Boolean
    Public glngIni担当者 As Long

    Public CntHP As New CntHP
    Public CntFP As New CntFP
    Public gFrm店舗選択 As New Frm店舗選択
    Public gFrm部門選択 As New Frm部門選択
    Public gFrm仕入選択 As New Frm仕入選択
    Public gFrmメーカー選択 As New Frmメーカー選択
    Public gFrm季節選択 As New Frm季節選択

    Public WithEvents txt店舗From As New NnsTextBox.NnsTextBox
    Public WithEvents txt店舗To As New NnsTextBox.NnsTextBox
    Public WithEvents txt日付From As New NnsTextBox.NnsTextBox
    Public WithEvents txt日付To As New NnsTextBox.NnsTextBox
    Public WithEvents txt年月日From As New NnsTextBox.NnsTextBox
    Public WithEvents txt年月日To As New NnsTextBox.NnsTextBox
    Public WithEvents txt大分類From As New NnsTextBox.NnsTextBox
    Public WithEvents txt大分類To As New NnsTextBox.NnsTextBox
    Public WithEvents txt分類From As New NnsTextBox.NnsTextBox
    Public WithEvents txt分類To As New NnsTextBox.NnsTextBox
    Public WithEvents txt部門From As New NnsTextBox.NnsTextBox
    Public WithEvents txt部門To As New NnsTextBox.NnsTextBox
    Public WithEvents txt仕入先From As New NnsTextBox.NnsTextBox
    Public WithEvents txt仕入先To As New NnsTextBox.NnsTextBox
    Public WithEvents txtメーカーFrom As New NnsTextBox.NnsTextBox
    Public WithEvents txtメーカーTo As New NnsTextBox.NnsTextBox
    Public WithEvents txtクラスFrom As New NnsTextBox.NnsTextBox
    Public WithEvents txtクラスTo As New NnsTextBox.NnsTextBox
    Public WithEvents txt商品From As New NnsTextBox.NnsTextBox
    Public WithEvents txt商品To As New NnsTextBox.NnsTextBox
    Public WithEvents txt担当者From As New NnsTextBox.NnsTextBox
    Public WithEvents txt担当者To As New NnsTextBox.NnsTextBox
    Public WithEvents txt得意先From As New NnsTextBox.NnsTextBox
    Public WithEvents txt得意先To As New NnsTextBox.NnsTextBox
    Public WithEvents txtレジFrom As New NnsTextBox.NnsTextBox
    Public WithEvents txtレジTo As New NnsTextBox.NnsTextBox
    Public WithEvents txtカラーFrom As New NnsTextBox.NnsTextBox
    Public WithEvents txtカラーTo As New NnsTextBox.NnsTextBox
    Public WithEvents txtサイズFrom As New NnsTextBox.NnsTextBox
    Public WithEvents txtサイズTo As New NnsTextBox.NnsTextBox
    Public WithEvents txtレポートFrom As New NnsTextBox.NnsTextBox
    Public WithEvents txtレポートTo As New NnsTextBox.NnsTextBox
    Public WithEvents txt品番From As New NnsTextBox.NnsTextBox
    Public WithEvents txt品番to As New NnsTextBox.NnsTextBox
    Public WithEvents chk1_1 As New CheckBox
    Public WithEvents chk1_2 As New CheckBox
    Public WithEvents chk1_3 As New CheckBox
    Public WithEvents chk1_4 As New CheckBox
    Public WithEvents chk1_5 As New CheckBox
    Public WithEvents chk1_6 As New CheckBox
    Public WithEvents chk1_7 As New CheckBox
    Public WithEvents chk1_8 As New CheckBox
    Public WithEvents chk2_1 As New CheckBox
    Public WithEvents chk2_2 As New CheckBox
    Public WithEvents chk2_3 As New CheckBox
    Public WithEvents chk2_4 As New CheckBox
    Public WithEvents chk2_5 As New CheckBox
    Public WithEvents chk2_6 As New CheckBox
    Public WithEvents chk2_7 As New CheckBox
    Public WithEvents chk2_8 As New CheckBox

    Public Sub subFkey_Function()
    End Sub

    Public Sub Sub店舗自由選択()
    End Sub
End Class
