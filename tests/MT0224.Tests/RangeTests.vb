Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports Npgsql

'範囲画面：配置、入力チェック、キー、担当者変更、処理店舗、自由選択、終了
<Collection("DB")>
Public Class RangeTests
    ''' <summary>
    ''' The settings and screen-definition files are read and written in Shift_JIS. subFile_Replace
    ''' uses this encoding at both ends so the Japanese element names survive a rewrite.
    ''' </summary>
    Private ReadOnly Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

    ''' <summary>
    ''' Every test starts from the shipped settings file, with no screen definition and empty master
    ''' and sales tables. xUnit runs classes of the same "DB" collection one after another, so these
    ''' resets never overlap another test's data.
    ''' </summary>
    Public Sub New()
        subIni_Reset()
        subData_Clear()
    End Sub

    'フォーカスが外れた時と同じく Leave を起こす
    Private Sub subLeave(ByVal txt As Control)
        ' OnLeave is protected on Control, so it is reached through reflection. Raising Leave this
        ' way runs the form's field check without needing real keyboard focus.
        GetType(Control).GetMethod("OnLeave", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(txt, New Object() {EventArgs.Empty})
    End Sub

    '受け付ければ True
    Private Function fncKey(ByVal txt As NnsTextBox.NnsTextBox, ByVal chrKey As Char) As Boolean
        Dim e As New KeyPressEventArgs(chrKey)
        ' A handler refuses a character by setting Handled. The method therefore returns True only
        ' when no handler marked the key, meaning the character would have been typed.
        GetType(NnsTextBox.NnsTextBox).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(txt, New Object() {e})
        Return Not e.Handled
    End Function

    '担当者の入力画面にコードを入れて決定する
    Private Sub subAnswer(ByVal strCd As String)
        ' Call this before the key that opens the staff entry form, because that call does not
        ' return while the form is open. The timer polls the message loop every 200 ms until that
        ' form is visible, then types the code and clicks its accept button.
        Dim tmr As New Timer With {.Interval = 200}
        AddHandler tmr.Tick, Sub()
                                 For Each frm As Form In Application.OpenForms
                                     If frm.Name = "frm担当者入力" AndAlso frm.Visible Then
                                         ' Stopping first keeps a later tick from answering the
                                         ' same form again while the click is still being handled.
                                         tmr.Stop()
                                         frm.Controls("txt担当者").Text = strCd
                                         CType(frm.AcceptButton, Button).PerformClick()
                                         Exit For
                                     End If
                                 Next
                             End Sub
        tmr.Start()
    End Sub

    ''' <summary>
    ''' Message text is looked up by number in the MSG table, which subData_Clear never empties.
    ''' Expected messages therefore match what the program itself shows.
    ''' </summary>
    Private Function fncMsg(ByVal intNo As Integer) As String
        Using cnn As NpgsqlConnection = fncConnection(), cmd As New NpgsqlCommand("SELECT MSG FROM MSG WHERE MSGNO = @n", cnn)
            cmd.Parameters.AddWithValue("n", intNo)
            Return CStr(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' strPattern is a regular expression and strNew a replacement pattern, so "$1" in strNew puts
    ''' back the first captured group. The path is always under the test INI folder.
    ''' </summary>
    Private Sub subFile_Replace(ByVal strName As String, ByVal strPattern As String, ByVal strNew As String)
        Dim strFile As String = Path.Combine(gstrTestDir, "INI", strName)
        File.WriteAllText(strFile, Regex.Replace(File.ReadAllText(strFile, Shift_JIS), strPattern, strNew), Shift_JIS)
    End Sub

    <Fact>
    Public Sub Start_LaysOutDefaultScreen_WithInitialValues_Checks_Header_Keys()
        ' Everything inside subRun executes on the program's UI thread, after the range form is
        ' visible.
        subRun(Sub()
            With gFrmプリント範囲
                Dim datToday As Date = Date.Today
                ' These boxes must be shown in the default layout.
                For Each txt As Control In New Control() {.txt店舗To, .txt日付To, .txt年月日From, .txt分類To, .txt部門To, .txt仕入先To, .txtメーカーTo, .txtレポートTo}
                    Assert.True(txt.Visible, txt.Name)
                Next
                ' The 年月日 To box and the 大分類 From box are hidden, yet still carry initial values,
                ' as checked below.
                Assert.False(.txt年月日To.Visible Or .txt大分類From.Visible)
                ' The store range defaults to the widest span, with 99999 as the upper bound.
                Assert.Equal("99999", .txt店舗To.Text)
                ' Disp_New_Go
                Assert.Equal(New Date(datToday.Year, datToday.Month, 1).ToString("yyyy\/MM\/dd"), .txt日付From.Text)
                ' The last day of the month is the first day plus one month minus one day. In
                ' February of a leap year, 02/01 becomes 03/01, then 02/29. The escaped slash in
                ' "yyyy\/MM\/dd" keeps "/" whatever the culture's date separator is.
                Assert.Equal(New Date(datToday.Year, datToday.Month, 1).AddMonths(1).AddDays(-1).ToString("yyyy\/MM\/dd"), .txt日付To.Text)
                Assert.Equal(datToday.ToString("yyyy\/MM\/dd"), .txt年月日From.Text)
                '見えない項目も初期値を持つ
                Assert.Equal("9999/99/99", .txt年月日To.Text)
                Assert.Equal("0", .txt大分類From.Text)
                Assert.Equal("zzzzzzzzzzzzzzz", .txt品番to.Text)
                Assert.Equal("-100", .txtレポートFrom.Text)
                ' The report box allows negatives down to -9999, although its default is -100.
                Assert.Equal(-9999, .txtレポートFrom.NnsMinValue)     'ShownGo
                Assert.True(.chk1_1.Visible And .chk1_1.Checked And .chk1_2.Checked)
                Assert.True(.chk2_1.Visible And Not .chk2_1.Checked)
                ' The three check-box captions are compared as one concatenated string.
                Assert.Equal("個別店舗店舗合計売上０対象外", .chk1_1.Text & .chk1_2.Text & .chk2_1.Text)
                ' Header slot 0 holds the program title. Slot 8 holds the staff code from the
                ' shipped settings, padded to five digits.
                Assert.Equal("発注検討表２", .CntHP.mcntHP_NAME(0))
                Assert.Equal("00001", .CntHP.mcntHP_NAME(8))
                ' Only these function keys are expected to be enabled at start.
                For Each intK As Integer In New Integer() {1, 3, 5, 6, 7, 8, 13, 17}
                    Assert.True(.CntFP.mcntFPintF_FUNC(intK), CStr(intK))
                Next
                ' Key 12 is disabled, and the F5 test relies on pressing it doing nothing.
                Assert.False(.CntFP.mcntFPintF_FUNC(12))
                ' Entering the department From box is expected to put the trimmed Memo1 of entry 6
                ' in gudt項目Data into the function-key bar message.
                GetType(Control).GetMethod("OnEnter", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(.txt部門From, New Object() {EventArgs.Empty})
                Assert.Equal(gudt項目Data(6).mstrMemo1.Trim, .CntFP.mcntFPstrMsg)
            End With
        End Sub)
    End Sub

    <Fact>
    Public Sub KeyPress_RefusesLetters_MinusOnlyWhereAllowed()
        subRun(Sub()
            With gFrmプリント範囲
                ' The box is emptied so that each key is tried with no existing text.
                .txt部門From.Text = ""
                Assert.False(fncKey(.txt部門From, "a"c))
                Assert.False(fncKey(.txt部門From, "-"c))
                Assert.True(fncKey(.txt部門From, "5"c))
                .txtレポートFrom.Text = ""
                ' Unlike the department box, the report box accepts a minus sign.
                Assert.True(fncKey(.txtレポートFrom, "-"c))
                ' The date box accepts "/" but the store box refuses it.
                Assert.True(fncKey(.txt日付From, "/"c))
                Assert.False(fncKey(.txt店舗From, "/"c))
            End With
        End Sub)
    End Sub

    <Fact>
    Public Sub Lost_ChecksNumberDateMinimumAndOrder_SetsAndClearsError()
        subRun(Sub()
            With gFrmプリント範囲
                ' A From value above its To value is reported when the To box is left. The message
                ' starts with the field's name.
                .txt店舗From.Text = "5"
                .txt店舗To.Text = "3"
                subLeave(.txt店舗To)
                Assert.True(.mblnERR_On)
                Assert.StartsWith("店舗コード：", .CntFP.mcntFPstrMsg)
                ' Raising To above From clears the error flag on the next Leave.
                .txt店舗To.Text = "9"
                subLeave(.txt店舗To)
                Assert.False(.mblnERR_On)

                ' A day that does not exist in the month is rejected even though the format is
                ' right.
                .txt日付From.Text = "2026/02/30"
                subLeave(.txt日付From)
                Assert.True(.mblnERR_On)
                ' Eight digits without separators are accepted and rewritten with slashes on
                ' Leave.
                .txt日付From.Text = "20260201"
                subLeave(.txt日付From)
                Assert.False(.mblnERR_On)
                Assert.Equal("2026/02/01", .txt日付From.Text)

                ' A letter inside a number is an error.
                .txt部門From.Text = "1a"
                subLeave(.txt部門From)
                Assert.True(.mblnERR_On)
                .txt部門From.Text = "-1"               'マイナス不可
                subLeave(.txt部門From)
                Assert.True(.mblnERR_On)
                ' The department box is set back to a valid value directly; only the report box is
                ' left after this.
                .txt部門From.Text = "0"
                ' The value -10000 is below the box's minimum of -9999, while -50 is within range.
                .txtレポートFrom.Text = "-10000"
                subLeave(.txtレポートFrom)
                Assert.True(.mblnERR_On)
                .txtレポートFrom.Text = "-50"
                subLeave(.txtレポートFrom)
                Assert.False(.mblnERR_On)

                '中止中はチェックせず、Lost の処理が取消を戻す
                .mblnChk_Cancel = True
                ' While mblnChk_Cancel is set, even a letter passes without error. The Leave then
                ' resets the flag, so the next Leave checks normally again.
                .txt仕入先From.Text = "x"
                subLeave(.txt仕入先From)
                Assert.False(.mblnERR_On)
                Assert.False(.mblnChk_Cancel)
            End With
        End Sub)
    End Sub

    <Fact>
    Public Sub F5_WithInputError_ShowsMessage17_AndBuildsNothing_DisabledKeysDoNothing()
        ' lstOut collects every value raised through Frmプリント範囲_Out during the run.
        Dim lstOut As New List(Of Integer)
        ' intBuild counts loads of the aggregation form, which the test expects only when a report
        ' is actually built.
        Dim intBuild As Integer = 0
        subRun(Sub()
            ' The handler is attached inside subRun because subGlobals_New creates a new 集計明細 form
            ' for each run. A handler added earlier would sit on the old instance.
            AddHandler gFrm集計明細.Load, Sub() intBuild += 1
            With gFrmプリント範囲
                AddHandler .Frmプリント範囲_Out, Sub(e) lstOut.Add(e)
                .txt店舗From.Text = "5"
                .txt店舗To.Text = "3"
                subLeave(.txt店舗To)
                ' Keys 12 and 9 are not among the enabled keys, so only key 5 is expected to raise
                ' Out.
                .subFkey_Press(12)
                .subFkey_Press(9)
                .subFkey_Press(5)
                ' With a field still in error, F5 replaces the field message with message 17
                ' instead of building the report.
                Assert.Equal(fncMsg(17), .CntFP.mcntFPstrMsg)
            End With
        End Sub)
        ' The list is checked after the program has ended, so it holds everything raised: exactly
        ' one value, 5.
        Assert.Equal(New Integer() {5}, lstOut.ToArray)
        Assert.Equal(0, intBuild)
    End Sub

    <Fact>
    Public Sub F3_PutsEntryBackToDefaults_AndRaisesDispNewGo()
        subRun(Sub()
            With gFrmプリント範囲
                ' These lines put the form into an error state and change several fields, all of
                ' which F3 must undo.
                .txt店舗From.Text = "5"
                .txt店舗To.Text = "3"
                subLeave(.txt店舗To)
                .txt部門To.Text = "12"
                .txt日付From.Text = "2001/01/01"
                .chk1_2.Checked = False
                .chk2_1.Checked = True
                .subFkey_Press(3)
                ' After F3 the store range is 0 to 99999 and the department To box is back to
                ' 9999.
                Assert.Equal("0 99999 9999", .txt店舗From.Text & " " & .txt店舗To.Text & " " & .txt部門To.Text)
                Assert.Equal(New Date(Date.Today.Year, Date.Today.Month, 1).ToString("yyyy\/MM\/dd"), .txt日付From.Text)
                Assert.True(.chk1_2.Checked)
                Assert.False(.chk2_1.Checked)
                ' F3 also clears the error left by the store range.
                Assert.False(.mblnERR_On)
            End With
        End Sub)
    End Sub

    <Fact>
    Public Sub StaffChange_Found_ChangesHeader_AndF1WritesSettings()
        ' Staff code 2 is inserted with level 5. TANTO is otherwise empty after subData_Clear.
        subSQL("INSERT INTO TANTO VALUES (2, '佐藤', 5)")
        subRun(Sub()
            With gFrmプリント範囲
                ' The answer is armed before key 13, which opens the staff entry form.
                subAnswer("2")
                .subFkey_Press(13)
                ' The new code appears in header slot 8, zero-padded to five digits.
                Assert.Equal("00002", .CntHP.mcntHP_NAME(8))
                Assert.Equal(2L, .glngIni担当者)
                Assert.Equal(5, gintIni担当Level)
                ' F1 is expected to write the changed staff code and level back to the settings
                ' file. The file is read only after the program has ended.
                .subFkey_Press(1)
            End With
        End Sub)
        Dim strIni As String = File.ReadAllText(Path.Combine(gstrTestDir, "INI", "初期設定.xml"), Shift_JIS)
        ' The staff code is saved padded to five digits, like the header.
        Assert.Contains("<Xml担当者>00002</Xml担当者>", strIni)
        Assert.Contains("<Xml担当Level>5</Xml担当Level>", strIni)
    End Sub

    <Fact>
    Public Sub StaffChange_NotFound_ShowsMessage_NothingChanges()
        subRun(Sub()
            With gFrmプリント範囲
                ' Code 77 is not in the emptied TANTO table, so the lookup fails.
                subAnswer("77")
                .subFkey_Press(13)
                Assert.Equal("00001", .CntHP.mcntHP_NAME(8))
                ' The staff code 1 and level 9 from the shipped settings remain unchanged.
                Assert.Equal(1L, glngIni担当者)
                Assert.Equal(9, gintIni担当Level)
                Assert.Contains("登録されていません", .CntFP.mcntFPstrMsg)
            End With
        End Sub)
    End Sub

    <Fact>
    Public Sub ProcessingStore_FillsAndLocksStoreBoxes()
        ' The processing store in the settings is changed before the program starts, so the range
        ' form opens with it.
        subFile_Replace("初期設定.xml", "<Xml処理店舗>99999<", "<Xml処理店舗>3<")
        subRun(Sub()
            With gFrmプリント範囲
                ' Both store boxes take the processing store's value and are disabled, so the
                ' range cannot be widened.
                Assert.Equal("3 3", .txt店舗From.Text & " " & .txt店舗To.Text)
                Assert.False(.txt店舗From.Enabled Or .txt店舗To.Enabled)
                ' 個別店舗 stays on while 店舗合計 is off when a single store is processed.
                Assert.True(.chk1_1.Checked)
                Assert.False(.chk1_2.Checked)
                ' F3 keeps the processing store instead of resetting to 0 and 99999.
                .subFkey_Press(3)
                Assert.Equal("3", .txt店舗From.Text)
            End With
        End Sub)
    End Sub

    <Fact>
    Public Sub StoreFreeSelection_PickerOpensAtStart_TicksReachAggregationStoreSet()
        ' Three stores give the picker three lines. Index 1 is the second store.
        subSQL("INSERT INTO TENPO VALUES (1, '本店'), (2, '駅前店'), (3, '郊外店')")
        subRun(Sub()
               End Sub)           '画面定義ファイル作成
        ' Group 1 keeps the 店舗 element text up to the end of its second comma-separated value, and
        ' the following 0001 becomes 0010. This test relies on that change to switch the store
        ' range to free selection.
        subFile_Replace("MT0224_発注検討表２.xml", "(<Xml店舗>Dummy,[^,]*),0001,", "$1,0010,")
        ' Both values are captured inside the aggregation form's Load handler and checked after
        ' the program ends.
        Dim intSet() As Integer = Nothing
        Dim blnWhere As Boolean
        subRun(Sub()
            With gFrmプリント範囲.gFrm店舗選択
                ' With free selection, the store picker is already open when the range form
                ' becomes usable.
                Assert.True(.Visible)
                Assert.Equal(3, .lst選択.Items.Count)
                Assert.Contains("駅前店", CStr(.lst選択.Items(1)))
                .lst選択.SetItemChecked(1, True)
                .lst選択.SetItemChecked(2, True)
                CType(.AcceptButton, Button).PerformClick()
            End With
            ' Load copies the store set with Clone so the values outlive the form, then sets
            ' gblnCancel so no real aggregation runs.
            AddHandler gFrm集計明細.Load, Sub()
                                            intSet = CType(gFrm集計明細.mudtTENPO_SET.Clone, Integer())
                                            blnWhere = gFrm集計明細.gPara基本(3).blnWhereFlag
                                            gFrm集計明細.gblnCancel = True
                                        End Sub
            ' If the form still reaches Shown, it is cancelled and closed so F5 can return.
            AddHandler gFrm集計明細.Shown, Sub()
                                             gFrm集計明細.gblnCancel = True
                                             gFrm集計明細.Close()
                                         End Sub
            ' In free-selection mode the store range boxes are hidden.
            Assert.False(gFrmプリント範囲.txt店舗From.Visible)
            gFrmプリント範囲.subFkey_Press(5)
        End Sub)
        ' Only the ticked stores, 2 and 3, reach the aggregation, and the 店舗 where-flag is set.
        Assert.Equal(New Integer() {2, 3}, intSet)
        Assert.True(blnWhere)
    End Sub
End Class
