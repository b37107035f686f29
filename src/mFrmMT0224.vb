' Collects per-store and all-store item sales and stock quantities, filters and ranks them, and
' outputs the result as a screen report, a printout, a PDF or a CSV file. On load it opens or
' reuses the database connection and passes it, with the shared common object, to every helper
' object. It copies the startup settings into globals and turns a Shift_JIS XML screen definition
' into the global item, checkbox, radio and header definition arrays, writing the definition with
' defaults first when the file is missing. When shown, it sets up the range-input form, subscribes
' to its events and blocks in that form's modal loop, so function keys come back to
' gFrmプリント範囲_Out. The display, print, PDF and CSV keys first run Fncデータ取得実行, which runs the
' summary form several times and merges its results into gdtbMain keyed by store and item.
Option Strict Off
Option Explicit On

Imports NnsTextBox
Imports System.Data
Imports System.IO
Imports System.Xml.Serialization

Public Class mFrmMT0224
    ''' <summary>
    ''' True only when Load opened the connection itself through gobjCommDB. FormClosed closes the
    ''' connection only in that case, so a connection that was already open in ModMT0224_Main and is
    ''' reused here stays open.
    ''' </summary>
    Private mblnDBOpen As Boolean
    '--------------------------------------------------------------------------------
    '　機能：レポート全般に置いて必要となる処理の定義、処理を行う
    '　引数：なし
    '  戻値：なし
    '--------------------------------------------------------------------------------
    Private mstr画面定義_File As String = "\INI\MT0224_発注検討表２.xml"
    ''' <summary>
    ''' Full path of the screen definition, built in subXml_画面定義_Read by adding the relative INI
    ''' path to the startup folder. subXML_NoFile writes the default file to this same path, so the
    ''' path must be set before that call.
    ''' </summary>
    Private mstrXml画面定義_File As String
    ''' <summary>
    ''' The reader and the writer of the definition file both use this code page. A file edited by
    ''' hand must stay in Shift_JIS for its Japanese captions to read back correctly.
    ''' </summary>
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

    ''' <summary>
    ''' Holds the raw comma-separated definition records. The global definition arrays reflect them
    ''' only after subXml_to_項目Data has split and converted each one.
    ''' </summary>
    Public mXml画面定義 As New XmlData
    ''' <summary>
    ''' Built once for XmlData and used both to deserialize an existing definition and to serialize
    ''' the default one.
    ''' </summary>
    Private serializer As XmlSerializer = New XmlSerializer(GetType(XmlData))
    ''' <summary>
    ''' Running record count. Fncデータ取得実行 adds each result-table size to it during the queries, then
    ''' replaces it with the final gdtbMain row count, which decides whether the no-data message
    ''' appears.
    ''' </summary>
    Dim mdecRec_Cnt As Decimal = 0      'レコード件数
    Dim mdecRec_Cnt_M As Decimal = 0
    Dim mdecRec_Cnt_T As Decimal = 0
    Dim mTxtBox As NnsTextBox.NnsTextBox      'テキストボックス参照

    Dim mintTag As Integer
    ''' <summary>
    ''' Raw command line captured in Load. subXml_to_項目Data splits it into gudtCommandData, and
    ''' subCommand_処理 then reads it as the processing type.
    ''' </summary>
    Dim mstrCommand As String
    ''' <summary>
    ''' Index of the item that last received focus on the range form. gFrmプリント範囲_Got updates it only
    ''' when the index changes.
    ''' </summary>
    Private mintBakGot_e As Integer    '前回GOTイベントのＥ項目
    Private mblnBumonFree_Get As Boolean = False        '部門自由設定呼び出し済フラグ
    Private mblnMakerFree_Get As Boolean = False        'メーカー自由設定呼び出し済フラグ
    Private mblnkisetFree_Get As Boolean = False

    ''' <summary>
    ''' Serialized shape of the screen definition file. Each field is one comma-separated record
    ''' whose first field is a placeholder the converters skip. Item records follow the column
    ''' legend kept in Xml名称. Checkbox and radio records carry a group header followed by eight
    ''' four-field boxes, and header records carry up to thirty column captions. XmlSerializer
    ''' writes these public fields as elements.
    ''' </summary>
    Public Structure XmlData
        Dim Xml名称 As String
        Dim Xmlタイトル As String
        Dim Xml店舗 As String
        Dim Xml年月 As String
        Dim Xml日付 As String
        Dim Xml大分類 As String
        Dim Xml分類 As String
        Dim Xml部門 As String
        Dim Xml仕入先 As String
        Dim Xmlメーカー As String
        Dim Xml商品 As String
        Dim Xml得意先 As String
        Dim Xml担当者 As String
        Dim Xmlクラス As String
        Dim Xml委託 As String
        Dim Xmlレポート As String
        Dim Xmlレジ As String
        Dim Xml品番 As String
        Dim Xmlカラー As String
        Dim Xmlサイズ As String
        Dim Xml季節 As String
        Dim Xml年月日 As String
        Dim Xml年月日２ As String
        Dim Xml年月日３ As String
        Dim Xml年月日４ As String
        Dim Xmlチェック1 As String
        Dim Xmlチェック2 As String
        Dim Xmlラジオ1 As String
        Dim Xmlラジオ2 As String
        Dim Xmlラジオ3 As String
        Dim Xml帳票ヘッダーA As String
        Dim Xml帳票ヘッダーB As String
        Dim Xml帳票ヘッダーC As String
        Dim Xml帳票ヘッダーD As String
        Dim Xmlプリンター As String
    End Structure

    ''' <summary>
    ''' Runs whenever this window closes: after the range form's dialog ends, when F1 closes both
    ''' forms, or when a failed definition read closes the form during Load.
    ''' </summary>
    Private Sub mFrmMT0224_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        '---------------------------------------------------------------------------
        'メニューに戻る時の処理
        '---------------------------------------------------------------------------
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast

        '共通終了処理
        gobjCommDB.psb共通終了()

        ' Only a connection this form opened in Load is closed here. A shared connection that was
        ' already open is left as it is.
        If mblnDBOpen Then
            gobjCommDB.mcnnMate.Close()
        End If
        gobjCommDB = Nothing

        ModMT0224_Main.gobjTenpo = Nothing
        ModMT0224_Main.gobjBunri = Nothing
        ModMT0224_Main.gobjBumon = Nothing
        ModMT0224_Main.gobjTanto = Nothing
        ModMT0224_Main.gobjSystm = Nothing
        ModMT0224_Main.gobjSiire = Nothing
        ModMT0224_Main.gobjMaker = Nothing
        ModMT0224_Main.gobjSyohn = Nothing
        ModMT0224_Main.gobjSyohn_h = Nothing

        ModMT0224_Main.gFrmMs_Get = Nothing
        ModMT0224_Main.gFrm集計明細 = Nothing
        ModMT0224_Main.gFrmプリント範囲 = Nothing
        ModMT0224_Main.gobjSNAME = Nothing
    End Sub

    ''' <summary>
    ''' Prepares everything the range form needs before it appears: common start, database
    ''' connection, sharing of the connection and common object, startup settings, the screen
    ''' definition, the term calendar and the empty working tables. If the common start or the
    ''' database open fails, End stops the whole process rather than just closing the form.
    ''' </summary>
    Private Sub mFrmMT0224_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        gstrVER = "Ver " & Me.ProductVersion

        '実行フォルダはどこか？【共用】
        gstrAPL_PATH = Application.StartupPath

        gobjCommDB.mstrPATH = gstrAPL_PATH

        '共通開始処理
        If gobjCommDB.pfc共通開始(Nothing) = False Then
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If
        '---------------------------------------------------------------------------
        'データベース接続処理
        '---------------------------------------------------------------------------
        If ModMT0224_Main.mcnnMate.State = ConnectionState.Closed Then
            ' A closed module connection means this form opens its own. On success the module
            ' variable takes the new connection so later code can share it, and mblnDBOpen records
            ' that this form must close it.
            If gobjCommDB.pfcDBOpen = False Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
            Else
                ModMT0224_Main.mcnnMate = gobjCommDB.mcnnMate
                mblnDBOpen = True
            End If
        Else
            ' An already open module connection is reused by pushing it into gobjCommDB.
            ' mblnDBOpen stays False, so FormClosed leaves that connection open.
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False
        End If

        ' Every helper object and sub-form gets the same connection object, so all their queries
        ' run on the one connection chosen above. These assignments therefore have to follow the
        ' open-or-reuse decision.
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        gobjBunri.mcnnMate = gobjCommDB.mcnnMate
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate
        gobjSiire.mcnnMate = gobjCommDB.mcnnMate
        gobjMaker.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn_h.mcnnMate = gobjCommDB.mcnnMate

        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrm集計明細.gcnnMate = gobjCommDB.mcnnMate
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate
        gobjSNAME.mcnnMate = gobjCommDB.mcnnMate

        ' The helpers and the range form also receive the same common object, so they all work
        ' against one instance and its settings.
        gobjTenpo.mobjcommDB = gobjCommDB
        gobjBunri.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gobjTanto.mobjcommDB = gobjCommDB
        gobjSiire.mobjcommDB = gobjCommDB
        gobjMaker.mobjcommDB = gobjCommDB

        gobjSyohn.mobjcommDB = gobjCommDB
        gobjSyohn_h.mobjcommDB = gobjCommDB

        gFrmプリント範囲.gobjCommDB = gobjCommDB
        gobjSNAME.mobjcommDB = gobjCommDB
        '---------------------------------------------------------------------------
        'プログラム起動時共通処理【共用】
        gobjCommDB.pfcGetSysdate()
        ' Start date and time are first taken from the database clock. Further down they are read
        ' again from the local clock, and those later values are the ones kept.
        gintSTART_Date = gobjCommDB.mintSYSDATE            '開始日付取得
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time       '開始時間取得
        ' Each setting is stored as text in the initial-settings object and converted with CInt,
        ' CLng or CBool. A non-numeric value there raises a conversion exception during Load.
        gintIni会社 = CInt(gobjCommDB.Xml初期設定.Xml会社)
        gintIni店舗 = CInt(gobjCommDB.Xml初期設定.Xml店舗)
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = CInt(gobjCommDB.Xml初期設定.Xml端末)
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = CLng(gobjCommDB.Xml初期設定.Xml担当者)
        gintIni複数起動 = CInt(gobjCommDB.Xml初期設定.Xml複数起動)
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = CInt(gobjCommDB.Xml初期設定.XmlCSV_READ_Last)
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = CInt(gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last)
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
        gintIni端末Level = CInt(gobjCommDB.Xml初期設定.Xml端末Level)
        gintIni担当Level = CInt(gobjCommDB.Xml初期設定.Xml担当Level)
        gintIniメンテMode = CInt(gobjCommDB.Xml初期設定.XmlメンテMode)
        gblnIni実行chk = CBool(gobjCommDB.Xml初期設定.Xml実行チェック)
        gintIniSuperPassWord = CInt(gobjCommDB.Xml初期設定.XmlSuperPassWord)
        gintIniPrintNo = CInt(gobjCommDB.Xml初期設定.XmlPrintNo)        '起動時のプリンター№

        gintIni検索 = CInt(gobjCommDB.Xml初期設定.Xml検索)
        gintIni処理店舗 = CInt(gobjCommDB.Xml初期設定.Xml処理店舗)
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni週開始曜日 = CInt(gobjCommDB.Xml初期設定.Xml週開始曜日)
        gintIni下代表示 = CInt(gobjCommDB.Xml初期設定.Xml下代表示)
        gintIniTotalPage = CInt(gobjCommDB.Xml初期設定.XmlTotalPage)

        ' The store lock starts at 0 and is replaced only when the name record below is found.
        gintSyohnTenpoLock = 0
        ' Looks up one name record for the company using fixed main and sub codes. When the lookup
        ' succeeds, its VALUE1 becomes the store lock, which is then handed to the product object.
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 40

            If .fncその他名_get = True Then
                gintSyohnTenpoLock = Convert.ToInt32(.mudtSNAME(0).mdecVALUE1)
            End If
        End With

        gobjSyohn.mintSyohnTenpoLock = gintSyohnTenpoLock
        ' Command() returns the raw command-line arguments. They are parsed at the end of
        ' subXml_to_項目Data, so they must be captured before the definition is read.
        mstrCommand = Command()
        '---------------------------------------------------------------------------
        subXml_画面定義_Read()
        ' A definition that could not be read closed the form, and FormClosed released the objects.
        If gobjCommDB Is Nothing Then Exit Sub
        '---------------------------------------------------------------------------
        '期首と締日を取得する
        gobjSystm.subシステム_Clear_All()
        ' The system record set is cleared first so no earlier values remain. The company's record
        ' then supplies the start of term and the closing day used by the date manager.
        gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社
        gobjSystm.fncシステム_get()

        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME

        ' The date manager needs the week start day, term start and closing day before Fnc日付範囲取得
        ' and Fnc年月範囲取得 run in gFrmプリント範囲_Disp_New_Go.
        gobj日付管理.mint週開始 = gintIni週開始曜日
        gobj日付管理.mint期首 = gint期首
        gobj日付管理.mint締日 = gint締日

        ' These local-clock values overwrite the ones taken from the database clock above. The
        ' default date range on a new screen is built from gintSTART_Date.
        gintSTART_Date = CInt(Format(Now, "yyyyMMdd"))        '開始日付取得
        gintSTART_Time = CInt(Format(Now, "HHmmss"))            '開始時間取得

        '---------------------------------------------------------------------------
        'データテーブルフィールドセット処理【個別】
        '---------------------------------------------------------------------------
        subMainDataTable_Set()
        '--商品変換用データテーブルの書き込み
        subSyohn_HDataTable_Set()
        ' Leaves the product conversion table with its columns defined and no rows.
        gdtbSyohn_H.Clear()
    End Sub
    ''' <summary>
    ''' Runs once the empty report window is visible. It configures the range form with the
    ''' definitions built during Load, subscribes to its events, and then blocks in its modal loop.
    ''' All later work happens inside that loop through the handlers below, and when the range form
    ''' closes this window closes too.
    ''' </summary>
    Private Sub FrmMT0224_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Returns at once when Load already closed the form and FormClosed released the range
        ' form.
        If gFrmプリント範囲 Is Nothing Then Exit Sub
        ' Every handler is attached before ShowDialog. Events the range form raises while its
        ' dialog is open reach this form only if they were attached beforehand.
        With gFrmプリント範囲
            'イベントの定義
            '(１)Shownイベントから呼ぶイベント
            AddHandler .Frmプリント範囲_ShownGo, AddressOf gFrmプリント範囲_ShownGo   '呼び出し先（Formプリント範囲）のイベントＨＡＮＤＬＥを作る
            '（２）新規セットのイベント
            AddHandler .Frmプリント範囲_Disp_New_Go, AddressOf gFrmプリント範囲_Disp_New_Go
            '（３）出力のイベント
            AddHandler .Frmプリント範囲_Out, AddressOf gFrmプリント範囲_Out
            '（４）テキスト入力イベント
            AddHandler .Frmプリント範囲_TxtIn, AddressOf gFrmプリント範囲_TxtIn
            '（４）フォーカスが外れる時のイベント
            AddHandler .Frmプリント範囲_Lost, AddressOf gFrmプリント範囲_Lost
            '（４）フォーカスを掴んだ時のイベント
            AddHandler .Frmプリント範囲_Got, AddressOf gFrmプリント範囲_Got
            '（５）テキスト値が変更された時のイベント
            AddHandler .Frmプリント範囲_Txtchg, AddressOf gFrmプリント範囲_TxtChg
            '（６）ラジオボタンが変更された時のイベント
            AddHandler .Frmプリント範囲_Rbn1Chg, AddressOf gFrmプリント範囲_Rbn1Chg

            AddHandler .Frmプリント範囲_Rbn2Chg, AddressOf gFrmプリント範囲_Rbn2Chg

            AddHandler .Frmプリント範囲_Rbn3Chg, AddressOf gFrmプリント範囲_Rbn3Chg
            '（７）チェックボックスが変更された時のイベント
            AddHandler .Frmプリント範囲_Chk1Chg, AddressOf gFrmプリント範囲_Chk1Chg

            AddHandler .Frmプリント範囲_Chk2chg, AddressOf gFrmプリント範囲_Chk2Chg

            '設定ファイル名をセット
            .mstr画面定義_File = mstr画面定義_File
            ' The range form receives the command, checkbox, radio and item definition arrays
            ' built by subXml_to_項目Data. It therefore lays out its controls from the same
            ' definition this form read.
            ReDim .gudtCommandData(gudtCommandData.Length)
            .gudtCommandData = gudtCommandData
            ReDim .gudtチェックボックス項目Data(gudtチェックボックス項目Data.Length)
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data
            ReDim .gudtラジオボックス項目Data(gudtラジオボックス項目Data.Length)
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data
            ReDim .gudt項目Data(gudt項目Data.Length)
            .gudt項目Data = gudt項目Data

            ' The report title is Memo1 of item 0, the Xmlタイトル record, with trailing spaces
            ' trimmed. For the window caption every half-width and full-width space is removed and
            ' the program ID is put in front.
            gHeaderTitle = gudt項目Data(0).mstrMemo1.TrimEnd
            .Text = gstrPGMID + Replace(Replace(gHeaderTitle, "　", ""), " ", "")    'frmの名称を指定
            'タイトル表示
            .CntHP.mcntHP_Init()
            .CntHP.mcntHP_NAME(0) = gHeaderTitle    '## P101 mdiヘッダ名称
            .CntHP.mcntHP_NAME(1) = gstrIni名称          'mdiヘッダ会社
            .CntHP.mcntHP_NAME(2) = gstrVER           'mdiヘッダバージョン
            .CntHP.mcntHP_NAME(3) = "店舗番号:"
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")
            .CntHP.mcntHP_NAME(5) = "端末番号:"
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
            .CntHP.mcntHP_NAME(7) = "担当者:"
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")
            'プリンター名称
            If Len(mXml画面定義.Xmlプリンター.Trim) > 0 Then
                .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター
            End If

            .CntHP.mcntHP_Disp()
            'ファンクションキー表示
            .CntFP.mcntFP_Init()
            ' Each function-key slot has an enabled flag, a key label, a caption and two colours.
            ' Slots 13 and 17 reuse the labels F1 and F5 with different captions.
            .CntFP.mcntFPintF_FUNC(0) = True
            .CntFP.mcntFPintF_FUNC(1) = True
            .CntFP.mcntFPstrL_NAME(1) = "F1"
            .CntFP.mcntFPstrB_NAME(1) = "終了"
            .CntFP.mcntFPcolBColor(1) = Color.LightCoral
            .CntFP.mcntFPcolFColor(1) = Color.Black
            .CntFP.mcntFPintF_FUNC(3) = False
            .CntFP.mcntFPstrL_NAME(3) = "F3"
            .CntFP.mcntFPstrB_NAME(3) = "中止"
            .CntFP.mcntFPcolBColor(3) = Color.LightPink
            .CntFP.mcntFPcolFColor(3) = Color.Red
            .CntFP.mcntFPintF_FUNC(5) = True
            .CntFP.mcntFPstrL_NAME(5) = "F5"
            .CntFP.mcntFPstrB_NAME(5) = "表示"
            .CntFP.mcntFPcolBColor(5) = gcolB表示
            .CntFP.mcntFPcolFColor(5) = gcolF表示
            .CntFP.mcntFPintF_FUNC(6) = True
            .CntFP.mcntFPstrL_NAME(6) = "F6"
            .CntFP.mcntFPstrB_NAME(6) = "即印字"
            .CntFP.mcntFPcolBColor(6) = gcolB即印字
            .CntFP.mcntFPcolFColor(6) = gcolF即印字
            .CntFP.mcntFPintF_FUNC(7) = True
            .CntFP.mcntFPstrL_NAME(7) = "F7"
            .CntFP.mcntFPstrB_NAME(7) = "ＰＤＦ"
            .CntFP.mcntFPcolBColor(7) = gcolBＰＤＦ
            .CntFP.mcntFPcolFColor(7) = gcolFＰＤＦ
            .CntFP.mcntFPintF_FUNC(8) = True
            .CntFP.mcntFPstrL_NAME(8) = "F8"
            .CntFP.mcntFPstrB_NAME(8) = "ＣＳＶ"
            .CntFP.mcntFPcolBColor(8) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(8) = gcolFＣＳＶ
            .CntFP.mcntFPintF_FUNC(9) = False
            .CntFP.mcntFPstrL_NAME(9) = "F9"
            .CntFP.mcntFPstrB_NAME(9) = "再分析"
            .CntFP.mcntFPcolBColor(9) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(9) = gcolFＣＳＶ
            .CntFP.mcntFPintF_FUNC(12) = False
            .CntFP.mcntFPstrL_NAME(12) = "F12"
            .CntFP.mcntFPstrB_NAME(12) = "実行"
            .CntFP.mcntFPcolBColor(12) = Color.White
            .CntFP.mcntFPcolFColor(12) = Color.Black

            .CntFP.mcntFPintF_FUNC(13) = False
            .CntFP.mcntFPstrL_NAME(13) = "F1 " '## P121 ADD
            .CntFP.mcntFPstrB_NAME(13) = "担当者" '## P121 ADD
            .CntFP.mcntFPcolBColor(13) = Color.LightGray '## P121 ADD
            .CntFP.mcntFPcolFColor(13) = Color.Black '## P121 ADD

            .CntFP.mcntFPintF_FUNC(17) = False
            .CntFP.mcntFPstrL_NAME(17) = "F5 "
            .CntFP.mcntFPstrB_NAME(17) = "設定"
            .CntFP.mcntFPcolBColor(17) = Color.LightGray
            .CntFP.mcntFPcolFColor(17) = Color.Black

            ' Copies the enabled flags of slots 1 to 24 into the form's Fkey array. The explicit
            ' assignments after the display then override several of them, so F3, slot 13 and slot
            ' 17 end up enabled and F12 disabled.
            For intLoop_idx As Integer = 1 To 24
                .Fkey(intLoop_idx) = .CntFP.mcntFPintF_FUNC(intLoop_idx)
            Next
            .CntFP.cntsubFP_Disp(1)

            .mblnChk_Cancel = False  '### 20080108

            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            .CntHP.mcntHP_Disp()

            .Fkey(1) = True
            .Fkey(3) = True
            .Fkey(5) = True
            .Fkey(6) = True
            .Fkey(7) = True
            .Fkey(8) = True
            .Fkey(12) = False
            .Fkey(13) = True '## P121 ADD
            .Fkey(17) = True '## P121 ADD
            .subFkey_Function()

            ' Sets gint処理タイプ from the first command-line field before the dialog opens.
            Call subCommand_処理()

            ' Sets the default ticks of the two boxes in checkbox group 1, which the default
            ' definition labels per-store and store total. In all-store processing both start
            ' ticked; otherwise only the first.
            If gintIni処理店舗 = gint全店情報 Then
                .gudtチェックボックス項目Data(1).mblnchkNm1_Chk = True
                .gudtチェックボックス項目Data(1).mblnchkNm2_Chk = True
            Else
                .gudtチェックボックス項目Data(1).mblnchkNm1_Chk = True
                .gudtチェックボックス項目Data(1).mblnchkNm2_Chk = False
            End If

            ' ShowDialog blocks until the range form closes. Me.Close then ends this window, which
            ' fires FormClosed and its cleanup.
            .ShowDialog()
            Me.Close()
        End With
    End Sub
    ''' <summary>
    ''' Turns the first command-line field into gint処理タイプ with Val. An empty field gives 0, a
    ''' command line of 3,abc gives field "3" and type 3, and text that Val cannot read as a number
    ''' also gives 0.
    ''' </summary>
    Private Sub subCommand_処理()
        If gudtCommandData(1).mstrCommand = "" Then
            gint処理タイプ = 0
        Else
            gint処理タイプ = CInt(Val(gudtCommandData(1).mstrCommand))
        End If
    End Sub


    ''' <summary>
    ''' Loads the screen definition and fills the global definition arrays from it. A missing file
    ''' is first created from built-in defaults. A file that cannot be deserialized or converted
    ''' shows a message and closes the form, which is why Load checks gobjCommDB afterwards.
    ''' </summary>
    Private Sub subXml_画面定義_Read()
        ' For example, a program started from folder F reads F\INI\MT0224_発注検討表２.xml.
        mstrXml画面定義_File = gstrAPL_PATH + mstr画面定義_File
        If File.Exists(mstrXml画面定義_File) Then
            Dim objStreamReader As New StreamReader(mstrXml画面定義_File, Shift_JIS)
            Try
                ' Conversion runs inside the Try. A record with too few fields or a non-numeric
                ' value therefore ends in the same Catch as a malformed XML file.
                mXml画面定義 = CType(serializer.Deserialize(objStreamReader), XmlData)
                objStreamReader.Close()

                '項目定義に値をセット
                subXml_to_項目Data()
            Catch ex As Exception
                With gobjCommDB
                    If .FncGET_MSG(90, 90) Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                objStreamReader.Close()
                Call Me.Close()
            End Try
        Else
            '設定ファイルが無い時の処理
            Call subXML_NoFile()

            '項目定義に値をセット
            Call subXml_to_項目Data()
        End If
    End Sub

    ''' <summary>
    ''' Builds the default definition and saves it so later starts read the file instead. Xml名称 is a
    ''' column legend and is never parsed. In every item record the columns after Dummy are name,
    ''' flag, key, X, Y, index, tab stop, home, order, note flag, note text, to-text flag, initial
    ''' from, initial to, maximum bytes, copy flag and two memo texts, which sub各項目定義変換処理 reads by
    ''' position.
    ''' </summary>
    Private Sub subXML_NoFile()
        '設定ファイルが無い時の処理
        mXml画面定義.Xml名称 = _
                        "Dummy,Name           ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"
        mXml画面定義.Xmlタイトル = _
                        "Dummy,           ,0001,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,発注検討表２                                        ,                  ,"
        ' Example of the layout: the store record has flag 1, initial range 0 to 99999 and at most
        ' 5 bytes. sub集計明細_共通項目作成 treats From 0 with To 99999 or more as no store filter.
        mXml画面定義.Xml店舗 = _
                        "Dummy,店舗コード*:   ,0001,003,0220,0100,0001,0001,0003,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
        mXml画面定義.Xml年月 = _
                        "Dummy,基準年月*:     ,0000,000,0220,0160,0000,0000,0900,00000,0002,年月                  ,000000001,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"
        mXml画面定義.Xml日付 = _
                        "Dummy,売上期間*:     ,0001,001,0220,0150,0002,0001,0900,00000,0002,日付                  ,000000001,0000000000000,0000088888888,0000000010,00000000,基準日付を設定してください。                                   ,                  ,"
        mXml画面定義.Xml大分類 = _
                        "Dummy,大分類*:     ,0000,004,0220,0215,0000,0000,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml分類 = _
                        "Dummy,分類*:         ,0001,005,0220,0205,0004,0001,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml部門 = _
                        "Dummy,部門*:      　 ,0001,006,0220,0255,0005,0001,0005,00001,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml仕入先 = _
                        "Dummy,仕入先*:     ,0001,007,0220,0305,0006,0001,0008,00001,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"
        mXml画面定義.Xmlメーカー = _
                        "Dummy,メーカー*: ,0001,008,0220,0355,0007,0001,0009,00001,0000,メーカー              ,000000001,0000000000000,0000999999999,0000000009,00000001,メーカーを設定してください。　０－９９９９９９９９９       ,                  ,"
        mXml画面定義.Xml商品 = _
                        "Dummy,商品*:         ,0000,010,0220,0415,0000,0000,0101,00001,0000,商品　　              ,000000001,0000000000000,9999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
        mXml画面定義.Xml得意先 = _
                        "Dummy,得意先*:     ,0000,012,0220,0554,0000,0000,0022,00001,0000,得意先　              ,000000001,0000000000000,0000000999999,0000000005,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xml担当者 = _
                        "Dummy,担当者*:   　,0000,011,0220,0234,0000,0000,0014,00001,0000,担当者　　            ,000000001,0000000000000,0000000099999,0000000005,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xmlクラス = _
                        "Dummy,クラス*:   　,0000,009,0220,0498,0000,0000,0023,00001,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml委託 = _
                        "Dummy,ランク設定 :   ,0000,019,0220,0480,0000,0000,0999,00001,0001,　　                  ,000000001,0000000000070,0000000000090,0000000002,00000000,ＡＢランクの累積構成比を設定してください。　             　　　,                  ,"
        ' Item 14 is the only record with a negative initial From (-100). gFrmプリント範囲_ShownGo
        ' matches this by lowering the From box's minimum and allowing a minus sign, and
        ' fnc実行条件チェック reads its two boxes as the stock-quantity bounds.
        mXml画面定義.Xmlレポート = _
                        "Dummy,対象在庫 : ,0001,015,0220,0405,0008,0001,0999,00001,0000,対象在庫　　          ,000000001,         -100,0000000099999,0000000005,00000000,対象在庫数を設定してください。　０－９９９９  　　       ,                  ,"
        mXml画面定義.Xmlレジ = _
                        "Dummy,レジ番号 :     ,0000,020,0220,0430,0000,0000,0999,00001,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"
        ' Item 16 has a blank From and a z-string To. sub各項目定義変換処理 keeps this record's bounds as
        ' text instead of converting them with CLng.
        mXml画面定義.Xml品番 = _
                        "Dummy,品番*: 　　　　,0000,021,0220,0436,0000,0000,0030,00001,0000,品番番号　            ,000000001,           ,zzzzzzzzzzzzzzz,0000000015,00000001,品番を設定してください。　　　　　　　　　　　　     　　  ,                  ,"
        mXml画面定義.Xmlカラー = _
                        "Dummy,カラー*: 　　,0000,021,0220,0436,0000,0000,1308,00001,0000,カラー　　            ,000000001,0000000000000,0000000000999,0000000003,00000001,カラー番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xmlサイズ = _
                        "Dummy,サイズ*: 　　,0000,021,0220,0486,0000,0000,1306,00001,0000,サイズ                ,000000001,0000000000000,0000000000099,0000000003,00000001,サイズ番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xml季節 = _
                        "Dummy,シーズン*: 　　,0000,021,0220,0160,0000,0000,1303,00001,0000,シーズン              ,000000001,0000000000000,0000000000009,0000000001,00000001,シーズン番号を設定してください。　　　　　　　　　　　　   ,                  ,"
        mXml画面定義.Xml年月日 = _
                        "Dummy,在庫基準日*: ,0001,001,0220,0175,0003,0001,0900,00001,0002,年月日                ,000000000,0000000000000,0000099999999,0000000008,00000000,在庫基準日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日２ = _
                        "Dummy,売上期間*: ,0000,001,0220,0450,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,売上対象期間を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日３ = _
                        "Dummy,年月日３*: ,0000,001,0220,0486,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日４ = _
                        "Dummy,年月日４*: ,0000,001,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        ' Checkbox records hold flag, group caption, X, Y, width and height, then eight boxes of
        ' flag, X, Y and caption. Group 1 starts with its per-store and store-total boxes enabled.
        ' Group 2's first box is the sales-zero exclusion.
        mXml画面定義.Xmlチェック1 = _
                        "Dummy,1,プリント店舗,220,520,590,062,1,152,024,個別店舗,1,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6            ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlチェック2 = _
                        "Dummy,1,対象設定    ,220,450,590,062,1,152,024,売上０対象外,0,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,0,588,014,box7,0,588,014,box8,"
        ' Radio records use the same layout as checkbox records. The full-width space before Dummy
        ' sits in the placeholder field and is never read.
        mXml画面定義.Xmlラジオ1 = _
            "　Dummy,0,対象設定　　,220,450,590,062,1,040,030,売上数  ,1,040,055,売上額  ,1,040,080,仕入数  ,1,040,105,仕入額  ,1,040,130,在庫数　,1,040,155,在庫額　        ,1,040,180,粗利益率,1,040,205,粗利益額,"
        mXml画面定義.Xmlラジオ2 = _
            "　Dummy,0,期間指定    ,010,100,200,300,1,040,040,日 次   ,1,040,080,週      ,1,040,120,月　次  ,1,040,160,４半期  ,1,040,200,年　次  ,1,040,240,期間指定        ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlラジオ3 = _
            "　Dummy,0,横軸項目    ,820,360,180,250,1,040,030,売上数  ,1,040,055,売上額  ,1,040,080,仕入数  ,1,040,105,仕入額  ,1,040,130,在庫数　,1,040,155,在庫額　        ,1,040,180,粗利益率,1,040,205,粗利益額,"
        ' Header set A supplies the CSV column captions; fncCSV_Write_Title uses its first twelve.
        ' Every header record needs at least thirty-one fields, because sub帳票ヘッダー項目定義変換処理 reads
        ' fields 1 to 30.
        mXml画面定義.Xml帳票ヘッダーA = _
            "Dummy,店舗,店舗名称,順位,商品,メーカー,メーカー名称,商品名称,部門,原単価,売単価,期間売上,在庫数,発注数,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーB = _
            "Dummy,アイテム区分,,売上,粗利,売上,粗利,売上,粗利,売上,粗利,売上,粗利,売上,粗利,売上,粗利,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーC = _
            "Dummy,部門,部門名称,売上点数,売上金額,構成比,前年比,売上点数,売上金額,構成比,前年比,売上点数,売上金額,構成比,前年比,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーD = _
            "Dummy,ｱｲﾃﾑ,ｱｲﾃﾑ名称,ﾌﾞﾗﾝﾄﾞ,ﾌﾞﾗﾝﾄﾞ名称,分類小計,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"

        ' An empty printer name leaves the header's printer slot unchanged when the form is shown.
        mXml画面定義.Xmlプリンター = ""


        ' The file is overwritten rather than appended, and written in Shift_JIS to match how it
        ' is read.
        Dim objStreamWriter As New StreamWriter(mstrXml画面定義_File, False, Shift_JIS)

        '指定されたXmlファイルを開く
        Call serializer.Serialize(objStreamWriter, mXml画面定義)

        'ファイルを閉じる
        objStreamWriter.Close()
    End Sub

    ''' <summary>
    ''' Splits each definition record on gstrComma and hands it to the converter for its slot. The
    ''' rest of the form indexes items by these slots: 0 title, 1 store, 4 major category, 5
    ''' category, 6 department, 7 supplier, 8 maker, 9 product, 10 customer, 11 staff, 12 class, 14
    ''' stock bounds, 15 register, 16 item number, 17 colour, 18 size. Reordering these calls would
    ''' break those lookups.
    ''' </summary>
    Private Sub subXml_to_項目Data()

        '項目定義に値をセット
        gudt項目Data(0).mintHome = 14           'タイトル

        Dim strItem() As String = Split(mXml画面定義.Xmlタイトル, gstrComma)
        Call sub各項目定義変換処理(strItem, 0)
        strItem = Split(mXml画面定義.Xml店舗, gstrComma)
        Call sub各項目定義変換処理(strItem, 1)
        strItem = Split(mXml画面定義.Xml年月, gstrComma)
        Call sub各項目定義変換処理(strItem, 2)
        strItem = Split(mXml画面定義.Xml日付, gstrComma)
        Call sub各項目定義変換処理(strItem, 3)
        strItem = Split(mXml画面定義.Xml大分類, gstrComma)
        Call sub各項目定義変換処理(strItem, 4)
        strItem = Split(mXml画面定義.Xml分類, gstrComma)
        Call sub各項目定義変換処理(strItem, 5)
        strItem = Split(mXml画面定義.Xml部門, gstrComma)
        Call sub各項目定義変換処理(strItem, 6)
        strItem = Split(mXml画面定義.Xml仕入先, gstrComma)
        Call sub各項目定義変換処理(strItem, 7)
        strItem = Split(mXml画面定義.Xmlメーカー, gstrComma)
        Call sub各項目定義変換処理(strItem, 8)
        strItem = Split(mXml画面定義.Xml商品, gstrComma)
        Call sub各項目定義変換処理(strItem, 9)
        strItem = Split(mXml画面定義.Xml得意先, gstrComma)
        Call sub各項目定義変換処理(strItem, 10)
        strItem = Split(mXml画面定義.Xml担当者, gstrComma)
        Call sub各項目定義変換処理(strItem, 11)
        strItem = Split(mXml画面定義.Xmlクラス, gstrComma)
        Call sub各項目定義変換処理(strItem, 12)
        strItem = Split(mXml画面定義.Xml委託, gstrComma)
        Call sub各項目定義変換処理(strItem, 13)
        strItem = Split(mXml画面定義.Xmlレポート, gstrComma)
        Call sub各項目定義変換処理(strItem, 14)
        strItem = Split(mXml画面定義.Xmlレジ, gstrComma)
        Call sub各項目定義変換処理(strItem, 15)
        strItem = Split(mXml画面定義.Xml品番, gstrComma)
        Call sub各項目定義変換処理(strItem, 16)
        strItem = Split(mXml画面定義.Xmlカラー, gstrComma)
        Call sub各項目定義変換処理(strItem, 17)
        strItem = Split(mXml画面定義.Xmlサイズ, gstrComma)
        Call sub各項目定義変換処理(strItem, 18)
        strItem = Split(mXml画面定義.Xml季節, gstrComma)
        Call sub各項目定義変換処理(strItem, 19)
        strItem = Split(mXml画面定義.Xml年月日, gstrComma)
        Call sub各項目定義変換処理(strItem, 20)
        strItem = Split(mXml画面定義.Xml年月日２, gstrComma)
        Call sub各項目定義変換処理(strItem, 21)
        strItem = Split(mXml画面定義.Xml年月日３, gstrComma)
        Call sub各項目定義変換処理(strItem, 22)
        strItem = Split(mXml画面定義.Xml年月日４, gstrComma)
        Call sub各項目定義変換処理(strItem, 23)
        'チェックボックスデータセット
        strItem = Split(mXml画面定義.Xmlチェック1, gstrComma)
        Call subチェックボックス定義変換処理(strItem, 1)
        strItem = Split(mXml画面定義.Xmlチェック2, gstrComma)
        Call subチェックボックス定義変換処理(strItem, 2)
        'ラジオボックスデータセット
        strItem = Split(mXml画面定義.Xmlラジオ1, gstrComma)
        Call subラジオボックス定義変換処理(strItem, 1)
        strItem = Split(mXml画面定義.Xmlラジオ2, gstrComma)
        Call subラジオボックス定義変換処理(strItem, 2)
        strItem = Split(mXml画面定義.Xmlラジオ3, gstrComma)
        Call subラジオボックス定義変換処理(strItem, 3)
        '帳票ヘッダーデータセット
        strItem = Split(mXml画面定義.Xml帳票ヘッダーA, gstrComma)
        Call sub帳票ヘッダー項目定義変換処理(strItem, 1)
        strItem = Split(mXml画面定義.Xml帳票ヘッダーB, gstrComma)
        Call sub帳票ヘッダー項目定義変換処理(strItem, 2)
        strItem = Split(mXml画面定義.Xml帳票ヘッダーC, gstrComma)
        Call sub帳票ヘッダー項目定義変換処理(strItem, 3)
        strItem = Split(mXml画面定義.Xml帳票ヘッダーD, gstrComma)
        Call sub帳票ヘッダー項目定義変換処理(strItem, 4)

        ' Publishes the definition's printer name in gstrPrinterNm.
        gstrPrinterNm = mXml画面定義.Xmlプリンター

        ' The command line is parsed last, so its fields are in gudtCommandData before
        ' FrmMT0224_Shown calls subCommand_処理.
        strItem = Split(mstrCommand, gstrComma)
        Call subＣｏｍｍａｎｄ項目定義変換処理(strItem)
    End Sub

    ''' <summary>
    ''' Reads a checkbox group record by position. Fields 1 to 6 describe the group box, and fields
    ''' 7 to 38 hold eight boxes of four fields each, with box n starting at field 4n+3 (box 1 at 7,
    ''' box 8 at 35). CBool turns "1" into True and "0" into False, and captions are trimmed. A
    ''' record with fewer than 39 fields raises an index error.
    ''' </summary>
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        gudtチェックボックス項目Data(intI).mintFlag = CInt(strData(1))
        gudtチェックボックス項目Data(intI).mstrGbxNm = strData(2)
        gudtチェックボックス項目Data(intI).mintLocationX = CInt(strData(3))
        gudtチェックボックス項目Data(intI).mintLocationY = CInt(strData(4))
        gudtチェックボックス項目Data(intI).mintSizeWidth = CInt(strData(5))
        gudtチェックボックス項目Data(intI).mintSizeHeight = CInt(strData(6))
        gudtチェックボックス項目Data(intI).mblnchkNm1Flag = CBool(strData(7))
        gudtチェックボックス項目Data(intI).mintchkNm1_X = CInt(strData(8))
        gudtチェックボックス項目Data(intI).mintchkNm1_Y = CInt(strData(9))
        gudtチェックボックス項目Data(intI).mstrchkNm1 = strData(10).Trim
        gudtチェックボックス項目Data(intI).mblnchkNm2Flag = CBool(strData(11))
        gudtチェックボックス項目Data(intI).mintchkNm2_X = CInt(strData(12))
        gudtチェックボックス項目Data(intI).mintchkNm2_Y = CInt(strData(13))
        gudtチェックボックス項目Data(intI).mstrchkNm2 = strData(14).Trim
        gudtチェックボックス項目Data(intI).mblnchkNm3Flag = CBool(strData(15))
        gudtチェックボックス項目Data(intI).mintchkNm3_X = CInt(strData(16))
        gudtチェックボックス項目Data(intI).mintchkNm3_Y = CInt(strData(17))
        gudtチェックボックス項目Data(intI).mstrchkNm3 = strData(18).Trim
        gudtチェックボックス項目Data(intI).mblnchkNm4Flag = CBool(strData(19))
        gudtチェックボックス項目Data(intI).mintchkNm4_X = CInt(strData(20))
        gudtチェックボックス項目Data(intI).mintchkNm4_Y = CInt(strData(21))
        gudtチェックボックス項目Data(intI).mstrchkNm4 = strData(22).Trim
        gudtチェックボックス項目Data(intI).mblnchkNm5Flag = CBool(strData(23))
        gudtチェックボックス項目Data(intI).mintchkNm5_X = CInt(strData(24))
        gudtチェックボックス項目Data(intI).mintchkNm5_Y = CInt(strData(25))
        gudtチェックボックス項目Data(intI).mstrchkNm5 = strData(26).Trim
        gudtチェックボックス項目Data(intI).mblnchkNm6Flag = CBool(strData(27))
        gudtチェックボックス項目Data(intI).mintchkNm6_X = CInt(strData(28))
        gudtチェックボックス項目Data(intI).mintchkNm6_Y = CInt(strData(29))
        gudtチェックボックス項目Data(intI).mstrchkNm6 = strData(30).Trim
        gudtチェックボックス項目Data(intI).mblnchkNm7Flag = CBool(strData(31))
        gudtチェックボックス項目Data(intI).mintchkNm7_X = CInt(strData(32))
        gudtチェックボックス項目Data(intI).mintchkNm7_Y = CInt(strData(33))
        gudtチェックボックス項目Data(intI).mstrchkNm7 = strData(34).Trim
        gudtチェックボックス項目Data(intI).mblnchkNm8Flag = CBool(strData(35))
        gudtチェックボックス項目Data(intI).mintchkNm8_X = CInt(strData(36))
        gudtチェックボックス項目Data(intI).mintchkNm8_Y = CInt(strData(37))
        gudtチェックボックス項目Data(intI).mstrchkNm8 = strData(38).Trim
    End Sub
    ''' <summary>
    ''' Uses the same positional layout as the checkbox converter but writes into the radio
    ''' definition array. In radio record 1, for example, the first button sits at 040,030 with
    ''' caption 売上数 once trimmed.
    ''' </summary>
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        gudtラジオボックス項目Data(intI).mintFlag = CInt(strData(1))
        gudtラジオボックス項目Data(intI).mstrGbxNm = strData(2)
        gudtラジオボックス項目Data(intI).mintLocationX = CInt(strData(3))
        gudtラジオボックス項目Data(intI).mintLocationY = CInt(strData(4))
        gudtラジオボックス項目Data(intI).mintSizeWidth = CInt(strData(5))
        gudtラジオボックス項目Data(intI).mintSizeHeight = CInt(strData(6))
        gudtラジオボックス項目Data(intI).mblnchkNm1Flag = CBool(strData(7))
        gudtラジオボックス項目Data(intI).mintchkNm1_X = CInt(strData(8))
        gudtラジオボックス項目Data(intI).mintchkNm1_Y = CInt(strData(9))
        gudtラジオボックス項目Data(intI).mstrchkNm1 = strData(10).Trim
        gudtラジオボックス項目Data(intI).mblnchkNm2Flag = CBool(strData(11))
        gudtラジオボックス項目Data(intI).mintchkNm2_X = CInt(strData(12))
        gudtラジオボックス項目Data(intI).mintchkNm2_Y = CInt(strData(13))
        gudtラジオボックス項目Data(intI).mstrchkNm2 = strData(14).Trim
        gudtラジオボックス項目Data(intI).mblnchkNm3Flag = CBool(strData(15))
        gudtラジオボックス項目Data(intI).mintchkNm3_X = CInt(strData(16))
        gudtラジオボックス項目Data(intI).mintchkNm3_Y = CInt(strData(17))
        gudtラジオボックス項目Data(intI).mstrchkNm3 = strData(18).Trim
        gudtラジオボックス項目Data(intI).mblnchkNm4Flag = CBool(strData(19))
        gudtラジオボックス項目Data(intI).mintchkNm4_X = CInt(strData(20))
        gudtラジオボックス項目Data(intI).mintchkNm4_Y = CInt(strData(21))
        gudtラジオボックス項目Data(intI).mstrchkNm4 = strData(22).Trim
        gudtラジオボックス項目Data(intI).mblnchkNm5Flag = CBool(strData(23))
        gudtラジオボックス項目Data(intI).mintchkNm5_X = CInt(strData(24))
        gudtラジオボックス項目Data(intI).mintchkNm5_Y = CInt(strData(25))
        gudtラジオボックス項目Data(intI).mstrchkNm5 = strData(26).Trim
        gudtラジオボックス項目Data(intI).mblnchkNm6Flag = CBool(strData(27))
        gudtラジオボックス項目Data(intI).mintchkNm6_X = CInt(strData(28))
        gudtラジオボックス項目Data(intI).mintchkNm6_Y = CInt(strData(29))
        gudtラジオボックス項目Data(intI).mstrchkNm6 = strData(30).Trim
        gudtラジオボックス項目Data(intI).mblnchkNm7Flag = CBool(strData(31))
        gudtラジオボックス項目Data(intI).mintchkNm7_X = CInt(strData(32))
        gudtラジオボックス項目Data(intI).mintchkNm7_Y = CInt(strData(33))
        gudtラジオボックス項目Data(intI).mstrchkNm7 = strData(34).Trim
        gudtラジオボックス項目Data(intI).mblnchkNm8Flag = CBool(strData(35))
        gudtラジオボックス項目Data(intI).mintchkNm8_X = CInt(strData(36))
        gudtラジオボックス項目Data(intI).mintchkNm8_Y = CInt(strData(37))
        gudtラジオボックス項目Data(intI).mstrchkNm8 = strData(38).Trim
    End Sub

    ''' <summary>
    ''' Copies one item record into gudt項目Data(intI) by position. The to-text flag counts only when
    ''' the item's flag is 1; any other flag forces it to 0, so only a From box is used. Bounds are
    ''' converted to numbers except in slot 16, which keeps them as text with the To trimmed. A
    ''' blank bound in any other slot makes CLng raise an error.
    ''' </summary>
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        gudt項目Data(intI).mstrName = strData(1)
        gudt項目Data(intI).mintFlag = CInt(strData(2))
        gudt項目Data(intI).mintKey = CInt(strData(3))
        gudt項目Data(intI).mintPosX = CInt(strData(4))
        gudt項目Data(intI).mintPosY = CInt(strData(5))
        gudt項目Data(intI).mintIndex = CInt(strData(6))
        gudt項目Data(intI).mintTabStop = CInt(strData(7))
        gudt項目Data(intI).mintHome = CInt(strData(8))
        gudt項目Data(intI).mintOrder = CInt(strData(9))
        gudt項目Data(intI).mintNoteFlag = CInt(strData(10))
        gudt項目Data(intI).mstrNoteContents = strData(11)
        If gudt項目Data(intI).mintFlag = 1 Then
            gudt項目Data(intI).mintToTxtFlag = CInt(strData(12))
        Else
            gudt項目Data(intI).mintToTxtFlag = 0
        End If
        If intI = 16 Then
            gudt項目Data(intI).mstrInitFrom = strData(13)
            gudt項目Data(intI).mstrInitTo = strData(14).Trim
        Else
            gudt項目Data(intI).mlngInitFrom = CLng(strData(13))
            gudt項目Data(intI).mlngInitTo = CLng(strData(14))
        End If

        gudt項目Data(intI).mintNnsMaxByte = CInt(strData(15))
        gudt項目Data(intI).mintCopyFlag = CInt(strData(16))
        gudt項目Data(intI).mstrMemo1 = strData(17)
        gudt項目Data(intI).mstrMemo2 = strData(18)
    End Sub
    ''' <summary>
    ''' Copies at most the first five comma fields of the command line into gudtCommandData(1) to
    ''' (5). Extra fields are ignored, and slots past the supplied fields keep their earlier values.
    ''' For example, 2,A puts 2 in slot 1 and A in slot 2. An empty command line splits into one
    ''' empty field, so slot 1 becomes empty and the processing type 0.
    ''' </summary>
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)
        Dim intLoopC As Integer
        For intLoopC = 0 To strData.GetUpperBound(0)
            Select Case intLoopC
                Case 0
                    gudtCommandData(1).mstrCommand = strData(0)
                Case 1
                    gudtCommandData(2).mstrCommand = strData(1)
                Case 2
                    gudtCommandData(3).mstrCommand = strData(2)
                Case 3
                    gudtCommandData(4).mstrCommand = strData(3)
                Case 4
                    gudtCommandData(5).mstrCommand = strData(4)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Copies fields 1 to 30 of a header record into the thirty captions of header set intI. Empty
    ''' fields become empty captions.
    ''' </summary>
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm1 = strData(1)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm2 = strData(2)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm3 = strData(3)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm4 = strData(4)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm5 = strData(5)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm6 = strData(6)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm7 = strData(7)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm8 = strData(8)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm9 = strData(9)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm10 = strData(10)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm11 = strData(11)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm12 = strData(12)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm13 = strData(13)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm14 = strData(14)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm15 = strData(15)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm16 = strData(16)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm17 = strData(17)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm18 = strData(18)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm19 = strData(19)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm20 = strData(20)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm21 = strData(21)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm22 = strData(22)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm23 = strData(23)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm24 = strData(24)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm25 = strData(25)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm26 = strData(26)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm27 = strData(27)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm28 = strData(28)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm29 = strData(29)
        gudt帳票ヘッダー項目Data(intI).mstrHeaderNm30 = strData(30)

    End Sub

    Public Sub gFrmプリント範囲_TxtIn(ByVal e As Integer)

        Select Case e
        End Select

    End Sub

    ''' <summary>
    ''' Runs when the range form first shows. It lets the stock lower bound go down to -9999 with a
    ''' minus sign, redraws the header title and puts the cursor in the store From box.
    ''' </summary>
    Public Sub gFrmプリント範囲_ShownGo()

        With gFrmプリント範囲
            '１）範囲部分の値をセット
            .txtレポートFrom.NnsMinValue = -9999
            .txtレポートFrom.Nnsﾏｲﾅｽ = True
            '２）その他必要数値、文字データのセット

            .CntHP.mcntHP_NAME(0) = gHeaderTitle    '## P101 mdiヘッダ名称
            .CntHP.mcntHP_Disp()

            .txt店舗From.Focus()
        End With

    End Sub

    ''' <summary>
    ''' Fills a new screen with defaults. The date manager gets today's start date as both ends, and
    ''' the monthly start and end computed by Fnc日付範囲取得 and Fnc年月範囲取得 fill the sales-period boxes.
    ''' The 0000/00/00 mask puts slashes after the fourth and sixth digits of the eight-digit
    ''' yyyyMMdd numbers, and the stock base-date box shows today.
    ''' </summary>
    Public Sub gFrmプリント範囲_Disp_New_Go()
        With gobj日付管理
            .mintStartDate = gintSTART_Date
            .mintEndDate = gintSTART_Date

            .Fnc日付範囲取得()
            .Fnc年月範囲取得()

            gFrmプリント範囲.txt日付From.Text = Format(.mintStart月日付, "0000/00/00")
            gFrmプリント範囲.txt日付To.Text = Format(.mintEnd月日付, "0000/00/00")


            gFrmプリント範囲.txt年月日From.Text = Format(Now, "yyyy/MM/dd")
        End With

        ' Sets the initial focus. In all-store processing, the store box gets focus when the store
        ' item has flag 1; otherwise the base-date box gets focus and the free store selection
        ' opens. With a single processing store, the period box gets focus.
        With gFrmプリント範囲
            If gintIni処理店舗 = gint全店情報 Then
                If .gudt項目Data(1).mintFlag = 1 Then
                    .txt店舗From.Focus()
                Else
                    .txt年月日From.Focus()
                    .Sub店舗自由選択()
                End If
            Else
                .txt日付From.Focus()
            End If
        End With
    End Sub
    Public Sub gFrmプリント範囲_TxtChg(ByVal e As Integer)
        With gFrmプリント範囲
            Select Case e
            End Select
        End With

    End Sub
    ''' <summary>
    ''' The cancel flag suppresses at most one focus-loss pass, because every call clears it at the
    ''' end.
    ''' </summary>
    Public Sub gFrmプリント範囲_Lost(ByVal e As Integer)
        If (gFrmプリント範囲 Is Nothing) Then
            Exit Sub
        End If

        With gFrmプリント範囲
            If .mblnChk_Cancel = False Then
                Select Case e
                End Select
            End If
            .mblnChk_Cancel = False
        End With

    End Sub
    Public Sub gFrmプリント範囲_Rbn1Chg(ByVal e As Integer)
        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select

    End Sub
    Public Sub gFrmプリント範囲_Rbn2Chg(ByVal e As Integer)
        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select


    End Sub
    Public Sub gFrmプリント範囲_Rbn3Chg(ByVal e As Integer)
        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select
    End Sub


    Public Sub gFrmプリント範囲_Chk1Chg(ByVal e As Integer)
        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select


    End Sub
    Public Sub gFrmプリント範囲_Chk2Chg(ByVal e As Integer)
        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select

    End Sub


    ''' <summary>
    ''' Remembers which item last received focus. The value is only stored here, not acted on.
    ''' </summary>
    Public Sub gFrmプリント範囲_Got(ByVal e As Integer) '## P050 CHG
        If mintBakGot_e <> e Then
            mintBakGot_e = e
        End If
    End Sub
    ''' <summary>
    ''' Writes the ranked table to a CSV file chosen through the common save routine. The default
    ''' name is the space-free title plus the program ID. The folder is the last one used when
    ''' gintIniCSV_WRITE_Last is 1, otherwise the configured one. Only status 0 writes the title
    ''' line, the caption line and the rows, in that order; the other statuses just show their own
    ''' message.
    ''' </summary>
    Private Sub subＣＳＶ書出処理()
        Dim intWrite_Status As Integer

        With gobjCommDB
            If .FncGET_MSG(26, 26) = True Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
        End With
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        'タイトル設定
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"
        'ファイルパス名称の設定
        If gintIniCSV_WRITE_Last = 1 Then
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
        End If
        'ファイル名称設定
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"
        'フィルター条件設定
        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"
        gobjCommDB.pfcCSV_Write_Main()
        intWrite_Status = gobjCommDB.mintCSV_Write_Status
        If intWrite_Status = 0 Then     'OK
            With gobjCommDB
                If .FncGET_MSG(26, 26) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            If fncCSV_Write_Head() = True Then
                If fncCSV_Write_Item() = True Then
                    '連続して作成する場合は、ファイルパスは最後に保管されたものを使用する。
                    With gobjCommDB
                        If .FncGET_MSG(27, 27) = True Then
                            gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                        End If
                    End With
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                    ' Keeping the chosen folder lets the next export in this session start from
                    ' it, and FormClosed saves it into the settings.
                    gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path
                End If
            End If
        ElseIf intWrite_Status = 1 Then 'NG
            With gobjCommDB
                If .FncGET_MSG(21, 21) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With
        ElseIf intWrite_Status = 2 Then 'キャンセル
            With gobjCommDB
                If .FncGET_MSG(22, 22) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With
        Else            'その他NG
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With
        End If


    End Sub
    ''' <summary>
    ''' Writes the first CSV line: the space-free title, the program ID in parentheses and a line
    ''' break. This call passes False as the second argument, while every later line passes True.
    ''' The caption line is written only if this call succeeds.
    ''' </summary>
    Private Function fncCSV_Write_Head() As Boolean
        Dim strTitle1 As String = gHeaderTitle
        strTitle1 = Replace(Replace(strTitle1, "　", ""), " ", "")
        strTitle1 = strTitle1 & "(" & gstrPGMID & ")" & vbNewLine
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strTitle1) = True Then
            'タイトル行の書き込み
            If fncCSV_Write_Title() = True Then
                Return True
            Else
                Return False
            End If
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)
                End If
                Return False
            End With
        End If
    End Function
    ''' <summary>
    ''' Builds the caption line from the first twelve captions of header set 1, each followed by
    ''' gstrComma, so it ends with a trailing separator just like each data row. These twelve
    ''' captions must stay aligned with the twelve values fncCSV_Write_Item writes per row.
    ''' </summary>
    Private Function fncCSV_Write_Title() As Boolean
        Dim strTitle_L As String = ""
        Dim intI1 As Integer = 1
        strTitle_L = strTitle_L & (gudt帳票ヘッダー項目Data(intI1).mstrHeaderNm1 & gstrComma)
        strTitle_L = strTitle_L & (gudt帳票ヘッダー項目Data(intI1).mstrHeaderNm2 & gstrComma)
        strTitle_L = strTitle_L & (gudt帳票ヘッダー項目Data(intI1).mstrHeaderNm3 & gstrComma)
        strTitle_L = strTitle_L & (gudt帳票ヘッダー項目Data(intI1).mstrHeaderNm4 & gstrComma)
        strTitle_L = strTitle_L & (gudt帳票ヘッダー項目Data(intI1).mstrHeaderNm5 & gstrComma)
        strTitle_L = strTitle_L & (gudt帳票ヘッダー項目Data(intI1).mstrHeaderNm6 & gstrComma)
        strTitle_L = strTitle_L & (gudt帳票ヘッダー項目Data(intI1).mstrHeaderNm7 & gstrComma)
        strTitle_L = strTitle_L & (gudt帳票ヘッダー項目Data(intI1).mstrHeaderNm8 & gstrComma)
        strTitle_L = strTitle_L & (gudt帳票ヘッダー項目Data(intI1).mstrHeaderNm9 & gstrComma)
        strTitle_L = strTitle_L & (gudt帳票ヘッダー項目Data(intI1).mstrHeaderNm10 & gstrComma)
        strTitle_L = strTitle_L & (gudt帳票ヘッダー項目Data(intI1).mstrHeaderNm11 & gstrComma)
        strTitle_L = strTitle_L & (gudt帳票ヘッダー項目Data(intI1).mstrHeaderNm12 & gstrComma)

        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strTitle_L) = True Then
            Return True
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            Return False
        End If
    End Function
    ''' <summary>
    ''' Writes one CSV line per gdtbMain row, in sorted and ranked order, updating the progress bar
    ''' on each row. The columns are store code, store name or 店舗合計 for the all-store row, rank,
    ''' item code, maker code, maker name, item name, then BUMON, DKIN, UKIN, UKOSU and ZKOSU. The
    ''' first failed write stops the loop and returns False; an empty table writes nothing and
    ''' returns True.
    ''' </summary>
    Private Function fncCSV_Write_Item() As Boolean
        Dim i As Integer
        Dim intRecords_Count As Integer
        Dim rowDetail As DataRow
        Dim strTitle_L As String
        intRecords_Count = gdtbMain.Rows.Count
        With gFrmプリント範囲
            ' The progress maximum is the last row index, so the bar reaches its end on the final
            ' row.
            gFrmプリント範囲.CntFP.mcntFPintPbar(0) = intRecords_Count - 1
            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 0
            fncCSV_Write_Item = True
            For i = 0 To intRecords_Count - 1
                gFrmプリント範囲.CntFP.mcntFPintPbar(1) = i
                gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
                rowDetail = gdtbMain.Rows(i)
                '** データ項目セット

                strTitle_L = ""
                strTitle_L = strTitle_L & Format(CInt(rowDetail("TENPO")), "#0") & gstrComma
                ' The all-store row gets the fixed text 店舗合計 instead of a name lookup through
                ' fncTenpo_Nm_Get.
                If CInt(rowDetail("TENPO")) = gint全店情報 Then
                    strTitle_L = strTitle_L & "店舗合計" & gstrComma
                Else
                    strTitle_L = strTitle_L & (fncTenpo_Nm_Get(CInt(rowDetail("TENPO"))) & gstrComma)
                End If

                strTitle_L = strTitle_L & Format(CInt(rowDetail("ORDER")), "#0") & gstrComma

                strTitle_L = strTitle_L & Format(CLng(rowDetail("SYOHN")), "#0") & gstrComma
                strTitle_L = strTitle_L & Format(CInt(rowDetail("MAKER")), "#0") & gstrComma
                strTitle_L = strTitle_L & (fncMaker_Nm_Get(CInt(rowDetail("MAKER"))) & gstrComma)
                strTitle_L = strTitle_L & CStr(rowDetail("NAME")) & gstrComma

                ' These columns go to Format without CInt, so the Decimal quantities are printed
                ' rounded to whole numbers by the #0 mask.
                strTitle_L = strTitle_L & Format(rowDetail("BUMON"), "#0") & gstrComma
                strTitle_L = strTitle_L & Format(rowDetail("DKIN"), "#0") & gstrComma
                strTitle_L = strTitle_L & Format(rowDetail("UKIN"), "#0") & gstrComma
                strTitle_L = strTitle_L & Format(rowDetail("UKOSU"), "#0") & gstrComma
                strTitle_L = strTitle_L & Format(rowDetail("ZKOSU"), "#0") & gstrComma
                If FncCSV_Write(strTitle_L) = False Then
                    Return False
                End If
            Next
        End With
    End Function
    ''' <summary>
    ''' Writes one finished line through the common CSV writer and shows the common error message if
    ''' that fails. The caller stops on False.
    ''' </summary>
    Private Function FncCSV_Write(ByVal strData As String) As Boolean
        Dim blnFlag As Boolean = True

        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) = True Then
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            blnFlag = False
        End If

        Return blnFlag
    End Function

    ''' <summary>
    ''' Feeds the summary form's current result table into gdtbMain. Types 1 and 2 skip rows whose
    ''' GSYOHN is 0. Types 10 and 11 pass every row, because subRowData_Syori only updates rows that
    ''' already exist for them.
    ''' </summary>
    Private Sub subdtbData_To_dtbMain_Syori(ByVal intType As Integer)
        Dim iCnt As Integer
        Dim iMAX As Integer
        Dim dROW As DataRow
        With gFrm集計明細
            Select Case intType
                Case 1
                    iMAX = .gudtOutTable_1.Rows.Count
                    For iCnt = 0 To iMAX - 1
                        dROW = .gudtOutTable_1.Rows(iCnt)
                        If CLng(dROW("GSYOHN")) <> 0 Then
                            subRowData_Syori(intType, .gudtOutTable_1.Rows(iCnt))
                        End If
                    Next
                Case 2
                    iMAX = .gudtOutTable_1.Rows.Count
                    For iCnt = 0 To iMAX - 1
                        dROW = .gudtOutTable_1.Rows(iCnt)
                        If CLng(dROW("GSYOHN")) <> 0 Then
                            subRowData_Syori(intType, .gudtOutTable_1.Rows(iCnt))
                        End If
                    Next
                Case 10, 11
                    iMAX = .gudtOutTable_1.Rows.Count
                    For iCnt = 0 To iMAX - 1
                        subRowData_Syori(intType, .gudtOutTable_1.Rows(iCnt))
                    Next
            End Select
        End With
    End Sub
    ''' <summary>
    ''' Applies one result row to up to two gdtbMain rows: the store row keyed by GTENPO and GSYOHN
    ''' when per-store output is on, and the all-store row keyed by gint全店情報 and GSYOHN when the
    ''' total is on. For example, sales of 4 at store 3 and 6 at store 5 for the same item, with
    ''' both options on, give store rows of 4 and 6 and an all-store row of 10. Types 10 and 11
    ''' never insert, so they only complete rows created by the sales or stock pass.
    ''' </summary>
    Private Sub subRowData_Syori(ByVal intType As Integer, ByVal dROW As DataRow)
        Dim keys(1) As Object
        Dim rowFind As DataRow  'rowから探したROWデータ

        If gblnItemTenpo Then
            gItemData.intTenpo = CInt(dROW("GTENPO"))
            gItemData.lngJan = CLng(dROW("GSYOHN"))
            ' The key order, store then item, matches the primary key built in
            ' subMainDataTable_Set, and Rows.Find requires that order.
            keys(0) = gItemData.intTenpo
            keys(1) = gItemData.lngJan
            rowFind = gdtbMain.Rows.Find(keys)
            If rowFind Is Nothing Then
                '無ければInsert
                If Not (intType = 10 Or intType = 11) Then
                    subMain_Insert(intType, dROW)
                End If
            Else
                'あればUpdate
                subMain_Update(intType, rowFind, dROW)
            End If
        End If
        If gblnAllTenpo Then
            gItemData.intTenpo = gint全店情報
            gItemData.lngJan = CLng(dROW("GSYOHN"))
            keys(0) = gItemData.intTenpo
            keys(1) = gItemData.lngJan
            rowFind = gdtbMain.Rows.Find(keys)
            If rowFind Is Nothing Then
                '無ければInsert
                If Not (intType = 10 Or intType = 11) Then
                    subMain_Insert(intType, dROW)
                End If
            Else
                'あればUpdate
                subMain_Update(intType, rowFind, dROW)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Creates a row keyed from gItemData, which the caller must set first. subMain_Update then
    ''' applies values on top of the column defaults, and only after that is the row added, so it
    ''' joins the table already holding its first values.
    ''' </summary>
    Private Sub subMain_Insert(ByVal intType As Integer, ByVal dRow As DataRow)
        'Insert処理
        Dim rowNew As DataRow
        rowNew = gdtbMain.NewRow
        rowNew("TENPO") = gItemData.intTenpo
        rowNew("SYOHN") = gItemData.lngJan
        subMain_Update(intType, rowNew, dRow)
        gdtbMain.Rows.Add(rowNew)

    End Sub
    ''' <summary>
    ''' Applies one result row to a gdtbMain row. Types 1 and 2 add to running sales and stock
    ''' quantities, so an item seen in several result rows accumulates; the zero column defaults
    ''' make the first addition start from 0. Types 10 and 11 copy five values only while BUMON is
    ''' still 0, so the first matching result row fills the row and later matches are ignored.
    ''' </summary>
    Private Sub subMain_Update(ByVal intType As Integer, ByVal rowFind As DataRow, ByVal dRow As DataRow)
        Select Case intType
            Case 1       'アイテム別数量セット
                rowFind("UKOSU") = CDec(rowFind("UKOSU")) + CDec(dRow("URIALL_KOSU"))
            Case 2       'アイテム別数量セット（期間）
                rowFind("ZKOSU") = CDec(rowFind("ZKOSU")) + CDec(dRow("TOT1_KOSU"))
            Case 10
                ' BUMON 0 is the not-yet-filled marker. If the source MAIN_KOSU is itself 0, the
                ' row stays open to a later result row.
                If CInt(rowFind("BUMON")) = 0 Then
                    rowFind("BUMON") = CInt(dRow("MAIN_KOSU"))
                    rowFind("UKIN") = CInt(dRow("MAIN_DKEI"))
                    rowFind("DKIN") = CInt(dRow("MAIN_URKEI"))
                    rowFind("MAKER") = CInt(dRow("MAIN_COUNT"))
                    rowFind("NAME") = CStr(dRow("MAIN_NAME"))
                End If
            Case 11
                If CInt(rowFind("BUMON")) = 0 Then
                    rowFind("BUMON") = CInt(dRow("TENPOJAN_KOSU"))
                    rowFind("UKIN") = CInt(dRow("TENPOJAN_DKEI"))
                    rowFind("DKIN") = CInt(dRow("TENPOJAN_URKEI"))
                    rowFind("MAKER") = CInt(dRow("TENPOJAN_COUNT"))
                    rowFind("NAME") = CStr(dRow("TENPOJAN_NAME"))
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Drops rows whose stock quantity is outside gintZaiko_Min to gintZaiko_Max. When
    ''' gblnZero_Ukosu is set, it also drops in-range rows whose sales quantity is 0 or less. It
    ''' walks from the last row to the first so a removal does not shift rows not yet visited.
    ''' Example with bounds 0 to 5 and the zero-sales option on: stock 3 with sales 0 is removed,
    ''' stock 3 with sales 2 stays, and stock 7 is removed whatever its sales.
    ''' </summary>
    Private Sub Sub売上在庫範囲_Check()
        Dim iCnt As Integer
        Dim iMax As Integer
        Dim dRow As DataRow
        Dim intZaiko As Integer
        Dim intUri_Kosu As Integer
        iMax = gdtbMain.Rows.Count - 1
        For iCnt = iMax To 0 Step -1
            dRow = gdtbMain.Rows(iCnt)
            intUri_Kosu = CInt(dRow("UKOSU"))       '売上数
            intZaiko = CInt(dRow("ZKOSU"))           '在庫数
            If intZaiko >= gintZaiko_Min And intZaiko <= gintZaiko_Max Then
                If gblnZero_Ukosu = True And intUri_Kosu <= 0 Then
                    '削除
                    gdtbMain.Rows.Remove(dRow)
                End If
            Else
                '削除
                gdtbMain.Rows.Remove(dRow)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Numbers rows 1, 2, 3 and so on within each store, restarting whenever the store code
    ''' changes, so gdtbMain must already be sorted by store first. For example, stores 1, 1, 1, 2,
    ''' 2 in that order get ranks 1, 2, 3, 1, 2; within a store the order comes from the sort on
    ''' sales and stock quantities.
    ''' </summary>
    Private Sub Sub売上順位_check()
        Dim iCnt As Integer
        Dim iMAX As Integer
        Dim iBTENPO As Integer
        Dim iTENPO As Integer
        Dim dROW As DataRow
        Dim iJor As Integer
        iMAX = gdtbMain.Rows.Count - 1
        '順位をセット
        iBTENPO = -1        '店舗コード 0 の先頭行も 1 位から
        For iCnt = 0 To iMAX
            dROW = gdtbMain.Rows(iCnt)
            '順位セット
            iTENPO = CInt(dROW("TENPO"))
            If iTENPO <> iBTENPO Then
                iJor = 1
            End If
            dROW("ORDER") = iJor
            iJor = iJor + 1
            iBTENPO = iTENPO
        Next
    End Sub
    ''' <summary>
    ''' Hands gdtbMain to the stock helper along with company, store and terminal from the startup
    ''' settings. The import flag is True only when the all-store total alone is requested. Returns
    ''' False when the helper reports failure.
    ''' </summary>
    Private Function FncTANAKAN_SUB_Syori() As Boolean
        Dim blnFlag As Boolean = True
        Dim blnImpFlag As Boolean = False
        Dim frmSUB As New clsTANAKAN_SUB.mclsTANAKAN_SUB
        With frmSUB
            .mintKAISYA = gintIni会社
            .mintTENPO = gintIni店舗
            .mintTNMTNO = gintIni端末
            If gblnItemTenpo = False And gblnAllTenpo = True Then
                blnImpFlag = True
            End If
            If .FncMain_To_TANAKAN_SET_GO(gdtbMain, blnImpFlag) = True Then
                '在庫データを取得
                '処理無し
            Else
                blnFlag = False
            End If
        End With
        Return blnFlag

    End Function
    ''' <summary>
    ''' Defines gdtbMain with a composite primary key of TENPO and SYOHN, which Rows.Find relies on.
    ''' Every column gets a default, so new rows can be summed into without null checks. The sort
    ''' step later swaps gdtbMain for a Clone, which keeps this schema and key.
    ''' </summary>
    Private Sub subMainDataTable_Set()
        Dim dc(1) As DataColumn
        gdtbMain.Clear()
        dc(0) = gdtbMain.Columns.Add("TENPO", GetType(Integer))
        gdtbMain.Columns("TENPO").DefaultValue = 0
        dc(1) = gdtbMain.Columns.Add("SYOHN", GetType(Long))
        gdtbMain.Columns("SYOHN").DefaultValue = 0
        gdtbMain.PrimaryKey = dc
        gdtbMain.Columns.Add("ORDER", GetType(Integer))
        gdtbMain.Columns("ORDER").DefaultValue = 0
        gdtbMain.Columns.Add("NAME", GetType(String))
        gdtbMain.Columns("NAME").DefaultValue = ""
        gdtbMain.Columns.Add("BUMON", GetType(Integer))
        gdtbMain.Columns("BUMON").DefaultValue = 0
        gdtbMain.Columns.Add("MAKER", GetType(Integer))
        gdtbMain.Columns("MAKER").DefaultValue = 0
        gdtbMain.Columns.Add("DKIN", GetType(Integer))
        gdtbMain.Columns("DKIN").DefaultValue = 0
        gdtbMain.Columns.Add("UKIN", GetType(Integer))
        gdtbMain.Columns("UKIN").DefaultValue = 0
        gdtbMain.Columns.Add("UKOSU", GetType(Decimal))
        gdtbMain.Columns("UKOSU").DefaultValue = 0
        gdtbMain.Columns.Add("ZKOSU", GetType(Decimal))
        gdtbMain.Columns("ZKOSU").DefaultValue = 0

    End Sub
    ''' <summary>
    ''' Uses the same store-and-item key as gdtbMain, with only descriptive and price columns. Load
    ''' creates it and leaves it empty.
    ''' </summary>
    Private Sub subSyohn_HDataTable_Set()
        Dim dc(1) As DataColumn
        gdtbSyohn_H.Clear()

        dc(0) = gdtbSyohn_H.Columns.Add("TENPO", GetType(Integer))
        gdtbSyohn_H.Columns("TENPO").DefaultValue = 0
        dc(1) = gdtbSyohn_H.Columns.Add("SYOHN", GetType(Long))
        gdtbSyohn_H.Columns("SYOHN").DefaultValue = 0
        gdtbSyohn_H.PrimaryKey = dc
        gdtbSyohn_H.Columns.Add("NAME", GetType(String))
        gdtbSyohn_H.Columns("NAME").DefaultValue = ""
        gdtbSyohn_H.Columns.Add("BUMON", GetType(Integer))
        gdtbSyohn_H.Columns("BUMON").DefaultValue = 0
        gdtbSyohn_H.Columns.Add("MAKER", GetType(Integer))
        gdtbSyohn_H.Columns("MAKER").DefaultValue = 0
        gdtbSyohn_H.Columns.Add("DKIN", GetType(Integer))
        gdtbSyohn_H.Columns("DKIN").DefaultValue = 0
        gdtbSyohn_H.Columns.Add("UKIN", GetType(Integer))
        gdtbSyohn_H.Columns("UKIN").DefaultValue = 0

    End Sub

    ''' <summary>
    ''' Handles the function keys raised by the range form. Key 17 opens the settings dialog; 1
    ''' takes the operator back and closes both forms; 5, 6 and 7 build the data and open the report
    ''' form; 8 builds the data and writes CSV. Each output key first validates the inputs and
    ''' rebuilds the data, and stops if either step fails.
    ''' </summary>
    Private Sub gFrmプリント範囲_Out(ByVal e As Integer)
        Dim frmO As New mFrmRptPrint
        Dim intPDF_Status As Integer
        Dim frm設定 As FrmMT0224_設定

        With ModMT0224_Main.gFrmプリント範囲

            ' Progress bar and message line are reset before any key is handled.
            .CntFP.mcntFPintPbar(0) = 20
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)


            Select Case e
                Case 17
                    frm設定 = New FrmMT0224_設定
                    frm設定.ShowDialog()
                    frm設定 = Nothing
                    .CntFP.cntsubFP_Disp(1)

                Case 1
                    '処理終了
                    glngIni担当者 = .glngIni担当者
                    .Close()
                    Me.Close()
                Case 5  '画面表示指定時
                    If fnc実行条件チェック() = False Then
                        Exit Sub
                    End If
                    If Fncデータ取得実行() = False Then
                        Exit Sub
                    End If
                    ' Display uses print type 1, immediate print 2 and PDF 3. Each type is set
                    ' just before the report form opens.
                    gintPrintType = 1
                    With frmO
                        .ShowDialog()
                    End With

                Case 6  '即印刷指定時
                    If fnc実行条件チェック() = False Then
                        Exit Sub
                    End If
                    If Fncデータ取得実行() = False Then
                        Exit Sub
                    End If
                    gintPrintType = 2
                    ''イメージ情報

                    With gobjCommDB
                        If .FncGET_MSG(24, 24) = True Then
                            gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                        End If
                    End With
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                    gFrmプリント範囲.CntFP.Refresh()

                    With frmO
                        .ShowDialog()
                    End With
                    With gobjCommDB
                        If .FncGET_MSG(25, 25) = True Then
                            gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                        End If
                    End With
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                Case 7  'PDF
                    If fnc実行条件チェック() = False Then
                        Exit Sub
                    End If
                    If Fncデータ取得実行() = True Then

                        With gobjCommDB
                            If .FncGET_MSG(28, 28) = True Then
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                            End If
                        End With
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                        ' The save-dialog status decides the PDF path: only status 0 opens the
                        ' report form with type 3. A failed or cancelled choice leaves its message
                        ' on the status line.
                        intPDF_Status = subPDFFile_Out()
                        If intPDF_Status = 0 Then   'OK

                            gintPrintType = 3

                            frmO.ShowDialog()
                        End If
                    Else
                        With gobjCommDB
                            gFrmプリント範囲.CntFP.mcntFPstrMsg = ""
                        End With
                        .CntFP.cntsubFP_Disp(5)
                    End If
                ' CSV uses the same validation and data build as the other outputs, then writes
                ' gdtbMain instead of opening the report form.
                Case 8  'CSV
                    If fnc実行条件チェック() = False Then
                        Exit Sub
                    End If
                    If Fncデータ取得実行() = False Then
                        Exit Sub
                    End If
                    subＣＳＶ書出処理()

            End Select
        End With
        e = 0


    End Sub

    ''' <summary>
    ''' Refuses to run while the range form reports an input error. Otherwise it copies the choices
    ''' the merge and filter steps read: per-store and all-store output from chk1_1 and chk1_2, the
    ''' stock bounds from the two stock boxes, and the zero-sales exclusion from chk2_1. CInt raises
    ''' an error if a stock box holds non-numeric text.
    ''' </summary>
    Private Function fnc実行条件チェック() As Boolean
        Dim blnFlag As Boolean = True

        With gFrmプリント範囲
            If .mblnERR_On = True Then
                With gobjCommDB
                    If .FncGET_MSG(17, 17) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                .CntFP.cntsubFP_Disp(5)
                blnFlag = False
                Return blnFlag
            End If
            gblnItemTenpo = .chk1_1.Checked
            gblnAllTenpo = .chk1_2.Checked
            gintZaiko_Min = CInt(.txtレポートFrom.Text)
            gintZaiko_Max = CInt(.txtレポートTo.Text)
            gblnZero_Ukosu = .chk2_1.Checked
        End With

        Return blnFlag
    End Function


    ''' <summary>
    ''' Turns the range form's inputs into summary-form filter parameters for each item enabled in
    ''' the definition. For numeric items, From 0 with To at the item's maximum or more means no
    ''' filter. Otherwise the filter is switched on, using From and To when the item's to-text flag
    ''' is 1, or From for both ends when it is not. Example: department 10 to 9999 filters 10 to
    ''' 9999 with to-text flag 1, and exactly 10 with flag 0.
    ''' </summary>
    Private Sub sub集計明細_共通項目作成()
        With gFrm集計明細

            If gudt項目Data(1).mintFlag <> 0 Then
                ' Store filtering depends on the processing store. All-store processing uses the
                ' screen range, or the free selection when the flag is 10 or 11; a single
                ' processing store always restricts to that store, whatever the screen shows.
                If gintIni処理店舗 = gint全店情報 Then
                    '範囲指定の場合
                    If gudt項目Data(1).mintFlag = 10 Or gudt項目Data(1).mintFlag = 11 Then
                        sub店舗_範囲_To_集計()
                    Else
                        ' For example, From 0 and To 99999 means all stores and no store filter,
                        ' while From 0 and To 500 filters stores 0 to 500.
                        If CLng(gFrmプリント範囲.txt店舗From.Text) = 0 And CLng(gFrmプリント範囲.txt店舗To.Text) >= 99999 Then
                            .gPara基本(3).blnWhereFlag = False
                        Else
                            .gPara基本(3).blnWhereFlag = True
                            .gPara基本(3).lngFrom = CLng(gFrmプリント範囲.txt店舗From.Text)
                            .gPara基本(3).lngTo = CLng(gFrmプリント範囲.txt店舗To.Text)
                        End If
                    End If
                Else
                    .gPara基本(3).blnWhereFlag = True
                    .gPara基本(3).lngFrom = gintIni処理店舗
                    .gPara基本(3).lngTo = gintIni処理店舗
                End If
            End If
            '大分類
            If gudt項目Data(4).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt大分類From.Text) = 0 And CLng(gFrmプリント範囲.txt大分類To.Text) >= 9999 Then

                Else
                    .gPara基本(4).blnWhereFlag = True
                    '範囲指定される場合は
                    If gudt項目Data(4).mintToTxtFlag = 1 Then
                        .gPara基本(4).lngFrom = CLng(gFrmプリント範囲.txt大分類From.Text)
                        .gPara基本(4).lngTo = CLng(gFrmプリント範囲.txt大分類To.Text)
                    Else
                        .gPara基本(4).lngFrom = CLng(gFrmプリント範囲.txt大分類From.Text)
                        .gPara基本(4).lngTo = CLng(gFrmプリント範囲.txt大分類From.Text)
                    End If
                End If
            End If

            '分類
            If gudt項目Data(5).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt分類From.Text) = 0 And CLng(gFrmプリント範囲.txt分類To.Text) >= 9999 Then

                Else
                    .gPara基本(5).blnWhereFlag = True
                    '範囲指定される場合は
                    If gudt項目Data(5).mintToTxtFlag = 1 Then
                        .gPara基本(5).lngFrom = CLng(gFrmプリント範囲.txt分類From.Text)
                        .gPara基本(5).lngTo = CLng(gFrmプリント範囲.txt分類To.Text)
                    Else
                        .gPara基本(5).lngFrom = CLng(gFrmプリント範囲.txt分類From.Text)
                        .gPara基本(5).lngTo = CLng(gFrmプリント範囲.txt分類From.Text)
                    End If
                End If
            End If

            '部門
            If gudt項目Data(6).mintFlag <> 0 Then
                ' Flags 10 and 11 replace the range with the ticked entries of the free selection.
                ' The same applies to supplier and maker below.
                If gudt項目Data(6).mintFlag = 10 Or gudt項目Data(6).mintFlag = 11 Then
                    sub部門_範囲_To_集計()
                Else
                    If CLng(gFrmプリント範囲.txt部門From.Text) = 0 And CLng(gFrmプリント範囲.txt部門To.Text) >= 9999 Then
                    Else
                        .gPara基本(6).blnWhereFlag = True
                        If gudt項目Data(6).mintToTxtFlag = 1 Then
                            .gPara基本(6).lngFrom = CLng(gFrmプリント範囲.txt部門From.Text)
                            .gPara基本(6).lngTo = CLng(gFrmプリント範囲.txt部門To.Text)
                        Else
                            .gPara基本(6).lngFrom = CLng(gFrmプリント範囲.txt部門From.Text)
                            .gPara基本(6).lngTo = CLng(gFrmプリント範囲.txt部門From.Text)
                        End If
                    End If
                End If
            End If

            '仕入先
            If gudt項目Data(7).mintFlag <> 0 Then
                If gudt項目Data(7).mintFlag = 10 Or gudt項目Data(7).mintFlag = 11 Then
                    sub仕入先_範囲_To_集計()
                Else
                    If CLng(gFrmプリント範囲.txt仕入先From.Text) = 0 And CLng(gFrmプリント範囲.txt仕入先To.Text) >= 999999 Then
                    Else
                        .gPara基本(7).blnWhereFlag = True
                        If gudt項目Data(7).mintToTxtFlag = 1 Then
                            .gPara基本(7).lngFrom = CLng(gFrmプリント範囲.txt仕入先From.Text)
                            .gPara基本(7).lngTo = CLng(gFrmプリント範囲.txt仕入先To.Text)
                        Else
                            .gPara基本(7).lngFrom = CLng(gFrmプリント範囲.txt仕入先From.Text)
                            .gPara基本(7).lngTo = CLng(gFrmプリント範囲.txt仕入先From.Text)
                        End If
                    End If
                End If
            End If

            'メーカー
            If gudt項目Data(8).mintFlag <> 0 Then
                If gudt項目Data(8).mintFlag = 10 Or gudt項目Data(8).mintFlag = 11 Then
                    subメーカー_範囲_To_集計()
                Else
                    If CLng(gFrmプリント範囲.txtメーカーFrom.Text) = 0 And CLng(gFrmプリント範囲.txtメーカーTo.Text) >= 999999999 Then
                    Else
                        .gPara基本(8).blnWhereFlag = True
                        If gudt項目Data(8).mintToTxtFlag = 1 Then
                            .gPara基本(8).lngFrom = CLng(gFrmプリント範囲.txtメーカーFrom.Text)
                            .gPara基本(8).lngTo = CLng(gFrmプリント範囲.txtメーカーTo.Text)
                        Else
                            .gPara基本(8).lngFrom = CLng(gFrmプリント範囲.txtメーカーFrom.Text)
                            .gPara基本(8).lngTo = CLng(gFrmプリント範囲.txtメーカーFrom.Text)
                        End If
                    End If
                End If
            End If
            'クラス
            If gudt項目Data(12).mintFlag = 1 Then
                ' Parameter numbers differ from item numbers: class item 12 fills parameter 9,
                ' product 9 fills 10, staff 11 fills 11, customer 10 fills 12, register 15 fills
                ' 20, colour 17 fills 27 and size 18 fills 28.
                If CLng(gFrmプリント範囲.txtクラスFrom.Text) = 0 And CLng(gFrmプリント範囲.txtクラスTo.Text) >= 9999 Then

                Else
                    .gPara基本(9).blnWhereFlag = True
                    '範囲指定される場合は
                    If gudt項目Data(12).mintToTxtFlag = 1 Then
                        .gPara基本(9).lngFrom = CLng(gFrmプリント範囲.txtクラスFrom.Text)
                        .gPara基本(9).lngTo = CLng(gFrmプリント範囲.txtクラスTo.Text)
                    Else
                        .gPara基本(9).lngFrom = CLng(gFrmプリント範囲.txtクラスFrom.Text)
                        .gPara基本(9).lngTo = CLng(gFrmプリント範囲.txtクラスFrom.Text)
                    End If
                End If
            End If
            '商品
            If gudt項目Data(9).mintFlag <> 0 Then
                ' Department, supplier, maker and product accept any non-zero flag. Major
                ' category, category, class, staff, customer, register, item number, colour and
                ' size require flag exactly 1.
                If CLng(gFrmプリント範囲.txt商品From.Text) = 0 And CLng(gFrmプリント範囲.txt商品To.Text) >= 9999999999999 Then
                Else
                    .gPara基本(10).blnWhereFlag = True
                    If gudt項目Data(9).mintToTxtFlag = 1 Then
                        .gPara基本(10).lngFrom = CLng(gFrmプリント範囲.txt商品From.Text)
                        .gPara基本(10).lngTo = CLng(gFrmプリント範囲.txt商品To.Text)
                    Else
                        .gPara基本(10).lngFrom = CLng(gFrmプリント範囲.txt商品From.Text)
                        .gPara基本(10).lngTo = CLng(gFrmプリント範囲.txt商品From.Text)
                    End If

                End If
            End If


            '担当者
            If gudt項目Data(11).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt担当者From.Text) = 0 And CLng(gFrmプリント範囲.txt担当者To.Text) >= 9999999999999 Then
                Else
                    .gPara基本(11).blnWhereFlag = True
                    '範囲指定される場合は
                    If gudt項目Data(11).mintToTxtFlag = 1 Then
                        .gPara基本(11).lngFrom = CLng(gFrmプリント範囲.txt担当者From.Text)
                        .gPara基本(11).lngTo = CLng(gFrmプリント範囲.txt担当者To.Text)
                    Else
                        .gPara基本(11).lngFrom = CLng(gFrmプリント範囲.txt担当者From.Text)
                        .gPara基本(11).lngTo = CLng(gFrmプリント範囲.txt担当者From.Text)
                    End If
                End If
            End If
            '得意先
            If gudt項目Data(10).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt得意先From.Text) = 0 And CLng(gFrmプリント範囲.txt得意先To.Text) >= 9999999999999 Then
                Else
                    .gPara基本(12).blnWhereFlag = True
                    '範囲指定される場合は
                    If gudt項目Data(10).mintToTxtFlag = 1 Then
                        .gPara基本(12).lngFrom = CLng(gFrmプリント範囲.txt得意先From.Text)
                        .gPara基本(12).lngTo = CLng(gFrmプリント範囲.txt得意先To.Text)
                    Else
                        .gPara基本(12).lngFrom = CLng(gFrmプリント範囲.txt得意先From.Text)
                        .gPara基本(12).lngTo = CLng(gFrmプリント範囲.txt得意先From.Text)
                    End If
                End If
            End If


            'レジ
            If gudt項目Data(15).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtレジFrom.Text) = 0 And CLng(gFrmプリント範囲.txtレジTo.Text) >= 9999 Then
                Else
                    .gPara基本(20).blnWhereFlag = True
                    '範囲指定される場合は
                    If gudt項目Data(15).mintToTxtFlag = 1 Then
                        .gPara基本(20).lngFrom = CLng(gFrmプリント範囲.txtレジFrom.Text)
                        .gPara基本(20).lngTo = CLng(gFrmプリント範囲.txtレジTo.Text)
                    Else
                        .gPara基本(20).lngFrom = CLng(gFrmプリント範囲.txtレジFrom.Text)
                        .gPara基本(20).lngTo = CLng(gFrmプリント範囲.txtレジFrom.Text)
                    End If
                End If
            End If

            '品番
            If gudt項目Data(16).mintFlag = 1 Then
                ' Item number is text. An empty From with a To of fifteen z characters or higher
                ' means no filter. The bounds go to the string fields gstrHINBANFrom and
                ' gstrHINBANTo, while parameter 26 carries only the on flag.
                If gFrmプリント範囲.txt品番From.Text.Trim = "" And gFrmプリント範囲.txt品番to.Text >= "zzzzzzzzzzzzzzz" Then
                Else
                    .gPara基本(26).blnWhereFlag = True
                    '範囲指定される場合は
                    If gudt項目Data(16).mintToTxtFlag = 1 Then
                        .gstrHINBANFrom = gFrmプリント範囲.txt品番From.Text
                        .gstrHINBANTo = gFrmプリント範囲.txt品番to.Text
                    Else
                        .gstrHINBANFrom = gFrmプリント範囲.txt品番From.Text
                        .gstrHINBANTo = gFrmプリント範囲.txt品番From.Text
                    End If
                End If
            End If

            'カラー
            If gudt項目Data(17).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtカラーFrom.Text) = 0 And CLng(gFrmプリント範囲.txtカラーTo.Text) >= 999 Then
                Else
                    .gPara基本(27).blnWhereFlag = True
                    '範囲指定される場合は
                    If gudt項目Data(17).mintToTxtFlag = 1 Then
                        .gPara基本(27).lngFrom = CLng(gFrmプリント範囲.txtカラーFrom.Text)
                        .gPara基本(27).lngTo = CLng(gFrmプリント範囲.txtカラーTo.Text)
                    Else
                        .gPara基本(27).lngFrom = CLng(gFrmプリント範囲.txtカラーFrom.Text)
                        .gPara基本(27).lngTo = CLng(gFrmプリント範囲.txtカラーFrom.Text)
                    End If
                End If
            End If

            'サイズ
            If gudt項目Data(18).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtサイズFrom.Text) = 0 And CLng(gFrmプリント範囲.txtサイズTo.Text) >= 999 Then
                Else
                    .gPara基本(28).blnWhereFlag = True
                    '範囲指定される場合は
                    If gudt項目Data(18).mintToTxtFlag = 1 Then
                        .gPara基本(28).lngFrom = CLng(gFrmプリント範囲.txtサイズFrom.Text)
                        .gPara基本(28).lngTo = CLng(gFrmプリント範囲.txtサイズTo.Text)
                    Else
                        .gPara基本(28).lngFrom = CLng(gFrmプリント範囲.txtサイズFrom.Text)
                        .gPara基本(28).lngTo = CLng(gFrmプリント範囲.txtサイズFrom.Text)
                    End If
                End If
            End If


        End With
    End Sub
    ''' <summary>
    ''' Replaces the store range with the stores ticked on the free store selection. The list is
    ''' emptied, then each ticked entry is appended and the count kept in step. For example, five
    ''' entries with entries 1 and 3 ticked give a two-code list and a count of 2. With nothing
    ''' ticked the list stays empty while the filter flag is still on.
    ''' </summary>
    Private Sub sub店舗_範囲_To_集計()
        Dim iCnt As Integer
        Dim iJOU As Integer
        Dim iGamen As Integer = gFrmプリント範囲.gFrm店舗選択.mintTenpo_Max

        With gFrm集計明細
            iJOU = -1
            .gPara基本(3).blnWhereFlag = True
            ReDim .mudtTENPO_SET(-1)
            .mintTENPO_Free_MAX = 0
            .mblnTenpoFree = True
            For iCnt = 0 To iGamen - 1
                If gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(iCnt).blnTSEL = True Then
                    iJOU = iJOU + 1
                    .mintTENPO_Free_MAX = iJOU + 1
                    ReDim Preserve .mudtTENPO_SET(iJOU)
                    .mudtTENPO_SET(iJOU) = gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(iCnt).intCd
                End If
            Next
        End With
    End Sub
    ''' <summary>
    ''' Applies the same compaction to the ticked departments, filling the free list behind
    ''' parameter 6.
    ''' </summary>
    Private Sub sub部門_範囲_To_集計()
        Dim iCnt As Integer
        Dim iJOU As Integer
        Dim iGamen As Integer = gFrmプリント範囲.gFrm部門選択.mintBumon_Max
        With gFrm集計明細
            iJOU = -1
            .gPara基本(6).blnWhereFlag = True
            ReDim .mudtBUMON_SET(-1)
            .mintBUMON_Free_MAX = 0
            .mblnBumonFree = True
            For iCnt = 0 To iGamen - 1
                If gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(iCnt).blnBSEL = True Then
                    iJOU = iJOU + 1
                    .mintBUMON_Free_MAX = iJOU + 1
                    ReDim Preserve .mudtBUMON_SET(iJOU)
                    .mudtBUMON_SET(iJOU) = gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(iCnt).intCd
                End If
            Next
        End With
    End Sub
    ''' <summary>
    ''' Applies the same compaction to the ticked suppliers, filling the free list behind parameter
    ''' 7.
    ''' </summary>
    Private Sub sub仕入先_範囲_To_集計()
        Dim iCnt As Integer
        Dim iJOU As Integer
        Dim iGamen As Integer = gFrmプリント範囲.gFrm仕入選択.mintSiire_Max
        With gFrm集計明細
            iJOU = -1
            .gPara基本(7).blnWhereFlag = True
            ReDim .mudtSIIRE_SET(-1)
            .mintSIIRE_Free_MAX = 0
            .mblnSiireFree = True
            For iCnt = 0 To iGamen - 1
                If gFrmプリント範囲.gFrm仕入選択.mudtSiire_SET(iCnt).blnSEL = True Then
                    iJOU = iJOU + 1
                    .mintSIIRE_Free_MAX = iJOU + 1
                    ReDim Preserve .mudtSIIRE_SET(iJOU)
                    .mudtSIIRE_SET(iJOU) = gFrmプリント範囲.gFrm仕入選択.mudtSiire_SET(iCnt).intCd
                End If
            Next
        End With
    End Sub
    ''' <summary>
    ''' Applies the same compaction to the ticked makers, filling the free list behind parameter 8.
    ''' </summary>
    Private Sub subメーカー_範囲_To_集計()
        Dim iCnt As Integer
        Dim iJOU As Integer
        Dim iGamen As Integer = gFrmプリント範囲.gFrmメーカー選択.mintmaker_Max
        With gFrm集計明細
            iJOU = -1
            .gPara基本(8).blnWhereFlag = True
            ReDim .mudtMAKER_SET(-1)
            .mintMAKER_Free_MAX = 0
            .mblnMakerFree = True
            For iCnt = 0 To iGamen - 1
                If gFrmプリント範囲.gFrmメーカー選択.mudtmaker_SET(iCnt).blnSEL = True Then
                    iJOU = iJOU + 1
                    .mintMAKER_Free_MAX = iJOU + 1
                    ReDim Preserve .mudtMAKER_SET(iJOU)
                    .mudtMAKER_SET(iJOU) = gFrmプリント範囲.gFrmメーカー選択.mudtmaker_SET(iCnt).intCd
                End If
            Next
        End With
    End Sub
    ''' <summary>
    ''' Applies the same compaction to the ticked seasons, filling the free list behind parameter
    ''' 29.
    ''' </summary>
    Private Sub sub季節_範囲_To_集計()
        Dim iCnt As Integer
        Dim iJOU As Integer
        Dim iGamen As Integer = gFrmプリント範囲.gFrm季節選択.mintKisetu_Max
        With gFrm集計明細
            iJOU = -1
            .gPara基本(29).blnWhereFlag = True
            ReDim .mudtKISETU_SET(-1)
            .mintKISETU_Free_MAX = 0
            .mblnKisetuFree = True
            For iCnt = 0 To iGamen - 1
                If gFrmプリント範囲.gFrm季節選択.mudtKISETU_SET(iCnt).blnSEL = True Then
                    iJOU = iJOU + 1
                    .mintKISETU_Free_MAX = iJOU + 1
                    ReDim Preserve .mudtKISETU_SET(iJOU)
                    .mudtKISETU_SET(iJOU) = gFrmプリント範囲.gFrm季節選択.mudtKISETU_SET(iCnt).intCd
                End If
            Next
        End With
    End Sub
    ''' <summary>
    ''' Lets the user pick the PDF file through the same common save routine as CSV, starting in the
    ''' configured PDF folder. The default name is the space-free title plus the program ID. It
    ''' shows the message for the outcome and returns the status for the caller to test.
    ''' </summary>
    Private Function subPDFFile_Out() As Integer

        'タイトル設定
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ書出し"
        'ファイルパス名称の設定
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH
        'ファイル名称設定
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".PDF"
        'フィルター条件設定
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"
        gobjCommDB.pfcCSV_Write_Main()
        Dim intWrite_Status As Integer = gobjCommDB.mintCSV_Write_Status
        If intWrite_Status = 0 Then     'OK
            With gobjCommDB
                If .FncGET_MSG(29, 29) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        ElseIf intWrite_Status = 1 Then 'NG
            With gobjCommDB
                If .FncGET_MSG(22, 22) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With
        ElseIf intWrite_Status = 2 Then 'キャンセル
            With gobjCommDB
                If .FncGET_MSG(23, 23) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With
        Else            'その他NG
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With
        End If
        Return intWrite_Status
    End Function
    ''' <summary>
    ''' Rebuilds gdtbMain for the current screen conditions in seven steps: sales over the period,
    ''' current stock, range filter, stock detail by one of two routes, sort, ranking, and an
    ''' empty-result check. Each step runs only if the previous ones succeeded. Each query resets
    ''' the summary form's parameters, applies the shared filters through sub集計明細_共通項目作成, adds its
    ''' own selections and runs the summary form modally; a cancel there ends the build with False.
    ''' </summary>
    Private Function Fncデータ取得実行() As Boolean
        ' Sort order of the final table: store, then sales quantity descending, then stock
        ' quantity descending, then item code. Sub売上順位_check ranks rows in this order.
        Dim wkSort As String = " TENPO , UKOSU DESC , ZKOSU DESC , SYOHN "
        Dim blnFlag As Boolean

        Dim iCnt As Integer
        Dim iTenpoLoop As Integer

        blnFlag = True

        With gobjCommDB
            If .FncGET_MSG(37, 37) = True Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
        End With
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        gFrmプリント範囲.CntFP.mcntFPintPbar(0) = 7     '処理件数表示
        gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 0
        gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
        gFrmプリント範囲.CntFP.Refresh()
        mdecRec_Cnt = 0
        ' gdtbMain is emptied up front so rows from a previous run never mix into this one.
        gdtbMain.Clear()
        If blnFlag = True Then
            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 1
            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
            With gFrm集計明細
                .subPara_new()
                .gintDataTableNo = 1
                .gintBaraType = 1
                .gblnFrmDisp = True
                .gintTanaDate = 0           '在庫日付　0=直近の棚
                .gblnTanaJanFlag = False
                Call sub集計明細_共通項目作成()
                .gPara基本(1).blnWhereFlag = True
                ' The sales pass filters on the sales-period boxes with their slashes removed,
                ' turning each displayed date into an eight-digit number. Its result merges as
                ' type 1, adding URIALL_KOSU into UKOSU.
                .gPara基本(1).lngFrom = CLng(Replace(gFrmプリント範囲.txt日付From.Text, "/", ""))
                .gPara基本(1).lngTo = CLng(Replace(gFrmプリント範囲.txt日付To.Text, "/", ""))

                .gPara基本(3).intGroup = 0
                .gPara基本(10).intGroup = 1

                .gPara取得(51).blnGetFlag = True       '売上数量（日付条件）
                .gPara明細(1).blnGetFlag = True
                .ShowDialog()
                If .gblnCancel = False Then
                    mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count
                    Call subdtbData_To_dtbMain_Syori(1)
                Else
                    blnFlag = False
                End If
            End With
        End If

        If blnFlag = True Then
            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 2
            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
            gFrmプリント範囲.CntFP.Refresh()
            With gFrm集計明細
                .subPara_new()
                .gintDataTableNo = 1
                .gintBaraType = 1
                .gblnFrmDisp = True
                .gintTanaDate = 0           '在庫日付　0=直近の棚
                .gblnTanaJanFlag = False
                Call sub集計明細_共通項目作成()
                ' The stock pass loads the base-date boxes as bounds but leaves the date where
                ' flag off. Its result merges as type 2, adding TOT1_KOSU into ZKOSU.
                .gPara基本(1).blnWhereFlag = False
                .gPara基本(1).lngFrom = CLng(Replace(gFrmプリント範囲.txt年月日From.Text, "/", ""))
                .gPara基本(1).lngTo = CLng(Replace(gFrmプリント範囲.txt年月日To.Text, "/", ""))

                .gPara基本(3).intGroup = 0
                .gPara基本(10).intGroup = 1

                .gPara取得(41).blnGetFlag = True       '在庫集計
                .gPara取得(1).blnGetFlag = True
                ' Several stock components are requested with intTotal41 set to 1 and one with -1.
                ' These values are passed as given, and the summary form combines them.
                .gPara取得(1).intTotal41 = 1
                .gPara取得(7).blnGetFlag = True
                .gPara取得(7).intTotal41 = 1
                .gPara取得(8).blnGetFlag = True
                .gPara取得(8).intTotal41 = 1
                .gPara取得(9).blnGetFlag = True
                .gPara取得(9).intTotal41 = 1
                .gPara取得(10).blnGetFlag = True
                .gPara取得(10).intTotal41 = 1
                .gPara取得(11).blnGetFlag = True
                .gPara取得(11).intTotal41 = -1
                .gPara明細(1).blnGetFlag = True
                .ShowDialog()
                If .gblnCancel = False Then
                    mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count
                    Call subdtbData_To_dtbMain_Syori(2)
                Else
                    blnFlag = False
                End If
            End With
        End If
        If blnFlag = True Then
            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 3
            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
            gFrmプリント範囲.CntFP.Refresh()
            Call Sub売上在庫範囲_Check()
        End If

        If blnFlag = True Then
            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 4
            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
            gFrmプリント範囲.CntFP.Refresh()
            ' The route choice counts only the rows the stock detail will visit: every row when
            ' only the all-store total exists, otherwise just the store rows.
            If gblnItemTenpo = False And gblnAllTenpo = True Then
                iTenpoLoop = gdtbMain.Rows.Count
            Else
                iTenpoLoop = 0
                For iCnt = 0 To gdtbMain.Rows.Count - 1
                    Dim rowData As DataRow
                    rowData = gdtbMain.Rows(iCnt)
                    If CInt(rowData("TENPO")) <> gint全店情報 Then
                        iTenpoLoop = iTenpoLoop + 1
                    End If
                Next
            End If
            '4000　＝　処理速度約１件0.003秒　１２秒
            '2000　＝　処理速度約１件0.016秒　32秒

            If iTenpoLoop < 2000 Then
                '在庫集計（棚卸No付き）
                blnFlag = FncTANAKAN_SUB_Syori()
                ' Below 2000 rows, the stock helper runs first and the summary form is then
                ' queried with the shelf-number flag on, merging as type 10. Otherwise a plain
                ' stock query merges as type 11. Both routes only fill rows that already exist.
                With gFrm集計明細
                    .subPara_new()
                    .gintDataTableNo = 1
                    .gintBaraType = 1
                    .gblnFrmDisp = True
                    .gintTanaDate = 0           '在庫日付　0=直近の棚
                    .gblnTanaJanFlag = True
                    ' When only the all-store total is requested, the summary form is told so,
                    ' matching the import flag given to the stock helper.
                    If gblnItemTenpo = False And gblnAllTenpo = True Then
                        .gblnAllTenpoOnly = True
                    End If
                    Call sub集計明細_共通項目作成()

                    .gPara基本(3).intGroup = 0
                    .gPara基本(10).intGroup = 1
                    .gPara取得(67).blnGetFlag = True       '在庫集計
                    .gPara明細(1).blnGetFlag = True
                    .gPara明細(2).blnGetFlag = True
                    .gPara明細(4).blnGetFlag = True
                    .gPara明細(18).blnGetFlag = True
                    .gPara明細(20).blnGetFlag = True
                    .ShowDialog()
                    If .gblnCancel = False Then
                        mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count
                        Call subdtbData_To_dtbMain_Syori(10)
                    Else
                        blnFlag = False
                    End If
                End With
            Else
                '在庫集計
                With gFrm集計明細
                    .subPara_new()
                    .gintDataTableNo = 1
                    .gintBaraType = 1
                    .gblnFrmDisp = True
                    .gintTanaDate = 0           '在庫日付　0=直近の棚
                    .gblnTanaJanFlag = False
                    Call sub集計明細_共通項目作成()

                    .gPara基本(3).intGroup = 0
                    .gPara基本(10).intGroup = 1
                    .gPara取得(68).blnGetFlag = True       '在庫集計
                    .gPara明細(1).blnGetFlag = True
                    .gPara明細(2).blnGetFlag = True
                    .gPara明細(4).blnGetFlag = True
                    .gPara明細(18).blnGetFlag = True
                    .gPara明細(20).blnGetFlag = True
                    .ShowDialog()
                    If .gblnCancel = False Then
                        mdecRec_Cnt = mdecRec_Cnt + .gudtOutTable_1.Rows.Count
                        Call subdtbData_To_dtbMain_Syori(11)
                    Else
                        blnFlag = False
                    End If
                End With

            End If
        End If
        If blnFlag = True Then
            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 5
            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
            gFrmプリント範囲.CntFP.Refresh()
            ' Sorting goes through the default view, and each row is imported into a Clone, so the
            ' new table keeps the schema and primary key. gdtbMain then points at the new table,
            ' and anything still holding the old reference sees an emptied table.
            Dim dv As DataView = gdtbMain.DefaultView
            Dim table As DataTable = gdtbMain.Clone

            '作成したDataTableへ指定の並び順にした行をコピー
            dv.Sort = wkSort
            For Each drv As DataRowView In dv
                table.ImportRow(drv.Row)
            Next
            '元のテーブルを削除して作成した元順テーブルとすり替える
            gdtbMain.Clear()
            gdtbMain = table
        End If

        If blnFlag = True Then
            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 6
            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
            gFrmプリント範囲.CntFP.Refresh()
            Call Sub売上順位_check()
        End If

        If blnFlag = True Then
            ' The count is replaced here, not added to. A zero count shows the no-data prompt and
            ' returns False, so no output is produced.
            mdecRec_Cnt = gdtbMain.Rows.Count       'レコード件数
            If mdecRec_Cnt = 0 Then
                '再度条件指定を行ってください
                Call SubNo_Data()
                blnFlag = False
            Else
                gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 7
                gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
            End If
        End If

        ' The status line is cleared on every exit from the build, whether it succeeded or not.
        gFrmプリント範囲.CntFP.mcntFPstrMsg = ""
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        gFrmプリント範囲.CntFP.Refresh()
        Return blnFlag

    End Function
    ''' <summary>
    ''' Shows the no-data message, puts focus back in the store box when it is enabled or in the
    ''' period box otherwise, and resets the progress count. All of this happens only when the
    ''' message text can be fetched.
    ''' </summary>
    Private Sub SubNo_Data()

        With gobjCommDB
            If .FncGET_MSG(15, 15) = True Then
                MsgBox(.mstrMsg_1)
                If gFrmプリント範囲.txt店舗From.Enabled = True Then
                    gFrmプリント範囲.txt店舗From.Focus()
                Else
                    gFrmプリント範囲.txt日付From.Focus()
                End If
                gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 0     '処理数クリア
                gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
            End If
        End With


    End Sub
End Class
