Imports Npgsql

'--------------------------------------------------------------------------------
'　機能：集計明細（条件・取得項目から集計し gudtOutTable_1 を作る）
'　　　　ShowDialog で表示、Shown 後に集計して自分で閉じる
'--------------------------------------------------------------------------------
Public Class Frm集計明細
    Inherits Form

    ''' <summary>
    ''' One entry per condition number. blnWhereFlag turns the filter on, lngFrom and lngTo are the
    ''' BETWEEN bounds, and intGroup is the grouping position. subPara_new sets intGroup to -1,
    ''' which means not grouped, and subQuery reads it only for entries 3 and 10.
    ''' </summary>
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

    ''' <summary>
    ''' subPara_new re-dimensions these arrays to the same bounds, 0 to 30 and 0 to 99.
    ''' </summary>
    Public gPara基本(0 To 30) As Para基本
    Public gPara取得(0 To 99) As Para取得
    Public gPara明細(0 To 30) As Para明細
    ''' <summary>
    ''' Must be open before the dialog is shown, because subQuery builds mcmd on it and executes it
    ''' directly.
    ''' </summary>
    Public gcnnMate As Npgsql.NpgsqlConnection
    ''' <summary>
    ''' Replaced by a new table only when subQuery reaches its last line. After an exception the
    ''' previous table stays in place.
    ''' </summary>
    Public gudtOutTable_1 As New DataTable
    ''' <summary>
    ''' Set by the button, by F3 or by an error, and never cleared here except by subPara_new, so it
    ''' is still True after the dialog closes.
    ''' </summary>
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

    Public WithEvents btn中止 As New Button
    Private lblMsg As New Label
    ''' <summary>
    ''' Created again on each subQuery call. Parameters pile up on it through subPara_Add, which
    ''' keeps only the first value for each name.
    ''' </summary>
    Private mcmd As NpgsqlCommand

    ''' <summary>
    ''' The progress dialog is built in code. With ControlBox off it can only close through sub集計実行,
    ''' and KeyPreview lets F3 reach the form's KeyDown even while the button has focus.
    ''' </summary>
    Public Sub New()
        With Me
            .Text = "集計中"
            .ClientSize = New Size(320, 110)
            .FormBorderStyle = FormBorderStyle.FixedDialog
            .StartPosition = FormStartPosition.CenterScreen
            .ControlBox = False
            .ShowInTaskbar = False
            .KeyPreview = True
        End With
        lblMsg.SetBounds(10, 15, 300, 30)
        lblMsg.Text = "データを集計しています。しばらくお待ちください。"
        btn中止.SetBounds(110, 60, 100, 32)
        btn中止.Text = "F3 中止"
        Me.Controls.Add(lblMsg)
        Me.Controls.Add(btn中止)
    End Sub

    'パラメータ・フラグを全て初期化
    Public Sub subPara_new()
        ' ReDim without Preserve returns every entry to its defaults: flags False and bounds 0.
        ReDim gPara基本(30)
        ReDim gPara取得(99)
        ReDim gPara明細(30)
        For i As Integer = 0 To 30
            ' Set to -1 because the default 0 would mean grouping position zero.
            gPara基本(i).intGroup = -1
        Next
        gstrHINBANFrom = "" : gstrHINBANTo = ""
        ' ReDim to -1 gives empty arrays, so a selection left from the previous run cannot carry
        ' over into the next query.
        ReDim mudtTENPO_SET(-1) : mintTENPO_Free_MAX = 0 : mblnTenpoFree = False
        ReDim mudtBUMON_SET(-1) : mintBUMON_Free_MAX = 0 : mblnBumonFree = False
        ReDim mudtSIIRE_SET(-1) : mintSIIRE_Free_MAX = 0 : mblnSiireFree = False
        ReDim mudtMAKER_SET(-1) : mintMAKER_Free_MAX = 0 : mblnMakerFree = False
        ReDim mudtKISETU_SET(-1) : mintKISETU_Free_MAX = 0 : mblnKisetuFree = False
        gblnCancel = False
        gintDataTableNo = 0 : gintBaraType = 0 : gblnFrmDisp = False
        gintTanaDate = 0 : gblnTanaJanFlag = False : gblnAllTenpoOnly = False
    End Sub

    '画面が出てから集計（中止の押下を受けられるように後回し）
    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        ' BeginInvoke queues the work until after Shown has returned, so the dialog is on screen
        ' before the query blocks the UI thread.
        Me.BeginInvoke(New MethodInvoker(AddressOf sub集計実行))
    End Sub

    Private Sub sub集計実行()
        ' Paints the label and handles any click or F3 already waiting. A cancel made before this
        ' point makes the method skip the query.
        Me.Refresh()
        Application.DoEvents()
        If gblnCancel = False Then
            Try
                subQuery()
            Catch ex As Exception
                ' An exception is shown to the user and flagged as a cancel. gudtOutTable_1 keeps
                ' its old table, because it is only assigned at the end of subQuery.
                gblnCancel = True
                MsgBox(ex.Message)
            End Try
        End If
        ' Every path ends here, which ends the ShowDialog call.
        Me.Close()
    End Sub

    Private Sub btn中止_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn中止.Click
        gblnCancel = True
    End Sub

    Private Sub Frm集計明細_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F3 Then
            gblnCancel = True
        End If
    End Sub

    'SQL作成・実行　結果を gudtOutTable_1 へ
    Private Sub subQuery()
        Dim strSel As String
        Dim strFrom As String
        Dim strWhere As String = ""
        Dim blnSum As Boolean = False           '実績の集計（GROUP BY）
        mcmd = New NpgsqlCommand("", gcnnMate)

        ' Detail mode has no GROUP BY. If both 67 and 68 are set, 67 decides the prefix.
        If gPara取得(67).blnGetFlag Or gPara取得(68).blnGetFlag Then
            '商品明細（67:MAIN_ 68:TENPOJAN_）　_KOSU 部門 _DKEI 売単価 _URKEI 原単価 _COUNT メーカー
            Dim strH As String = If(gPara取得(67).blnGetFlag, "MAIN_", "TENPOJAN_")
            ' With only 68 set, for example, P.BAIKA comes out as column TENPOJAN_DKEI. The column
            ' names are upper-cased later when the table is built.
            strSel = "P.BUMON AS " & strH & "KOSU, P.BAIKA AS " & strH & "DKEI, P.GENKA AS " & strH & "URKEI, P.MAKER AS " & strH & "COUNT, P.NAME AS " & strH & "NAME"
            If gblnTanaJanFlag Then
                strFrom = "TANAKAN S JOIN SYOHN P ON P.SYOHN = S.SYOHN"
                ' Limits the TANAKAN work rows to this company, store and terminal, taken from the
                ' initial settings.
                strWhere = " AND S.KAISYA = @kaisya AND S.TNTENPO = @tntenpo AND S.TNMTNO = @tnmtno"
                subPara_Add("kaisya", gintIni会社) : subPara_Add("tntenpo", gintIni店舗) : subPara_Add("tnmtno", gintIni端末)
            Else
                ' The cross join pairs every TENPO with every SYOHN, so each product appears once
                ' per store.
                strFrom = "(SELECT TENPO.TENPO, SYOHN.SYOHN FROM TENPO, SYOHN) S JOIN SYOHN P ON P.SYOHN = S.SYOHN"
            End If
        Else
            '実績（51:売上数 41:在庫数）を１つの表にして集計
            Dim strPart As New List(Of String)
            ' Uses @tdate when it is nonzero. Otherwise it uses the store's latest TANADATE from
            ' TD, or 0 when the store has no TANA rows, and then Z.ZDATE > 0 takes in every
            ' movement.
            Dim strTD As String = "CASE WHEN @tdate <> 0 THEN @tdate ELSE COALESCE(TD.TANADATE, 0) END"
            subPara_Add("tdate", gintTanaDate)
            If gPara取得(51).blnGetFlag Then
                Dim strDate As String = ""
                If gPara基本(1).blnWhereFlag Then
                    strDate = " AND U.URIDATE BETWEEN @d1 AND @d2"
                    ' CInt narrows the Long bounds. A value outside the Integer range raises
                    ' OverflowException, which sub集計実行 catches.
                    subPara_Add("d1", CInt(gPara基本(1).lngFrom)) : subPara_Add("d2", CInt(gPara基本(1).lngTo))
                End If
                ' Every part returns the four columns (TENPO, SYOHN, V51, V41). Sales quantities
                ' go into V51 with 0 in V41.
                strPart.Add("SELECT U.TENPO, U.SYOHN, U.KOSU, 0 FROM URIAGE U WHERE TRUE" & strDate & fnc売上条件())
            End If
            If gPara取得(41).blnGetFlag Then
                If gPara取得(1).blnGetFlag Then     '棚卸数
                    ' Takes the counted quantity on the cut-off date, multiplied by @k1.
                    strPart.Add("SELECT T.TENPO, T.SYOHN, 0, @k1 * T.KOSU FROM TANA T LEFT JOIN TD ON TD.TENPO = T.TENPO WHERE T.TANADATE = " & strTD)
                    subPara_Add("k1", gPara取得(1).intTotal41)
                End If
                '仕入・移動入・移動出・調整（ZAIDATA.KBN）
                Dim strCase As String = ""
                ' k is used both as the ZAIDATA.KBN value and as the index into gPara取得. If 7 and
                ' 9 are selected, strCase is " WHEN 7 THEN @k7 WHEN 9 THEN @k9", and KBN 8 rows
                ' then contribute 0.
                For k As Integer = 7 To 10
                    If gPara取得(k).blnGetFlag Then
                        strCase = strCase & " WHEN " & k & " THEN @k" & k
                        subPara_Add("k" & k, gPara取得(k).intTotal41)
                    End If
                Next
                If strCase <> "" Then
                    ' Only movements strictly after the cut-off count, so movements on the count
                    ' date itself are left out.
                    strPart.Add("SELECT Z.TENPO, Z.SYOHN, 0, (CASE Z.KBN" & strCase & " ELSE 0 END) * Z.KOSU FROM ZAIDATA Z LEFT JOIN TD ON TD.TENPO = Z.TENPO WHERE Z.ZDATE > " & strTD)
                End If
                If gPara取得(11).blnGetFlag Then    '売上
                    strPart.Add("SELECT U.TENPO, U.SYOHN, 0, @k11 * U.KOSU FROM URIAGE U LEFT JOIN TD ON TD.TENPO = U.TENPO WHERE U.URIDATE > " & strTD)
                    subPara_Add("k11", gPara取得(11).intTotal41)
                End If
            End If
            If strPart.Count = 0 Then
                ' A part with no rows keeps the UNION and the S(...) column list valid when no
                ' item is selected. The cast gives the SYOHN column a type.
                strPart.Add("SELECT 0, 0::bigint, 0, 0 WHERE FALSE")
            End If
            ' TD is always put in front, and the SELECT is appended to this text later.
            mcmd.CommandText = "WITH TD AS (SELECT TENPO, MAX(TANADATE) AS TANADATE FROM TANA GROUP BY TENPO) "
            ' The alias list names the four positions so that the unnamed columns of each part
            ' line up. With the LEFT JOIN, products missing from SYOHN survive only as long as no
            ' P attribute filter is active.
            strFrom = "(" & String.Join(" UNION ALL ", strPart) & ") S (TENPO, SYOHN, V51, V41) LEFT JOIN SYOHN P ON P.SYOHN = S.SYOHN"
            strSel = ""
            If gPara取得(51).blnGetFlag Then strSel = "SUM(S.V51) AS URIALL_KOSU"
            If gPara取得(41).blnGetFlag Then strSel = strSel & If(strSel = "", "", ", ") & "SUM(S.V41) AS TOT1_KOSU"
            blnSum = True
        End If

        '店舗条件（全店コードのワークは店舗条件なし、ワークの全店コードの行も残す）
        If gPara基本(3).blnWhereFlag And Not (gblnTanaJanFlag And gblnAllTenpoOnly) Then
            Dim strTenpo As String = fnc範囲条件("S.TENPO", 3, mblnTenpoFree, mudtTENPO_SET)
            If gblnTanaJanFlag Then
                ' Because AND binds tighter than OR, this reads as S.TENPO = @zen OR (S.TENPO
                ' within the range), so rows carrying the all-store code pass as well.
                strTenpo = " AND (S.TENPO = @zen OR TRUE" & strTenpo & ")"
                subPara_Add("zen", gint全店情報)
            End If
            strWhere = strWhere & strTenpo
        End If
        '商品マスターの属性
        strWhere = strWhere & fnc範囲条件("P.DAIBUNRI", 4, False, Nothing)
        strWhere = strWhere & fnc範囲条件("P.BUNRI", 5, False, Nothing)
        strWhere = strWhere & fnc範囲条件("P.BUMON", 6, mblnBumonFree, mudtBUMON_SET)
        strWhere = strWhere & fnc範囲条件("P.SIIRE", 7, mblnSiireFree, mudtSIIRE_SET)
        strWhere = strWhere & fnc範囲条件("P.MAKER", 8, mblnMakerFree, mudtMAKER_SET)
        strWhere = strWhere & fnc範囲条件("P.CLASS", 9, False, Nothing)
        ' Condition 10 filters on the source row's SYOHN, not on the master.
        strWhere = strWhere & fnc範囲条件("S.SYOHN", 10, False, Nothing)
        If gPara基本(26).blnWhereFlag Then
            ' COLLATE "C" compares by code point, so the product range does not depend on the
            ' database locale's ordering.
            strWhere = strWhere & " AND P.HINBAN COLLATE ""C"" BETWEEN @hin1 AND @hin2"
            subPara_Add("hin1", gstrHINBANFrom) : subPara_Add("hin2", gstrHINBANTo)
        End If
        strWhere = strWhere & fnc範囲条件("P.COLOR", 27, False, Nothing)
        strWhere = strWhere & fnc範囲条件("P.SIZE", 28, False, Nothing)
        strWhere = strWhere & fnc範囲条件("P.KISETU", 29, mblnKisetuFree, mudtKISETU_SET)

        'グループ項目（G＋キー列、グループ順）
        Dim lstKey As New List(Of String)
        ' Sorts the candidates 3 and 10 by intGroup. For example, intGroup(3)=1 and intGroup(10)=0
        ' give SYOHN then TENPO, and entries at -1 are skipped.
        For Each i As Integer In New Integer() {3, 10}.OrderBy(Function(x) gPara基本(x).intGroup)
            If gPara基本(i).intGroup >= 0 Then lstKey.Add(If(i = 3, "TENPO", "SYOHN"))
        Next
        Dim strKey As String = String.Join(", ", lstKey.Select(Function(x) "S." & x))
        ' Keys are returned as GTENPO and GSYOHN ahead of strSel. GROUP BY appears only in
        ' aggregate mode, and ORDER BY whenever there is a key. With no key, the SUMs collapse
        ' into a single row.
        mcmd.CommandText = mcmd.CommandText & "SELECT " & String.Concat(lstKey.Select(Function(x) "S." & x & " AS G" & x & ", ")) & strSel &
            " FROM " & strFrom & " WHERE TRUE" & strWhere & If(strKey = "", "", If(blnSum, " GROUP BY " & strKey, "") & " ORDER BY " & strKey)

        Dim dtb As New DataTable
        Using rdr As NpgsqlDataReader = mcmd.ExecuteReader()
            For i As Integer = 0 To rdr.FieldCount - 1
                ' ToUpper is needed because PostgreSQL folds unquoted aliases to lower case.
                dtb.Columns.Add(rdr.GetName(i).ToUpper, rdr.GetFieldType(i))
            Next
            Dim objVal(rdr.FieldCount - 1) As Object
            Do While rdr.Read()
                ' GetValues refills the same array for each row before it is added.
                rdr.GetValues(objVal)
                dtb.Rows.Add(objVal)
                ' Every 500 rows, messages are pumped so a cancel can be seen. On cancel the loop
                ' stops and the partial table is still assigned.
                If dtb.Rows.Count Mod 500 = 0 Then
                    Application.DoEvents()
                    If gblnCancel Then Exit Do
                End If
            Loop
        End Using
        gudtOutTable_1 = dtb
    End Sub

    '担当者・得意先・レジ（期間売上のみ：在庫は現在の数）
    Private Function fnc売上条件() As String
        ' These filters go only into the sales part for item 51. The stock parts ignore conditions
        ' 11, 12 and 20.
        Return fnc範囲条件("U.TANTO", 11, False, Nothing) & fnc範囲条件("U.TOKUI", 12, False, Nothing) & fnc範囲条件("U.REJI", 20, False, Nothing)
    End Function

    '範囲または自由選択の条件
    Private Function fnc範囲条件(ByVal strCol As String, ByVal i As Integer, ByVal blnFree As Boolean, ByVal intSet() As Integer) As String
        ' Returns an empty string when the condition is off, so callers can append the result
        ' without checking.
        If gPara基本(i).blnWhereFlag = False Then
            Return ""
        End If
        If blnFree Then
            ' The whole array is bound as one parameter. = ANY matches any element, so an empty
            ' array matches no rows.
            subPara_Add("set" & i, intSet)
            Return " AND " & strCol & " = ANY(@set" & i & ")"
        End If
        ' Naming the parameters f and t plus the condition number keeps them unique across
        ' conditions.
        subPara_Add("f" & i, gPara基本(i).lngFrom) : subPara_Add("t" & i, gPara基本(i).lngTo)
        Return " AND " & strCol & " BETWEEN @f" & i & " AND @t" & i
    End Function

    Private Sub subPara_Add(ByVal strName As String, ByVal objValue As Object)
        ' If a name is already present, the new value is ignored and the first value stays in
        ' effect.
        If mcmd.Parameters.Contains(strName) = False Then
            mcmd.Parameters.AddWithValue(strName, objValue)
        End If
    End Sub
End Class
