Imports System.IO
Imports System.Drawing.Printing
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

'--------------------------------------------------------------------------------
'　機能：発注検討表２の帳票（表示・即印字・ＰＤＦ）
'　　　　gintPrintType　1:画面表示　2:即印字　3:ＰＤＦ
'--------------------------------------------------------------------------------
Public Class mFrmRptPrint
    Inherits Form

    ''' <summary>
    ''' fncPage_Set breaks a page after this many detail rows.
    ''' </summary>
    Public Const gint行数 As Integer = 25           '１頁の明細行数
    ''' <summary>
    ''' Units are 1/100 inch, so 1169×827 is 11.69×8.27 inches, which is A4 landscape.
    ''' </summary>
    Private Const mint幅 As Integer = 1169          'Ａ４横（1/100インチ）
    Private Const mint高 As Integer = 827
    Private Const mint左 As Integer = 40
    Private Const mint明細Y As Integer = 136
    Private Const mint行高 As Integer = 24
    Private Const mstrFont As String = "Droid Sans Fallback"

    '列の幅と右寄せ（帳票ヘッダーＡ 1..13 の順）
    Private ReadOnly mint列幅() As Integer = {50, 120, 40, 120, 75, 120, 195, 45, 65, 65, 65, 60, 70}
    ''' <summary>
    ''' This is indexed in step with mint列幅 and fnc明細_Text's 13 cells; the widths sum to 1090, so
    ''' from mint左 40 the table ends at 1130, inside the 1169 width.
    ''' </summary>
    Private ReadOnly mbln右寄せ() As Boolean = {True, False, True, True, True, False, False, True, True, True, True, True, True}

    ''' <summary>
    ''' Page n (1-based) covers rows mlstPage(n-1) through mlstPage(n)-1, and the last page runs to
    ''' the end of gdtbMain; Count is the page count.
    ''' </summary>
    Public mlstPage As New List(Of Integer)         '各頁の先頭行（gdtbMain の行番号）
    ''' <summary>
    ''' It is reset in BeginPrint and advanced once per PrintPage, so it is the 1-based page being
    ''' printed.
    ''' </summary>
    Private mintPrintPage As Integer                '印刷中の頁
    ''' <summary>
    ''' It is fixed when the form is created, so every page and every reprint shows the same date.
    ''' </summary>
    Private mstrPrintDate As String = Format(Now, "yyyy/MM/dd")     '作成日

    Private WithEvents mobjDoc As New PrintDocument
    Private mobjPreview As PrintPreviewControl
    Private WithEvents btn閉じる As New Button
    Private WithEvents btn前頁 As New Button
    Private WithEvents btn次頁 As New Button
    Private lbl頁 As New Label

    Private Sub mFrmRptPrint_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = gstrPGMID & gHeaderTitle
        Me.StartPosition = FormStartPosition.CenterScreen
        ' Paging must exist before any drawing or preview, because every page lookup goes through
        ' mlstPage.
        fncPage_Set()
        mobjDoc.DocumentName = gHeaderTitle
        ' StandardPrintController prints without the print-progress dialog.
        mobjDoc.PrintController = New StandardPrintController

        If gintPrintType <> 1 Then
            '即印字・ＰＤＦは Shown で出力して閉じる
            Me.Size = New Size(300, 100)
            Exit Sub
        End If
        '画面表示
        Me.Size = New Size(1000, 740)
        Dim pnl As New Panel With {.Dock = DockStyle.Top, .Height = 40}
        With btn閉じる
            .Text = "F1 閉じる"
            .SetBounds(8, 6, 100, 28)
        End With
        With btn前頁
            .Text = "前頁"
            .SetBounds(130, 6, 70, 28)
        End With
        With btn次頁
            .Text = "次頁"
            .SetBounds(205, 6, 70, 28)
        End With
        lbl頁.SetBounds(290, 12, 200, 20)
        pnl.Controls.AddRange(New Control() {btn閉じる, btn前頁, btn次頁, lbl頁})
        ' One row and one column means one page is shown at a time, and StartPage chooses which.
        mobjPreview = New PrintPreviewControl With {.Dock = DockStyle.Fill, .AutoZoom = True, .Rows = 1, .Columns = 1}
        ' The paper size is set before the document is attached, so the preview lays pages out at
        ' the landscape size.
        subPage_Settings()
        mobjPreview.Document = mobjDoc
        Me.Controls.Add(mobjPreview)
        Me.Controls.Add(pnl)
        ' This sets the page label for the first page.
        subPreview_Page(0)
    End Sub

    Private Sub mFrmRptPrint_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Select Case gintPrintType
            Case 2  '即印字　プリンター：設定画面 → 初期設定 → 既定
                ' The printer is chosen from gstrPrinterNm first, then the INI printer; if both
                ' are blank, the PrinterSettings default is kept.
                If Len(Trim(gstrPrinterNm)) > 0 Then
                    mobjDoc.PrinterSettings.PrinterName = gstrPrinterNm
                ElseIf Len(Trim(gstrIniプリンター)) > 0 Then
                    mobjDoc.PrinterSettings.PrinterName = gstrIniプリンター
                End If
                subPage_Settings()
                mobjDoc.Print()
                Me.Close()
            Case 3  'ＰＤＦ
                ' The PDF goes to the file name held in mstrCSV_Write_File_Name.
                subPDF_Out(gobjCommDB.mstrCSV_Write_File_Name)
                Me.Close()
        End Select
    End Sub

    'Ａ４横　Mono はプレビューで横向きを無視し、印刷では１頁目にしか効かせないため、横長の用紙にする
    Private Sub subPage_Settings()
        mobjDoc.DefaultPageSettings.PaperSize = New PaperSize("A4", mint幅, mint高)
    End Sub

    '頁割り：店舗が替わる時と１頁の行数を超える時に改頁　戻値：頁数
    Public Function fncPage_Set() As Integer
        ' intLine counts the rows already on the current page; e.g. 60 store-1 rows then 10
        ' store-2 rows give page starts 0, 25, 50, 60, which is 4 pages, and an empty table gives
        ' 0.
        Dim intLine As Integer = 0
        mlstPage.Clear()
        For i As Integer = 0 To gdtbMain.Rows.Count - 1
            ' OrElse stops at i = 0, so row i-1 is never read for the first row.
            If i = 0 OrElse intLine = gint行数 OrElse CInt(gdtbMain.Rows(i)("TENPO")) <> CInt(gdtbMain.Rows(i - 1)("TENPO")) Then
                mlstPage.Add(i)
                intLine = 0
            End If
            intLine = intLine + 1
        Next
        Return mlstPage.Count
    End Function

    '明細１行の各列（帳票ヘッダーＡ 1..13 の順、発注数は記入欄で空）
    Public Function fnc明細_Text(ByVal rowData As DataRow) As String()
        Dim strL(12) As String
        With rowData
            strL(0) = Format(CInt(.Item("TENPO")), "#0")
            '全店の行は店舗マスターに無いので「店舗合計」
            If CInt(.Item("TENPO")) = gint全店情報 Then
                strL(1) = "店舗合計"
            Else
                strL(1) = fncTenpo_Nm_Get(CInt(.Item("TENPO")))
            End If
            strL(2) = Format(CInt(.Item("ORDER")), "#0")
            strL(3) = Format(CLng(.Item("SYOHN")), "#0")
            strL(4) = Format(CInt(.Item("MAKER")), "#0")
            strL(5) = fncMaker_Nm_Get(CInt(.Item("MAKER")))
            strL(6) = CStr(.Item("NAME"))
            strL(7) = Format(.Item("BUMON"), "#0")
            strL(8) = Format(.Item("DKIN"), "#,##0")
            strL(9) = Format(.Item("UKIN"), "#,##0")
            strL(10) = Format(.Item("UKOSU"), "#,##0")
            strL(11) = Format(.Item("ZKOSU"), "#,##0")
            strL(12) = ""
        End With
        Return strL
    End Function

    '１頁を描く（座標は 1/100インチ：印刷の既定の単位）　intPage：1..
    Private Sub subPage_Draw(ByVal g As Graphics, ByVal intPage As Integer)
        Dim intTo As Integer
        Dim intX As Integer
        Dim intY As Integer
        Dim strHeader() As String
        Dim strL() As String
        ' The 13 headings come from entry 1 of gudt帳票ヘッダー項目Data, in column order.
        With gudt帳票ヘッダー項目Data(1)
            strHeader = New String() {.mstrHeaderNm1, .mstrHeaderNm2, .mstrHeaderNm3, .mstrHeaderNm4, .mstrHeaderNm5,
                .mstrHeaderNm6, .mstrHeaderNm7, .mstrHeaderNm8, .mstrHeaderNm9, .mstrHeaderNm10, .mstrHeaderNm11,
                .mstrHeaderNm12, .mstrHeaderNm13}
        End With
        ' intPage is 1-based, so mlstPage(intPage) is the next page's first row; e.g. with starts
        ' 0 and 25, page 1 draws rows 0..24 and page 2 draws rows 25 to the end.
        If intPage < mlstPage.Count Then
            intTo = mlstPage(intPage) - 1
        Else
            intTo = gdtbMain.Rows.Count - 1
        End If

        '文字の大きさも 1/100インチ（16pt、9pt）
        Using fntTitle As New Font(mstrFont, 22, FontStyle.Bold, GraphicsUnit.World), fnt As New Font(mstrFont, 12.5F, GraphicsUnit.World),
              sfL As New StringFormat With {.LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.Character, .FormatFlags = StringFormatFlags.NoWrap},
              sfR As New StringFormat(sfL) With {.Alignment = StringAlignment.Far},
              sfC As New StringFormat(sfL) With {.Alignment = StringAlignment.Center},
              pen As New Pen(Color.Black, 1)
            '見出し：タイトル、売上期間、作成日、頁
            g.DrawString(gHeaderTitle, fntTitle, Brushes.Black, New RectangleF(0, 25, mint幅, 40), sfC)
            ' The period text is read live from gFrmプリント範囲, so that form must still exist while
            ' pages are drawn.
            g.DrawString("売上期間：" & gFrmプリント範囲.txt日付From.Text & " ～ " & gFrmプリント範囲.txt日付To.Text,
                         fnt, Brushes.Black, New RectangleF(mint左, 75, 500, 25), sfL)
            g.DrawString("作成日：" & mstrPrintDate & "　　頁：" & intPage & " / " & mlstPage.Count,
                         fnt, Brushes.Black, New RectangleF(mint幅 - mint左 - 400, 75, 400, 25), sfR)
            '列見出し
            intX = mint左
            ' The 26-high heading row sits directly above the first detail row, from 110 to 136.
            intY = mint明細Y - 26
            For i As Integer = 0 To 12
                g.FillRectangle(Brushes.Gainsboro, intX, intY, mint列幅(i), 26)
                g.DrawRectangle(pen, intX, intY, mint列幅(i), 26)
                g.DrawString(strHeader(i), fnt, Brushes.Black, New RectangleF(intX, intY, mint列幅(i), 26), sfC)
                intX = intX + mint列幅(i)
            Next
            '明細
            intY = mint明細Y
            ' intPage must lie in 1..mlstPage.Count, or the index is out of range.
            For intRow As Integer = mlstPage(intPage - 1) To intTo
                strL = fnc明細_Text(gdtbMain.Rows(intRow))
                intX = mint左
                For i As Integer = 0 To 12
                    g.DrawRectangle(pen, intX, intY, mint列幅(i), mint行高)
                    ' The text is inset 3 units on each side of the cell, and alignment per column
                    ' comes from mbln右寄せ.
                    g.DrawString(strL(i), fnt, Brushes.Black, New RectangleF(intX + 3, intY, mint列幅(i) - 6, mint行高), If(mbln右寄せ(i), sfR, sfL))
                    intX = intX + mint列幅(i)
                Next
                intY = intY + mint行高
            Next
        End Using
    End Sub

    '１頁を画像に描く（150dpi）
    Public Function fncPage_Bitmap(ByVal intPage As Integer) As Bitmap
        ' 1169*3\2 = 1753 and 827*3\2 = 1240 pixels, which at 150 dpi is the same 11.69×8.27
        ' inches.
        Dim bmp As New Bitmap(mint幅 * 3 \ 2, mint高 * 3 \ 2)
        bmp.SetResolution(150, 150)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            ' Pixel units scaled by 1.5 map each 1/100-inch drawing unit to 1.5 pixels, i.e. 150
            ' dpi; World-unit fonts scale with it.
            g.PageUnit = GraphicsUnit.Pixel
            g.ScaleTransform(1.5F, 1.5F)
            subPage_Draw(g, intPage)
        End Using
        Return bmp
    End Function

    'ＰＤＦ：各頁の画像を１頁ずつ貼る
    Private Sub subPDF_Out(ByVal strFile As String)
        Using doc As New PdfDocument
            ' Pages are numbered 1-based to match subPage_Draw.
            For i As Integer = 1 To mlstPage.Count
                Dim page As PdfPage = doc.AddPage()
                ' 1169/100 and 827/100 inches are converted to PDF points.
                page.Width = XUnit.FromInch(mint幅 / 100)
                page.Height = XUnit.FromInch(mint高 / 100)
                Using bmp As Bitmap = fncPage_Bitmap(i), stm As New MemoryStream
                    bmp.Save(stm, Imaging.ImageFormat.Png)
                    ' The stream is rewound so XImage reads the PNG from its start.
                    stm.Position = 0
                    Using gfx As XGraphics = XGraphics.FromPdfPage(page), img As XImage = XImage.FromStream(stm)
                        ' The image is stretched over the whole page, so each PDF page is one
                        ' picture with no text layer.
                        gfx.DrawImage(img, 0, 0, page.Width.Point, page.Height.Point)
                    End Using
                End Using
            Next
            doc.Save(strFile)
        End Using
    End Sub

    Private Sub mobjDoc_BeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs) Handles mobjDoc.BeginPrint
        ' The counter is reset so that each print run, including a preview render, starts again at
        ' page 1.
        mintPrintPage = 0
    End Sub

    Private Sub mobjDoc_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles mobjDoc.PrintPage
        mintPrintPage = mintPrintPage + 1
        'Mono の印刷では枠内の文字がずれて欠けるため、頁の画像を貼る
        Using bmp As Bitmap = fncPage_Bitmap(mintPrintPage)
            ' The 1753×1240-pixel image is drawn into 1169×827 in the default 1/100-inch units,
            ' i.e. full A4 landscape.
            e.Graphics.DrawImage(bmp, 0, 0, mint幅, mint高)
        End Using
        ' Printing stops once the last page in mlstPage has been drawn.
        e.HasMorePages = mintPrintPage < mlstPage.Count
    End Sub

    '表示する頁（0..）
    Private Sub subPreview_Page(ByVal intPage As Integer)
        ' Out-of-range requests are ignored, so Prev on the first page and Next on the last page
        ' do nothing.
        If intPage < 0 Or intPage >= mlstPage.Count Then
            Exit Sub
        End If
        mobjPreview.StartPage = intPage
        lbl頁.Text = "頁：" & (intPage + 1) & " / " & mlstPage.Count
    End Sub

    Private Sub btn閉じる_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn閉じる.Click
        Me.Close()
    End Sub

    Private Sub btn前頁_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn前頁.Click
        subPreview_Page(mobjPreview.StartPage - 1)
    End Sub

    Private Sub btn次頁_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn次頁.Click
        subPreview_Page(mobjPreview.StartPage + 1)
    End Sub

    'F1：閉じる　PageUp/PageDown：頁めくり
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        ' Keys are only taken over in screen preview; the other print types pass every key on.
        If gintPrintType = 1 Then
            Select Case keyData
                Case Keys.F1
                    Me.Close()
                    Return True
                Case Keys.PageUp
                    subPreview_Page(mobjPreview.StartPage - 1)
                    Return True
                Case Keys.PageDown
                    subPreview_Page(mobjPreview.StartPage + 1)
                    Return True
            End Select
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
End Class
