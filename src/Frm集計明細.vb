'--------------------------------------------------------------------------------
'　機能：集計明細（条件・取得項目から集計し gudtOutTable_1 を作る）
'--------------------------------------------------------------------------------
Public Class Frm集計明細
    Inherits Form

    Public Structure Para基本
        Dim blnWhereFlag As Boolean
        Dim lngFrom As Long
        Dim lngTo As Long
        Dim intGroup As Integer          '0以上:グループ順
    End Structure
    Public Structure Para取得
        Dim blnGetFlag As Boolean
        Dim intTotal41 As Integer
    End Structure
    Public Structure Para明細
        Dim blnGetFlag As Boolean
    End Structure

    Public gPara基本(0 To 30) As Para基本
    Public gPara取得(0 To 99) As Para取得
    Public gPara明細(0 To 30) As Para明細
    Public gcnnMate As Npgsql.NpgsqlConnection
    Public gudtOutTable_1 As New DataTable
    Public gblnCancel As Boolean
    Public gintDataTableNo As Integer
    Public gintBaraType As Integer
    Public gblnFrmDisp As Boolean
    Public gintTanaDate As Integer              '0:直近の棚卸
    Public gblnTanaJanFlag As Boolean           'TANAKANの店舗・商品
    Public gblnAllTenpoOnly As Boolean          'TANAKANが全店コード
    Public gstrHINBANFrom As String = ""
    Public gstrHINBANTo As String = ""

    '自由選択
    Public mudtTENPO_SET() As Integer
    Public mintTENPO_Free_MAX As Integer
    Public mblnTenpoFree As Boolean
    Public mudtBUMON_SET() As Integer
    Public mintBUMON_Free_MAX As Integer
    Public mblnBumonFree As Boolean
    Public mudtSIIRE_SET() As Integer
    Public mintSIIRE_Free_MAX As Integer
    Public mblnSiireFree As Boolean
    Public mudtMAKER_SET() As Integer
    Public mintMAKER_Free_MAX As Integer
    Public mblnMakerFree As Boolean
    Public mudtKISETU_SET() As Integer
    Public mintKISETU_Free_MAX As Integer
    Public mblnKisetuFree As Boolean

    Public Sub subPara_new()
    End Sub
End Class
