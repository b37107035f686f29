'--------------------------------------------------------------------------------
'　機能：自由選択（店舗・部門・仕入先・メーカー・季節）
'--------------------------------------------------------------------------------
Public Class Frm店舗選択
    Inherits Form
    Public Structure TENPO_SET
        Dim blnTSEL As Boolean
        Dim intCd As Integer
    End Structure
    Public mintTenpo_Max As Integer
    Public mudtTENPO_SET() As TENPO_SET
End Class

Public Class Frm部門選択
    Inherits Form
    Public Structure BUMON_SET
        Dim blnBSEL As Boolean
        Dim intCd As Integer
    End Structure
    Public mintBumon_Max As Integer
    Public mudtBUMON_SET() As BUMON_SET
End Class

Public Structure 選択_SET
    Dim blnSEL As Boolean
    Dim intCd As Integer
End Structure

Public Class Frm仕入選択
    Inherits Form
    Public mintSiire_Max As Integer
    Public mudtSiire_SET() As 選択_SET
End Class

Public Class Frmメーカー選択
    Inherits Form
    Public mintmaker_Max As Integer
    Public mudtmaker_SET() As 選択_SET
End Class

'季節（開く画面は無い：項目のみ）
Public Class Frm季節選択
    Public mintKisetu_Max As Integer
    Public mudtKISETU_SET() As 選択_SET
End Class
