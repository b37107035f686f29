'--------------------------------------------------------------------------------
'　機能：発注検討表２の起動、共通の変数・構造体・名称取得
'--------------------------------------------------------------------------------
Public Module ModMT0224_Main
    Public Const gstrPGMID As String = "MT0224"
    Public Const gstrComma As String = ","
    Public Const gint全店情報 As Integer = 99999          '全店の店舗コード

    'キーの色
    Public gcolB表示 As Color = Color.LightGreen
    Public gcolF表示 As Color = Color.Black
    Public gcolB即印字 As Color = Color.LightSkyBlue
    Public gcolF即印字 As Color = Color.Black
    Public gcolBＰＤＦ As Color = Color.Khaki
    Public gcolFＰＤＦ As Color = Color.Black
    Public gcolBＣＳＶ As Color = Color.PaleTurquoise
    Public gcolFＣＳＶ As Color = Color.Black

    '共通オブジェクト
    Public gobjCommDB As New clsCommDB
    ''' <summary>
    ''' This is a different instance from gobjCommDB.mcnnMate, and pfcDBOpen replaces that field
    ''' with a new connection.
    ''' </summary>
    Public mcnnMate As New Npgsql.NpgsqlConnection
    Public gobjTenpo As New clsTenpo
    Public gobjBunri As New clsBunri
    Public gobjBumon As New clsBumon
    Public gobjTanto As New clsTanto
    Public gobjSystm As New clsSystm
    Public gobjSiire As New clsSiire
    Public gobjMaker As New clsMaker
    Public gobjSyohn As New clsSyohn
    Public gobjSyohn_h As New clsSyohn_h
    Public gobjSNAME As New clsSNAME
    Public gobj日付管理 As New cls日付管理
    ''' <summary>
    ''' These forms are created once when the module loads and then reused. Frm集計明細 keeps its
    ''' settings between runs, so subPara_new has to be called before each set-up.
    ''' </summary>
    Public gFrmMs_Get As New FrmMs_Get
    Public gFrm集計明細 As New Frm集計明細
    Public gFrmプリント範囲 As New Frmプリント範囲

    '初期設定
    Public gintIni会社 As Integer
    ''' <summary>
    ''' Typed counterparts of the Xml初期設定 elements that have the same names.
    ''' </summary>
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String = ""
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String = ""
    Public glngIni担当者 As Long
    Public gintIni複数起動 As Integer
    Public gstrIniオラクル As String = ""
    Public gstrIniCSV_READ_PATH As String = ""
    Public gstrIniCSV_READ_PATHLast As String = ""
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String = ""
    Public gstrIniCSV_WRITE_PATHLast As String = ""
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String = ""
    Public gstrIniPDF_PATH As String = ""
    Public gstrIniLOG_PATH As String = ""
    Public gstrIniLOG As String = ""
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gstrIniプリンター As String = ""
    Public gintIni週開始曜日 As Integer
    Public gintIni下代表示 As Integer
    Public gintIniTotalPage As Integer

    'プログラム共通
    Public gstrVER As String = ""
    Public gstrAPL_PATH As String = ""
    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
    Public gintSyohnTenpoLock As Integer
    Public gint期首 As Integer
    Public gint締日 As Integer
    Public gint処理タイプ As Integer
    Public gHeaderTitle As String = ""
    Public gstrPrinterNm As String = ""
    Public gintPrintType As Integer            '1:表示 2:即印字 3:PDF
    Public gblnItemTenpo As Boolean            '個別店舗
    Public gblnAllTenpo As Boolean             '店舗合計
    Public gblnZero_Ukosu As Boolean           '売上０対象外
    Public gintZaiko_Min As Integer
    Public gintZaiko_Max As Integer
    Public gdtbMain As New DataTable
    Public gdtbSyohn_H As New DataTable

    ''' <summary>
    ''' Pairs a store number with lngJan.
    ''' </summary>
    Public Structure ItemData
        Dim intTenpo As Integer
        Dim lngJan As Long
    End Structure
    Public gItemData As ItemData

    '画面項目定義
    Public Structure 項目Data
        Dim mstrName As String
        Dim mintFlag As Integer
        Dim mintKey As Integer
        Dim mintPosX As Integer
        Dim mintPosY As Integer
        Dim mintIndex As Integer
        Dim mintTabStop As Integer
        Dim mintHome As Integer
        Dim mintOrder As Integer
        Dim mintNoteFlag As Integer
        Dim mstrNoteContents As String
        Dim mintToTxtFlag As Integer
        Dim mstrInitFrom As String
        Dim mstrInitTo As String
        Dim mlngInitFrom As Long
        Dim mlngInitTo As Long
        Dim mintNnsMaxByte As Integer
        Dim mintCopyFlag As Integer
        Dim mstrMemo1 As String
        Dim mstrMemo2 As String
    End Structure
    ''' <summary>
    ''' Holds 24 screen item definitions, indexes 0 to 23.
    ''' </summary>
    Public gudt項目Data(0 To 23) As 項目Data

    'チェックボックス・ラジオボックス定義
    Public Structure ボックス項目Data
        Dim mintFlag As Integer
        Dim mstrGbxNm As String
        Dim mintLocationX As Integer
        Dim mintLocationY As Integer
        Dim mintSizeWidth As Integer
        Dim mintSizeHeight As Integer
        Dim mblnchkNm1Flag As Boolean
        Dim mintchkNm1_X As Integer
        Dim mintchkNm1_Y As Integer
        Dim mstrchkNm1 As String
        Dim mblnchkNm1_Chk As Boolean
        Dim mblnchkNm2Flag As Boolean
        Dim mintchkNm2_X As Integer
        Dim mintchkNm2_Y As Integer
        Dim mstrchkNm2 As String
        Dim mblnchkNm2_Chk As Boolean
        Dim mblnchkNm3Flag As Boolean
        Dim mintchkNm3_X As Integer
        Dim mintchkNm3_Y As Integer
        Dim mstrchkNm3 As String
        Dim mblnchkNm3_Chk As Boolean
        Dim mblnchkNm4Flag As Boolean
        Dim mintchkNm4_X As Integer
        Dim mintchkNm4_Y As Integer
        Dim mstrchkNm4 As String
        Dim mblnchkNm4_Chk As Boolean
        Dim mblnchkNm5Flag As Boolean
        Dim mintchkNm5_X As Integer
        Dim mintchkNm5_Y As Integer
        Dim mstrchkNm5 As String
        Dim mblnchkNm5_Chk As Boolean
        Dim mblnchkNm6Flag As Boolean
        Dim mintchkNm6_X As Integer
        Dim mintchkNm6_Y As Integer
        Dim mstrchkNm6 As String
        Dim mblnchkNm6_Chk As Boolean
        Dim mblnchkNm7Flag As Boolean
        Dim mintchkNm7_X As Integer
        Dim mintchkNm7_Y As Integer
        Dim mstrchkNm7 As String
        Dim mblnchkNm7_Chk As Boolean
        Dim mblnchkNm8Flag As Boolean
        Dim mintchkNm8_X As Integer
        Dim mintchkNm8_Y As Integer
        Dim mstrchkNm8 As String
        Dim mblnchkNm8_Chk As Boolean
    End Structure
    ''' <summary>
    ''' Holds three check-box groups and four radio groups, each with up to eight boxes.
    ''' </summary>
    Public gudtチェックボックス項目Data(0 To 2) As ボックス項目Data
    Public gudtラジオボックス項目Data(0 To 3) As ボックス項目Data

    'コマンド引数
    Public Structure CommandData
        Dim mstrCommand As String
    End Structure
    ''' <summary>
    ''' Holds six command-argument slots, indexes 0 to 5.
    ''' </summary>
    Public gudtCommandData(0 To 5) As CommandData

    '帳票ヘッダー
    Public Structure 帳票ヘッダー項目Data
        Dim mstrHeaderNm1 As String
        Dim mstrHeaderNm2 As String
        Dim mstrHeaderNm3 As String
        Dim mstrHeaderNm4 As String
        Dim mstrHeaderNm5 As String
        Dim mstrHeaderNm6 As String
        Dim mstrHeaderNm7 As String
        Dim mstrHeaderNm8 As String
        Dim mstrHeaderNm9 As String
        Dim mstrHeaderNm10 As String
        Dim mstrHeaderNm11 As String
        Dim mstrHeaderNm12 As String
        Dim mstrHeaderNm13 As String
        Dim mstrHeaderNm14 As String
        Dim mstrHeaderNm15 As String
        Dim mstrHeaderNm16 As String
        Dim mstrHeaderNm17 As String
        Dim mstrHeaderNm18 As String
        Dim mstrHeaderNm19 As String
        Dim mstrHeaderNm20 As String
        Dim mstrHeaderNm21 As String
        Dim mstrHeaderNm22 As String
        Dim mstrHeaderNm23 As String
        Dim mstrHeaderNm24 As String
        Dim mstrHeaderNm25 As String
        Dim mstrHeaderNm26 As String
        Dim mstrHeaderNm27 As String
        Dim mstrHeaderNm28 As String
        Dim mstrHeaderNm29 As String
        Dim mstrHeaderNm30 As String
    End Structure
    ''' <summary>
    ''' Holds five header sets of thirty names each.
    ''' </summary>
    Public gudt帳票ヘッダー項目Data(0 To 4) As 帳票ヘッダー項目Data

    Public Sub Main()
        Dim frmMain As New mFrmMT0224
        Application.EnableVisualStyles()
        'Mono は使用不可のフォームを Close しないため、Load の中の Close（画面定義エラー）に備えて使用可で起動する
        frmMain.Enabled = True
        'Mono は範囲画面の中で閉じたフォームではループを終えないため、範囲画面の間は使用不可にし、閉じた後でここで閉じる
        AddHandler frmMain.Load, Sub()
                                     ' Added after construction, so it runs after any Load handler
                                     ' the form wires itself. The IsDisposed check covers a Load
                                     ' that has already closed the form.
                                     If Not frmMain.IsDisposed Then frmMain.Enabled = False
                                 End Sub
        ' Closes the form on its first Shown, so Application.Run returns at once and all of the
        ' program's work has to finish inside Load.
        AddHandler frmMain.Shown, Sub()
                                      If Not frmMain.IsDisposed Then
                                          frmMain.Enabled = True
                                          frmMain.Close()
                                      End If
                                  End Sub
        ' Blocks until frmMain closes, and Main returns after that.
        Application.Run(frmMain)
    End Sub

    '店舗名称取得　無ければ""
    Public Function fncTenpo_Nm_Get(ByVal intTenpo As Integer) As String
        ' Integer widens to Long for clsMaster.fnc名称_get. gobjTenpo.mcnnMate must be set and open
        ' before this is called.
        Return gobjTenpo.fnc名称_get(intTenpo)
    End Function

    'メーカー名称取得　無ければ""
    Public Function fncMaker_Nm_Get(ByVal intMaker As Integer) As String
        ' Same lookup against MAKER through gobjMaker, which needs its connection set the same
        ' way.
        Return gobjMaker.fnc名称_get(intMaker)
    End Function
End Module
