Imports System.IO
Imports System.Xml.Serialization
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

'帳票（F5 表示・F6 即印字・F7 ＰＤＦ）と設定（Shift+F5）
<Collection("DB")>
Public Class ReportTests
    Public Sub New()
        subIni_Reset()
        subData_Clear()
        ' Every report test starts with two stores and one maker to join against.
        subSQL("INSERT INTO TENPO VALUES (1, '本店'), (2, '駅前店'); INSERT INTO MAKER VALUES (10, 'メーカーＡ')")
    End Sub

    '店舗の行を順位順に gdtbMain へ足す（データ作成後と同じ並び）
    Private Sub subMain_Add(ByVal intTenpo As Integer, ByVal intCnt As Integer)
        ' Rows are added in rank order: ORDER counts up from 1 while UKOSU falls as i rises. Each
        ' row gets its own product code from i.
        For i As Integer = 1 To intCnt
            Dim row As DataRow = gdtbMain.NewRow
            row("TENPO") = intTenpo : row("SYOHN") = 4900000000000 + i : row("ORDER") = i
            row("NAME") = "商品" & i : row("BUMON") = 5 : row("MAKER") = 10
            row("DKIN") = 100 : row("UKIN") = 1500 : row("UKOSU") = 50 - i : row("ZKOSU") = 3
            gdtbMain.Rows.Add(row)
        Next
    End Sub

    '今日の売上：店舗1 2品、店舗2 1品（頁：店舗1、店舗2、店舗合計）
    Private Sub subSales_Add()
        ' Sales are dated today, which falls inside the default date range running from the first
        ' to the last day of the current month.
        Dim strToday As String = Format(Now, "yyyyMMdd")
        ' Store 1 sells two products and store 2 sells one. The report therefore has a page for
        ' store 1, one for store 2 and one for the store total.
        subSQL("INSERT INTO SYOHN (SYOHN, NAME, BUMON, MAKER, GENKA, BAIKA) VALUES (11, '鉛筆', 5, 10, 100, 1500), (12, 'ノート', 5, 10, 80, 120);" &
               "INSERT INTO URIAGE (TENPO, URIDATE, SYOHN, KOSU) VALUES (1, " & strToday & ", 11, 5), (1, " & strToday & ", 12, 2), (2, " & strToday & ", 11, 1);" &
               "INSERT INTO ZAIDATA VALUES (1, " & strToday & ", 11, 7, 8)")
    End Sub

    '開いた帳票を subCheck の後に閉じる
    Private Function fncReport_Close(ByVal subCheck As Action(Of mFrmRptPrint)) As Timer
        ' The returned timer lets the caller dispose it with Using once the key press has
        ' returned.
        Dim tmr As New Timer With {.Interval = 300}
        AddHandler tmr.Tick, Sub()
                                 ' ToList copies the open forms first because Close changes
                                 ' Application.OpenForms during the loop.
                                 For Each frm As mFrmRptPrint In Application.OpenForms.OfType(Of mFrmRptPrint).ToList
                                     tmr.Stop()
                                     subCheck(frm)
                                     frm.Close()
                                 Next
                             End Sub
        tmr.Start()
        Return tmr
    End Function

    <Fact>
    Public Sub F5_Display_PagePerStore_FirstPageLines()
        Dim blnVisible As Boolean
        Dim lstPage As List(Of Integer) = Nothing
        Dim strFirst()() As String = Nothing
        Dim strTotal() As String = Nothing
        subSales_Add()
        subRun(Sub()
                   ' subCheck runs from the timer once a report window is open, and the window is
                   ' closed afterwards.
                   Using fncReport_Close(Sub(frm)
                                             blnVisible = frm.Visible
                                             lstPage = frm.mlstPage
                                             ' Rows 0 and 1 are store 1's two products, row 2 is
                                             ' store 2's product, and row 3 is the total.
                                             strFirst = {frm.fnc明細_Text(gdtbMain.Rows(0)), frm.fnc明細_Text(gdtbMain.Rows(1))}
                                             strTotal = frm.fnc明細_Text(gdtbMain.Rows(3))
                                             ' Rendering the last page, index 3, only has to
                                             ' succeed; the bitmap is disposed straight away.
                                             frm.fncPage_Bitmap(3).Dispose()
                                         End Sub)
                       gFrmプリント範囲.subFkey_Press(5)
                   End Using
               End Sub)
        Assert.True(blnVisible)
        ' Pages start at rows 0 (store 1), 2 (store 2) and 3 (total), giving three pages.
        Assert.Equal({0, 2, 3}, lstPage.ToArray)
        ' Fields of the first line: rank, store name, order, product, maker code and name, product
        ' name, department, and the cost, price and quantity columns. The last field is empty.
        Assert.Equal({"1", "本店", "1", "11", "10", "メーカーＡ", "鉛筆", "5", "100", "1,500", "5", "3", ""}, strFirst(0))
        Assert.Equal("2", strFirst(1)(2))
        Assert.Equal("店舗合計", strTotal(1))
    End Sub

    <Fact>
    Public Sub F6_Print_ToStandInPrinter_WritesPdfOfThePages()
        Dim strDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        ' Any PDF written from two seconds before the print onwards counts as this test's output.
        Dim datStart As Date = Now.AddSeconds(-2)
        Dim strMsg As String = ""
        subSales_Add()
        subRun(Sub()
                   ' The printer is chosen by name before F6 is pressed.
                   gstrPrinterNm = "PDF"
                   gFrmプリント範囲.subFkey_Press(6)
                   strMsg = gFrmプリント範囲.CntFP.mcntFPstrMsg
               End Sub)
        Assert.Equal("印字が終了しました。", strMsg)
        'CUPS が ~/PDF に書くまで待つ
        Dim strFile As String = Nothing
        ' The test waits up to 60 rounds of 500 ms, about 30 seconds, for the file to appear.
        For i As Integer = 1 To 60
            If Directory.Exists(strDir) Then
                strFile = Directory.GetFiles(strDir, "*.pdf").FirstOrDefault(Function(f) File.GetLastWriteTime(f) >= datStart)
                If strFile IsNot Nothing Then Exit For
            End If
            Threading.Thread.Sleep(500)
        Next
        Assert.NotNull(strFile)
        ' A short extra wait gives the writer time to finish before the PDF is opened.
        Threading.Thread.Sleep(500)
        '各頁の図の置き方：cm の先頭が 0 なら 90 度回った頁
        Dim lst回転 = PdfReader.Open(strFile, PdfDocumentOpenMode.Import).Pages.Cast(Of PdfPage).Select(
            Function(p) PdfSharp.Pdf.Content.ContentReader.ReadContent(p).OfType(Of PdfSharp.Pdf.Content.Objects.COperator).Any(Function(o) o.OpCode.Name = "cm" AndAlso o.Operands(0).ToString = "0"))
        ' All three report pages are expected to be printed without rotation.
        Assert.Equal({False, False, False}, lst回転)
    End Sub

    <Fact>
    Public Sub F7_Pdf_WritesOnePagePerReportPage_CancelWritesNothing()
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "MT0224_ReportTests.PDF")
        ' The file from an earlier run is removed so its existence proves this run wrote it.
        File.Delete(strFile)
        subSales_Add()
        subRun(Sub()
                   Using fncAnswerer()
                       ' An empty gstrFile makes the answerer press Cancel. The dialog must
                       ' appear, but no file may be written.
                       gstrFile = ""
                       gFrmプリント範囲.subFkey_Press(7)
                       Assert.True(gblnDialog)
                       Assert.False(File.Exists(strFile))
                       ' The second F7 gives the dialog a name and confirms it.
                       gstrFile = strFile
                       gFrmプリント範囲.subFkey_Press(7)
                   End Using
               End Sub)
        ' One PDF page is written for each of the three report pages.
        Assert.Equal(3, PdfReader.Open(strFile, PdfDocumentOpenMode.Import).PageCount)
    End Sub

    <Fact>
    Public Sub ShiftF5_Settings_OkSavesPrinter_CancelChangesNothing()
        Dim strDef As String = Path.Combine(gstrTestDir, "INI", "MT0224_発注検討表２.xml")
        Dim strHeader As String = Nothing
        Dim strAfterCancel As String = Nothing
        subRun(Sub()
                   ' Cancel is tried first, so the settings file can be checked before OK ever
                   ' writes to it.
                   For Each blnOK As Boolean In {False, True}
                       Using tmr As New Timer With {.Interval = 300}
                           AddHandler tmr.Tick, Sub()
                                                    For Each frm As FrmMT0224_設定 In Application.OpenForms.OfType(Of FrmMT0224_設定).ToList
                                                        tmr.Stop()
                                                        ' PDF is chosen in both rounds, so only the button
                                                        ' pressed decides whether it is kept.
                                                        frm.cmbプリンター.SelectedItem = "PDF"
                                                        If blnOK Then frm.btnOK.PerformClick() Else frm.btnCancel.PerformClick()
                                                    Next
                                                End Sub
                           tmr.Start()
                           gFrmプリント範囲.subFkey_Press(17)
                       End Using
                       ' After Cancel, the printer name is still empty and the definition file
                       ' still has no PDF entry.
                       If Not blnOK Then strAfterCancel = gstrPrinterNm & "|" & File.ReadAllText(strDef).Contains(">PDF<")
                   Next
                   ' Header slot 11 shows the chosen printer.
                   strHeader = gFrmプリント範囲.CntHP.mcntHP_NAME(11)
               End Sub)
        Assert.Equal("|False", strAfterCancel)
        Assert.Equal("PDF", strHeader)
        Assert.Equal("PDF", gstrPrinterNm)
        Using objReader As New StreamReader(strDef, Text.Encoding.GetEncoding("Shift_JIS"))
            ' The definition file is deserialized to check the saved printer field itself, not
            ' just some text in the file.
            Dim udtXml As mFrmMT0224.XmlData = CType(New XmlSerializer(GetType(mFrmMT0224.XmlData)).Deserialize(objReader), mFrmMT0224.XmlData)
            Assert.Equal("PDF", udtXml.Xmlプリンター)
        End Using
        '次の起動でもヘッダーに出る
        subRun(Sub() strHeader = gFrmプリント範囲.CntHP.mcntHP_NAME(11))
        ' The printer saved by OK is read again when the program starts.
        Assert.Equal("PDF", strHeader)
    End Sub

    <Fact>
    Public Sub PageBreak_PerStore_AndPastFullPage()
        Dim intPages As Integer
        Dim lstPage As List(Of Integer) = Nothing
        subRun(Sub()
                   ' Store 1 gets one row more than a page holds, store 2 exactly a full page, and
                   ' then one total row.
                   subMain_Add(1, mFrmRptPrint.gint行数 + 1) : subMain_Add(2, mFrmRptPrint.gint行数) : subMain_Add(gint全店情報, 1)
                   Dim frmO As New mFrmRptPrint
                   intPages = frmO.fncPage_Set()
                   lstPage = frmO.mlstPage
               End Sub)
        Dim n As Integer = mFrmRptPrint.gint行数
        Assert.Equal(4, intPages)
        ' With n lines per page, store 1 spills from row n onto a second page, store 2 starts a
        ' new page at n+1, and the total starts at 2n+1. For n = 40 the starts would be 0, 40, 41
        ' and 81.
        Assert.Equal({0, n, n + 1, 2 * n + 1}, lstPage.ToArray)
    End Sub
End Class
