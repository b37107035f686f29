Imports System.IO
Imports System.Reflection

'データ作成（集計明細・棚卸ワーク・F8 ＣＳＶ）
<Collection("DB")>
Public Class DataBuildTests
    Private ReadOnly Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

    ''' <summary>
    ''' Each test starts from emptied tables and the same fixture: store 1 has a stocktake on 11/30,
    ''' and store 2 has none.
    ''' </summary>
    Public Sub New()
        subIni_Reset()
        subData_Clear()
        ' An empty gstrFile is used as the cancelled file choice in the F8 tests.
        gstrFile = ""
        '店舗1：棚卸 11/30（10/01 の古い棚卸は使わない）　店舗2：棚卸なし（最初から）
        subSQL("INSERT INTO TENPO VALUES (1,'本店'),(2,'駅前店'); INSERT INTO MAKER VALUES (10,'メーカーA'),(20,'メーカーB');" &
               "INSERT INTO SYOHN (SYOHN,NAME,BUNRI,BUMON,SIIRE,MAKER,HINBAN,GENKA,BAIKA) VALUES" &
               " (101,'りんご',1,1,100,10,'A-100',80,120),(102,'みかん',2,2,200,20,'B-200',50,90),(103,'ぶどう',3,3,300,10,'C-300',300,500);" &
               "INSERT INTO URIAGE (TENPO,URIDATE,SYOHN,KOSU,TANTO) VALUES (1,20261205,101,5,1),(1,20261206,102,3,2),(1,20261125,101,7,1),(2,20261207,101,2,1),(2,20261208,103,2,2);" &
               "INSERT INTO TANA VALUES (1,20261001,101,99),(1,20261130,101,10),(1,20261130,102,4),(1,20261130,103,2);" &
               "INSERT INTO ZAIDATA VALUES (1,20261120,101,7,1000),(1,20261202,101,7,6),(1,20261203,101,9,-3),(1,20261204,102,10,-1),(2,20261101,101,7,8),(2,20261203,101,8,3)")
    End Sub

    '---- 起動中のプログラムを操作する
    Private Shared Function fncCall(ByVal strName As String, ParamArray objArgs() As Object) As Object
        ' This finds the running mFrmMT0224 and calls one of its private instance methods by name;
        ' First throws if no such form is open.
        Dim frm As mFrmMT0224 = Application.OpenForms.OfType(Of mFrmMT0224)().First()
        Return GetType(mFrmMT0224).GetMethod(strName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, objArgs)
    End Function

    Private Shared ReadOnly Property frm範囲 As Frmプリント範囲
        Get
            Return gFrmプリント範囲
        End Get
    End Property

    '範囲画面の読まれる箱を全範囲に（売上期間 2026/12、対象在庫 -100～99999、個別店舗＋店舗合計）
    Private Shared Sub subRange()
        With gFrmプリント範囲
            For Each strItem As String In {"店舗,0,99999", "日付,2026/12/01,2026/12/31", "年月日,2026/12/16,2026/12/16", "分類,0,9999",
                                           "部門,0,9999", "仕入先,0,999999", "メーカー,0,999999999", "担当者,0,99999", "レポート,-100,99999"}
                Dim s() As String = strItem.Split(","c)
                subBox(s(0), s(1), s(2))
            Next
            ' An empty From and a run of "z" for To cover every product code.
            subBox("品番", "", "zzzzzzzzzzzzzzz")
            ' chk1_1 gives per-store rows and chk1_2 gives store-total rows; chk2_1 True drops
            ' zero-sales rows (see Filters_StockRange_AndZeroSalesExcluded).
            .chk1_1.Checked = True : .chk1_2.Checked = True : .chk2_1.Checked = False
        End With
    End Sub

    Private Shared Sub subBox(ByVal strBox As String, ByVal strFrom As String, ByVal strTo As String)
        ' CallByName reads the form member named "txt" & box & "From" and "To".
        CType(CallByName(gFrmプリント範囲, "txt" & strBox & "From", CallType.Get), TextBox).Text = strFrom
        CType(CallByName(gFrmプリント範囲, "txt" & strBox & "To", CallType.Get), TextBox).Text = strTo
    End Sub

    'F5～F8 と同じ条件読込・データ作成　結果は gdtbMain
    Private Shared Function fncBuild() As Boolean
        ' AndAlso skips the data build when the condition check fails.
        Return CBool(fncCall("fnc実行条件チェック")) AndAlso CBool(fncCall("Fncデータ取得実行"))
    End Function

    '店舗:商品=売上/在庫（;商品名称/部門/原単価/売単価/メーカー）
    Private Shared Function fncRows(Optional ByVal blnDetail As Boolean = False) As String
        ' Rows are written as e.g. "1:101=5/8", meaning store 1, product 101, 5 sold, 8 in stock.
        Return String.Join(" ", gdtbMain.Rows.Cast(Of DataRow).Select(Function(r) r("TENPO") & ":" & r("SYOHN") & "=" & CInt(r("UKOSU")) & "/" & CInt(r("ZKOSU")) &
                               If(blnDetail, ";" & r("NAME") & "/" & r("BUMON") & "/" & r("DKIN") & "/" & r("UKIN") & "/" & r("MAKER"), "")))
    End Function

    '棚卸ワーク（端末/店舗:商品）
    Private Shared Function fncTanakan() As String
        ' COALESCE turns an empty TANAKAN into "", and the ORDER BY makes the string stable.
        Using cnn = fncConnection(), cmd As New Npgsql.NpgsqlCommand("SELECT COALESCE(string_agg(TNMTNO||'/'||TENPO||':'||SYOHN, ' ' ORDER BY TNMTNO, TENPO, SYOHN), '') FROM TANAKAN", cnn)
            Return CStr(cmd.ExecuteScalar())
        End Using
    End Function

    '起動して範囲を既定にし、メッセージボックス・ファイル選択に答えながら subAction を行う
    Private Sub subGo(ByVal subAction As Action)
        subRun(Sub()
                   Using fncAnswerer()
                       subRange()
                       subAction()
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub F8_WritesCsv_StoresRankedBySalesThenTotal_AndKeepsLastFolder()
        ' A fresh folder each run lets the last-folder check below compare an exact path.
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "mt0224_csv_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(strDir)
        gstrFile = Path.Combine(strDir, "発注検討表２_MT0224.csv")
        Dim strMsgLine As String = ""
        ' a, b and c are the shared column tails for products 101, 102 and 103.
        Dim a As String = "10,メーカーA,りんご,1,80,120,", b As String = "20,メーカーB,みかん,2,50,90,", c As String = "10,メーカーA,ぶどう,3,300,500,"
        subGo(Sub()
                  frm範囲.subFkey_Press(8)
                  strMsgLine = frm範囲.CntFP.mcntFPstrMsg
              End Sub)
        ' Stock for store 1 / 101 is the 11/30 stocktake 10 + 6 − 3 − December sales 5 = 8; the
        ' 11/25 sale and the 11/20 movement predate the stocktake. Store 2 / 101 is 8 + 3 − 2 = 9,
        ' so the total row gives 7 sold and 17 in stock.
        Assert.Equal({"発注検討表２(MT0224)", "", "店舗,店舗名称,順位,商品,メーカー,メーカー名称,商品名称,部門,原単価,売単価,期間売上,在庫数,",
                      "1,本店,1,101," & a & "5,8,", "1,本店,2,102," & b & "3,0,", "1,本店,3,103," & c & "0,2,",
                      "2,駅前店,1,101," & a & "2,9,", "2,駅前店,2,103," & c & "2,-2,",
                      "99999,店舗合計,1,101," & a & "7,17,", "99999,店舗合計,2,102," & b & "3,0,", "99999,店舗合計,3,103," & c & "2,0,"},
                     File.ReadAllLines(gstrFile, Shift_JIS))
        Assert.Equal("ＣＳＶファイルの作成が終了しました。", strMsgLine)
        ' The chosen folder is remembered both in the global and in the INI XML.
        Assert.Equal(strDir, gstrIniCSV_WRITE_PATHLast)
        Assert.Contains("<XmlCSV_WRITE_PATHLast>" & strDir & "<", File.ReadAllText(Path.Combine(gstrTestDir, "INI", "初期設定.xml"), Shift_JIS))
    End Sub

    <Fact>
    Public Sub F8_NoDataMessage15WithoutDialog_BadNameMessage21_CancelMessage22()
        Dim strMsgLine As New List(Of String)
        Dim blnDialog As Boolean = True
        gstrFile = Path.Combine(Path.GetTempPath(), "mt0224_" & Guid.NewGuid.ToString("N") & ".txt")
        subGo(Sub()
                  ' A 2025 period has no sales, so F8 must raise message 15 without opening the
                  ' file dialog.
                  subBox("日付", "2025/01/01", "2025/01/31")
                  subBox("レポート", "1000", "99999")
                  frm範囲.subFkey_Press(8)
                  blnDialog = gblnDialog
                  subRange()
                  frm範囲.subFkey_Press(8)     '.csv でない名前
                  strMsgLine.Add(frm範囲.CntFP.mcntFPstrMsg)
                  gstrFile = ""
                  frm範囲.subFkey_Press(8)     'キャンセル
                  strMsgLine.Add(frm範囲.CntFP.mcntFPstrMsg)
              End Sub)
        ' Only the no-data message goes through glstMsg; the other two appear as status-line text.
        Assert.Equal({"該当するデータがありません。条件を指定し直してください。"}, glstMsg)
        Assert.False(blnDialog)
        Assert.Equal({"ファイル名が正しくありません。拡張子を確認してください。", "ファイルの書出しを中止しました。"}, strMsgLine)
    End Sub

    <Fact>
    Public Sub Request41_SumsFlaggedQuantitiesWithSigns_AfterTheChosenStocktake()
        Dim strRows As String = ""
        subGo(Sub()
                  With gFrm集計明細
                      .subPara_new()
                      ' The older 10/01 stocktake (99) is chosen here instead of the latest one.
                      .gintTanaDate = 20261001
                      .gPara基本(3).intGroup = 0 : .gPara基本(10).intGroup = 1
                      .gPara取得(41).blnGetFlag = True
                      ' Items 1, 7 and 9 add and item 11 subtracts, while the flagged request 41
                      ' totals them.
                      For Each k As Integer In {1, 7, 9, 11}      '8 移動入・10 調整は対象外
                          .gPara取得(k).blnGetFlag = True
                          .gPara取得(k).intTotal41 = If(k = 11, -1, 1)
                      Next
                      .ShowDialog()
                      ' Each output row is written as GTENPO:GSYOHN=TOT1_KOSU.
                      strRows = String.Join(" ", .gudtOutTable_1.Rows.Cast(Of DataRow).Select(Function(r) r("GTENPO") & ":" & r("GSYOHN") & "=" & CInt(r("TOT1_KOSU"))))
                  End With
              End Sub)
        '店舗1 101：棚卸99＋仕入1000＋6－移動出3－売上7－5　店舗2 101：仕入8－売上2
        Assert.Equal("1:101=1090 1:102=-3 2:101=6 2:103=-2", strRows)
    End Sub

    <Fact>
    Public Sub Conditions_StoreRange_SingleDepartment_MakerFreeSet_HinbanText_SalesStaff()
        Dim lst As New List(Of String)
        subGo(Sub()
                  ' Only maker 10 is selected in the free selection.
                  frm範囲.gFrmメーカー選択.mintmaker_Max = 2
                  frm範囲.gFrmメーカー選択.mudtmaker_SET = {New 選択_SET With {.intCd = 10, .blnSEL = True}, New 選択_SET With {.intCd = 20}}
                  '項目,Flag,ToTxtFlag,箱,From,To　（部門は From のみ、メーカーは自由選択）
                  For Each strCase As String In {"1,1,1,店舗,2,99999", "6,1,0,部門,2,9999", "8,10,0,メーカー,0,0", "16,1,1,品番,B,C-300", "11,1,1,担当者,2,2"}
                      ' The fields are item number, mintFlag, mintToTxtFlag, box name, From and
                      ' To.
                      Dim c() As String = strCase.Split(","c)
                      ' The item definition is saved here and restored at the end of the loop, so
                      ' each case starts from the original flags.
                      Dim udt As 項目Data = gudt項目Data(CInt(c(0)))
                      subRange()
                      ' Totals are off, so only per-store rows appear.
                      frm範囲.chk1_2.Checked = False
                      gudt項目Data(CInt(c(0))).mintFlag = CInt(c(1)) : gudt項目Data(CInt(c(0))).mintToTxtFlag = CInt(c(2))
                      subBox(c(3), c(4), c(5))
                      fncBuild()
                      lst.Add(fncRows())
                      gudt項目Data(CInt(c(0))) = udt
                  Next
              End Sub)
        '担当者 2 の売上のみ（在庫はそのまま）
        Assert.Equal({"2:101=2/9 2:103=2/-2", "1:102=3/0", "1:101=5/8 1:103=0/2 2:101=2/9 2:103=2/-2", "1:102=3/0 1:103=0/2 2:103=2/-2",
                      "1:102=3/0 1:101=0/8 1:103=0/2 2:103=2/-2 2:101=0/9"}, lst)
    End Sub

    <Fact>
    Public Sub PrintStores_PerStoreOnly_TotalOnly_ReplaceThisTerminalsTanakanRows()
        ' The columns are KAISYA, TNTENPO, TNMTNO, TENPO, SYOHN; terminal 1 has a stale 5:999 row
        ' and terminal 2 has 1:101, which must survive.
        subSQL("INSERT INTO TANAKAN VALUES (1,1,1,5,999),(1,1,2,1,101)")
        Dim lst As New List(Of String)
        subGo(Sub()
                  frm範囲.chk1_2.Checked = False
                  fncBuild()
                  lst.Add(fncRows())
                  lst.Add(fncTanakan())
                  subRange()
                  ' The next build gives totals only, for store 2, so terminal 1's rows become
                  ' just the 99999 rows built from store 2.
                  frm範囲.chk1_1.Checked = False
                  subBox("店舗", "2", "2")
                  fncBuild()
                  lst.Add(fncRows(True))
                  lst.Add(fncTanakan())
              End Sub)
        Assert.Equal({"1:101=5/8 1:102=3/0 1:103=0/2 2:101=2/9 2:103=2/-2", "1/1:101 1/1:102 1/1:103 1/2:101 1/2:103 2/1:101",
                      "99999:101=2/9;りんご/1/80/120/10 99999:103=2/-2;ぶどう/3/300/500/10", "1/99999:101 1/99999:103 2/1:101"}, lst)
    End Sub

    <Fact>
    Public Sub Filters_StockRange_AndZeroSalesExcluded()
        '104：店舗1 在庫8、店舗2 在庫-4（売上4）　0～5 では店舗合計の行だけ残る
        subSQL("INSERT INTO SYOHN (SYOHN,NAME,BUMON,MAKER,GENKA,BAIKA) VALUES (104,'テスト品',10,501,50,90);" &
               "INSERT INTO TANA VALUES (1,20261130,104,8); INSERT INTO URIAGE (TENPO,URIDATE,SYOHN,KOSU) VALUES (2,20261210,104,4)")
        Dim lst As New List(Of String)
        Dim str合計 As String = ""
        subGo(Sub()
                  ' Each case sets the stock From, the stock To and chk2_1.
                  For Each strCase As String In {"0,5,False", "-5,5,False", "-100,99999,True"}
                      Dim s() As String = strCase.Split(","c)
                      subBox("レポート", s(0), s(1))
                      frm範囲.chk2_1.Checked = CBool(s(2))
                      fncBuild()
                      lst.Add(fncRows())
                      ' Product 104's total row is taken from the 0..5 case.
                      If s(0) = "0" Then str合計 = fncRows(True).Split(" "c).First(Function(x) x.StartsWith("99999:104="))
                  Next
              End Sub)
        ' The total stock is 8 + (−4) = 4, inside 0..5, while the store rows 8 and −4 fall
        ' outside, so only the total row for 104 remains.
        Assert.Equal("99999:104=4/4;テスト品/10/50/90/501", str合計)
        Assert.Equal({"1:102=3/0 1:103=0/2 99999:104=4/4 99999:102=3/0 99999:103=2/0",
                      "1:102=3/0 1:103=0/2 2:104=4/-4 2:103=2/-2 99999:104=4/4 99999:102=3/0 99999:103=2/0",
                      "1:101=5/8 1:102=3/0 2:104=4/-4 2:101=2/9 2:103=2/-2 99999:101=7/17 99999:104=4/4 99999:102=3/0 99999:103=2/0"}, lst)
    End Sub

    <Fact>
    Public Sub Cancel_ButtonF3OrFailingQuery_StopsTheBuild()
        Dim lst As New List(Of Boolean)
        subGo(Sub()
                  For Each subPress As Action(Of Frm集計明細) In {Sub(f) f.btn中止.PerformClick(),
                                                               Sub(f) GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {New KeyEventArgs(Keys.F3)})}
                      ' Attaching the press to Shown cancels the build as soon as the detail form
                      ' appears.
                      Dim h As EventHandler = Sub(o, e) subPress(CType(o, Frm集計明細))
                      AddHandler gFrm集計明細.Shown, h
                      lst.Add(fncBuild())
                      lst.Add(gFrm集計明細.gblnCancel)
                      RemoveHandler gFrm集計明細.Shown, h
                  Next
                  ' Renaming TANA makes the build's query fail; Finally restores the name for the
                  ' tests that follow.
                  subSQL("ALTER TABLE TANA RENAME TO TANA_X")
                  Try
                      lst.Add(fncBuild())
                  Finally
                      subSQL("ALTER TABLE TANA_X RENAME TO TANA")
                  End Try
              End Sub)
        ' Both cancels give a False build and gblnCancel True; the failing query gives a final
        ' False.
        Assert.Equal({False, True, False, True, False}, lst)
        Assert.Single(glstMsg)       '集計の失敗のみ（15 は出ない）
        Assert.Contains("tana", glstMsg(0))
    End Sub

    <Fact>
    Public Sub Threshold_2000StoreRowsTakeRequest68_FewerTakeRequest67()
        '997 商品×2 店舗＋既存 5 行＝1999 行、次に 1 行足して 2000 行
        subSQL("INSERT INTO SYOHN (SYOHN,NAME,BUMON,MAKER,GENKA,BAIKA) SELECT n, 'P'||n, 5, 20, 1, 2 FROM generate_series(1000,1997) n;" &
               "INSERT INTO URIAGE (TENPO,URIDATE,SYOHN,KOSU) SELECT t, 20261210, n, 1 FROM generate_series(1000,1996) n, generate_series(1,2) t")
        Dim lst As New List(Of String)
        subGo(Sub()
                  ' In the first pass there are 1999 store rows plus 1000 total rows (2999), and
                  ' TANAKAN gets all of them; the added sale makes 2000 store rows, giving 3001
                  ' rows and an empty TANAKAN.
                  For i As Integer = 0 To 1
                      subSQL("TRUNCATE TANAKAN")
                      fncBuild()
                      ' Rows.Find needs gdtbMain's primary key to be (TENPO, SYOHN); the product
                      ' name checks that the total row for 101 was filled in.
                      lst.Add(gdtbMain.Rows.Count & ";" & fncTanakan().Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Length & ";" & fncRows(True).Split(" "c).Last & ";" & gdtbMain.Rows.Find({gint全店情報, 101L})("NAME"))
                      ' This one sale on a new product for store 1 lifts the store row count from
                      ' 1999 to 2000.
                      subSQL("INSERT INTO URIAGE (TENPO,URIDATE,SYOHN,KOSU) VALUES (1, 20261211, 1997, 1)")
                  Next
              End Sub)
        Assert.Equal({"2999;2999;99999:1996=2/-2;P1996/5/1/2/20;りんご", "3001;0;99999:1997=1/-1;P1997/5/1/2/20;りんご"}, lst)
    End Sub
End Class
