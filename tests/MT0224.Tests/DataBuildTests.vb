Imports System.IO
Imports System.Reflection

'データ作成（集計明細・棚卸ワーク・F8 ＣＳＶ）
<Collection("DB")>
Public Class DataBuildTests
    Private ReadOnly Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    Private mstrMsg As New List(Of String)     '答えたメッセージボックスの文
    Private mstrFile As String = ""            'ファイル選択に答える名前（""：キャンセル）
    Private mblnDialog As Boolean              'ファイル選択が出た

    Public Sub New()
        subIni_Reset()
        subData_Clear()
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
        Dim frm As mFrmMT0224 = Application.OpenForms.OfType(Of mFrmMT0224)().First()
        Return GetType(mFrmMT0224).GetMethod(strName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, objArgs)
    End Function

    '範囲画面の全ての箱を全範囲に（売上期間 2026/12、対象在庫 -100～99999、個別店舗＋店舗合計）
    Private Shared Sub subRange()
        With gFrmプリント範囲
            For Each strItem As String In {"店舗,0,99999", "日付,2026/12/01,2026/12/31", "年月日,2026/12/16,2026/12/16", "大分類,0,9999",
                                           "分類,0,9999", "部門,0,9999", "仕入先,0,999999", "メーカー,0,999999999", "クラス,0,9999",
                                           "商品,0,9999999999999", "担当者,0,99999", "得意先,0,999999", "レジ,0,9999", "カラー,0,999",
                                           "サイズ,0,999", "レポート,-100,99999"}
                Dim s() As String = strItem.Split(","c)
                CType(CallByName(gFrmプリント範囲, "txt" & s(0) & "From", CallType.Get), TextBox).Text = s(1)
                CType(CallByName(gFrmプリント範囲, "txt" & s(0) & "To", CallType.Get), TextBox).Text = s(2)
            Next
            .txt品番From.Text = "" : .txt品番to.Text = "zzzzzzzzzzzzzzz"
            .chk1_1.Checked = True : .chk1_2.Checked = True : .chk2_1.Checked = False
        End With
    End Sub

    'F5～F8 と同じ条件読込・データ作成　結果は gdtbMain
    Private Shared Function fncBuild() As Boolean
        Return CBool(fncCall("fnc実行条件チェック")) AndAlso CBool(fncCall("Fncデータ取得実行"))
    End Function

    Private Shared Function fncRows() As String
        Return String.Join(" ", gdtbMain.Rows.Cast(Of DataRow).Select(Function(r) r("TENPO") & ":" & r("SYOHN") & "=" & r("UKOSU") & "/" & r("ZKOSU")))
    End Function

    'メッセージボックスとファイル選択（Mono の CommonDialog+DialogForm）に Timer から答える
    Private Function fncAnswerer() As Timer
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick, Sub()
                                 For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList
                                     Dim fld As FieldInfo = frm.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                     If fld IsNot Nothing Then
                                         mstrMsg.Add(CStr(fld.GetValue(frm)))
                                         frm.Close()
                                     ElseIf frm.GetType.Name = "DialogForm" Then
                                         mblnDialog = True
                                         Dim dlg As Object = frm.GetType.GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)
                                         Dim fnc = Function(strF As String) GetType(FileDialog).GetField(strF, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dlg)
                                         If mstrFile = "" Then
                                             CType(fnc("cancelButton"), Button).PerformClick()
                                         Else
                                             CType(fnc("fileNameComboBox"), ComboBox).Text = mstrFile
                                             CType(fnc("openSaveButton"), Button).PerformClick()
                                         End If
                                     End If
                                 Next
                             End Sub
        tmr.Start()
        Return tmr
    End Function

    <Fact>
    Public Sub F8_WritesCsv_StoresRankedBySalesThenTotal_AndKeepsLastFolder()
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "mt0224_csv_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(strDir)
        mstrFile = Path.Combine(strDir, "発注検討表２_MT0224.csv")
        Dim strMsgLine As String = ""
        subRun(Sub()
                   subRange()
                   Using fncAnswerer()
                       fncCall("gFrmプリント範囲_Out", 8)
                   End Using
                   strMsgLine = gFrmプリント範囲.CntFP.mcntFPstrMsg
               End Sub)
        Assert.Equal({"発注検討表２(MT0224)", "", "店舗,店舗名称,順位,商品,メーカー,メーカー名称,商品名称,部門,原単価,売単価,期間売上,在庫数,",
                      "1,本店,1,101,10,メーカーA,りんご,1,80,120,5,8,",
                      "1,本店,2,102,20,メーカーB,みかん,2,50,90,3,0,",
                      "1,本店,3,103,10,メーカーA,ぶどう,3,300,500,0,2,",
                      "2,駅前店,1,101,10,メーカーA,りんご,1,80,120,2,9,",
                      "2,駅前店,2,103,10,メーカーA,ぶどう,3,300,500,2,-2,",
                      "99999,店舗合計,1,101,10,メーカーA,りんご,1,80,120,7,17,",
                      "99999,店舗合計,2,102,20,メーカーB,みかん,2,50,90,3,0,",
                      "99999,店舗合計,3,103,10,メーカーA,ぶどう,3,300,500,2,0,"}, File.ReadAllLines(mstrFile, Shift_JIS))
        Assert.Equal("ＣＳＶファイルの作成が終了しました。", strMsgLine)
        Assert.Equal(strDir, gstrIniCSV_WRITE_PATHLast)
        Assert.Contains("<XmlCSV_WRITE_PATHLast>" & strDir & "<", File.ReadAllText(Path.Combine(gstrTestDir, "INI", "初期設定.xml"), Shift_JIS))
    End Sub
End Class
