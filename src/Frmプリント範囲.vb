'--------------------------------------------------------------------------------
'　機能：プリント範囲（範囲入力・ファンクションキー）
'--------------------------------------------------------------------------------
Public Class Frmプリント範囲
    Inherits Form

    ''' <summary>
    ''' Raised in this order after the form is shown. Disp_New_Go is raised again after F3 resets
    ''' the inputs.
    ''' </summary>
    Public Event Frmプリント範囲_ShownGo()
    Public Event Frmプリント範囲_Disp_New_Go()
    ''' <summary>
    ''' Carries the function key number (1 to 24) of any enabled key other than 3 and 13.
    ''' </summary>
    Public Event Frmプリント範囲_Out(ByVal e As Integer)
    ''' <summary>
    ''' TxtIn, Lost, Got and Txtchg carry the item number (1 to 23) of the From/To pair involved.
    ''' </summary>
    Public Event Frmプリント範囲_TxtIn(ByVal e As Integer)
    Public Event Frmプリント範囲_Lost(ByVal e As Integer)
    Public Event Frmプリント範囲_Got(ByVal e As Integer)
    Public Event Frmプリント範囲_Txtchg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn2Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn3Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk2chg(ByVal e As Integer)

    ''' <summary>
    ''' A file name relative to gstrAPL_PATH; the settings form rewrites this file.
    ''' </summary>
    Public mstr画面定義_File As String = ""
    Public gudtCommandData() As CommandData
    Public gudtチェックボックス項目Data() As ボックス項目Data
    Public gudtラジオボックス項目Data() As ボックス項目Data
    ''' <summary>
    ''' Indexed by item number. It must be filled before Load, because OnLoad and sub初期値_Set read
    ''' it. The box arrays use indexes 1-2 (check) and 1-3 (radio).
    ''' </summary>
    Public gudt項目Data() As 項目Data
    Public mcnnMate As Npgsql.NpgsqlConnection
    Public gobjCommDB As clsCommDB
    ''' <summary>
    ''' Enables keys 1 to 24. subFkey_Press ignores a disabled key, and subFkey_Function copies
    ''' these flags to the key display.
    ''' </summary>
    Public Fkey(0 To 24) As Boolean
    ''' <summary>
    ''' True only while F3 is resetting the screen, so Leave events raised meanwhile skip the input
    ''' check.
    ''' </summary>
    Public mblnChk_Cancel As Boolean
    ''' <summary>
    ''' Set by sub入力_Chk when any item is invalid. While it is True, focus guidance does not
    ''' overwrite the error reason on the message line.
    ''' </summary>
    Public mblnERR_On As Boolean
    Public glngIni担当者 As Long

    Public CntHP As New CntHP
    Public CntFP As New CntFP
    Public gFrm店舗選択 As New Frm店舗選択
    Public gFrm部門選択 As New Frm部門選択
    Public gFrm仕入選択 As New Frm仕入選択
    Public gFrmメーカー選択 As New Frmメーカー選択
    Public gFrm季節選択 As New Frm季節選択

    Public WithEvents txt店舗From As New NnsTextBox.NnsTextBox
    Public WithEvents txt店舗To As New NnsTextBox.NnsTextBox
    Public WithEvents txt日付From As New NnsTextBox.NnsTextBox
    Public WithEvents txt日付To As New NnsTextBox.NnsTextBox
    Public WithEvents txt年月日From As New NnsTextBox.NnsTextBox
    Public WithEvents txt年月日To As New NnsTextBox.NnsTextBox
    Public WithEvents txt大分類From As New NnsTextBox.NnsTextBox
    Public WithEvents txt大分類To As New NnsTextBox.NnsTextBox
    Public WithEvents txt分類From As New NnsTextBox.NnsTextBox
    Public WithEvents txt分類To As New NnsTextBox.NnsTextBox
    Public WithEvents txt部門From As New NnsTextBox.NnsTextBox
    Public WithEvents txt部門To As New NnsTextBox.NnsTextBox
    Public WithEvents txt仕入先From As New NnsTextBox.NnsTextBox
    Public WithEvents txt仕入先To As New NnsTextBox.NnsTextBox
    Public WithEvents txtメーカーFrom As New NnsTextBox.NnsTextBox
    Public WithEvents txtメーカーTo As New NnsTextBox.NnsTextBox
    Public WithEvents txtクラスFrom As New NnsTextBox.NnsTextBox
    Public WithEvents txtクラスTo As New NnsTextBox.NnsTextBox
    Public WithEvents txt商品From As New NnsTextBox.NnsTextBox
    Public WithEvents txt商品To As New NnsTextBox.NnsTextBox
    Public WithEvents txt担当者From As New NnsTextBox.NnsTextBox
    Public WithEvents txt担当者To As New NnsTextBox.NnsTextBox
    Public WithEvents txt得意先From As New NnsTextBox.NnsTextBox
    Public WithEvents txt得意先To As New NnsTextBox.NnsTextBox
    Public WithEvents txtレジFrom As New NnsTextBox.NnsTextBox
    Public WithEvents txtレジTo As New NnsTextBox.NnsTextBox
    Public WithEvents txtカラーFrom As New NnsTextBox.NnsTextBox
    Public WithEvents txtカラーTo As New NnsTextBox.NnsTextBox
    Public WithEvents txtサイズFrom As New NnsTextBox.NnsTextBox
    Public WithEvents txtサイズTo As New NnsTextBox.NnsTextBox
    Public WithEvents txtレポートFrom As New NnsTextBox.NnsTextBox
    Public WithEvents txtレポートTo As New NnsTextBox.NnsTextBox
    Public WithEvents txt品番From As New NnsTextBox.NnsTextBox
    Public WithEvents txt品番to As New NnsTextBox.NnsTextBox
    Public WithEvents chk1_1 As New CheckBox
    Public WithEvents chk1_2 As New CheckBox
    Public WithEvents chk1_3 As New CheckBox
    Public WithEvents chk1_4 As New CheckBox
    Public WithEvents chk1_5 As New CheckBox
    Public WithEvents chk1_6 As New CheckBox
    Public WithEvents chk1_7 As New CheckBox
    Public WithEvents chk1_8 As New CheckBox
    Public WithEvents chk2_1 As New CheckBox
    Public WithEvents chk2_2 As New CheckBox
    Public WithEvents chk2_3 As New CheckBox
    Public WithEvents chk2_4 As New CheckBox
    Public WithEvents chk2_5 As New CheckBox
    Public WithEvents chk2_6 As New CheckBox
    Public WithEvents chk2_7 As New CheckBox
    Public WithEvents chk2_8 As New CheckBox

    ''' <summary>
    ''' Indexed by item number. Numbers never passed to sub項目_Add (0, 2, 13, 19, 21 to 23) stay
    ''' Nothing, and every loop skips them.
    ''' </summary>
    Private mtxtFrom(0 To 23) As NnsTextBox.NnsTextBox       '項目番号ごとの From/To
    Private mtxtTo(0 To 23) As NnsTextBox.NnsTextBox
    Private mlbl項目(0 To 23) As Label
    Private mlbl範囲(0 To 23) As Label                       '「～」
    Private mbtn選択(0 To 23) As Button                      '自由選択
    Private mblnFrom(0 To 23) As Boolean                     'From 入力あり
    Private mblnTo(0 To 23) As Boolean                       'To 入力あり
    ''' <summary>
    ''' Check boxes are (group 1-2, 1-8) and radio buttons (group 1-3, 1-8); index 0 is unused in
    ''' both dimensions.
    ''' </summary>
    Private mchk(0 To 2, 0 To 8) As CheckBox
    Private mrbn(0 To 3, 0 To 8) As RadioButton
    Private mgbx(0 To 5) As GroupBox                         '1-2:チェック 3-5:ラジオ

    Public Sub New()
        Me.KeyPreview = True
        Me.ClientSize = New Size(1000, 700)
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        CntHP.Dock = DockStyle.Top
        CntFP.Dock = DockStyle.Bottom
        Me.Controls.AddRange(New Control() {CntHP, CntFP})
        ' Clicks on key labels go through the same path as keyboard function keys, including the
        ' Fkey check.
        AddHandler CntFP.cntFP_Click, AddressOf subFkey_Press

        ' The first argument is the item number that indexes gudt項目Data and every per-item array.
        sub項目_Add(1, txt店舗From, txt店舗To)
        sub項目_Add(3, txt日付From, txt日付To)
        sub項目_Add(4, txt大分類From, txt大分類To)
        sub項目_Add(5, txt分類From, txt分類To)
        sub項目_Add(6, txt部門From, txt部門To)
        sub項目_Add(7, txt仕入先From, txt仕入先To)
        sub項目_Add(8, txtメーカーFrom, txtメーカーTo)
        sub項目_Add(9, txt商品From, txt商品To)
        sub項目_Add(10, txt得意先From, txt得意先To)
        sub項目_Add(11, txt担当者From, txt担当者To)
        sub項目_Add(12, txtクラスFrom, txtクラスTo)
        sub項目_Add(14, txtレポートFrom, txtレポートTo)
        sub項目_Add(15, txtレジFrom, txtレジTo)
        sub項目_Add(16, txt品番From, txt品番to)
        sub項目_Add(17, txtカラーFrom, txtカラーTo)
        sub項目_Add(18, txtサイズFrom, txtサイズTo)
        sub項目_Add(20, txt年月日From, txt年月日To)

        ' chkAll is in order: chk1_1 to chk1_8, then chk2_1 to chk2_8.
        Dim chkAll() As CheckBox = {chk1_1, chk1_2, chk1_3, chk1_4, chk1_5, chk1_6, chk1_7, chk1_8,
                                    chk2_1, chk2_2, chk2_3, chk2_4, chk2_5, chk2_6, chk2_7, chk2_8}
        For intG As Integer = 1 To 2
            mgbx(intG) = New GroupBox With {.Visible = False}
            Me.Controls.Add(mgbx(intG))
            For intK As Integer = 1 To 8
                Dim intGK As Integer = intG, intNo As Integer = intK
                ' Position (g-1)*8 + k-1 maps, for example, chk2_3 to index 10 and therefore to
                ' mchk(2, 3).
                mchk(intG, intK) = chkAll((intG - 1) * 8 + intK - 1)
                mchk(intG, intK).AutoSize = True
                mgbx(intG).Controls.Add(mchk(intG, intK))
                ' Raised on both checking and unchecking, including when sub初期値_Set assigns
                ' Checked.
                AddHandler mchk(intG, intK).CheckedChanged, Sub()
                                                               If intGK = 1 Then RaiseEvent Frmプリント範囲_Chk1Chg(intNo) Else RaiseEvent Frmプリント範囲_Chk2chg(intNo)
                                                           End Sub
            Next
        Next
        For intG As Integer = 1 To 3
            mgbx(intG + 2) = New GroupBox With {.Visible = False}
            Me.Controls.Add(mgbx(intG + 2))
            For intK As Integer = 1 To 8
                Dim intGK As Integer = intG, intNo As Integer = intK
                mrbn(intG, intK) = New RadioButton With {.AutoSize = True}
                mgbx(intG + 2).Controls.Add(mrbn(intG, intK))
                AddHandler mrbn(intG, intK).CheckedChanged, Sub(s, e)
                                                               ' The button being unchecked also fires
                                                               ' CheckedChanged. Ignoring it means one choice
                                                               ' raises one event, carrying the newly chosen
                                                               ' number.
                                                               If Not CType(s, RadioButton).Checked Then Exit Sub
                                                               Select Case intGK
                                                                   Case 1 : RaiseEvent Frmプリント範囲_Rbn1Chg(intNo)
                                                                   Case 2 : RaiseEvent Frmプリント範囲_Rbn2Chg(intNo)
                                                                   Case Else : RaiseEvent Frmプリント範囲_Rbn3Chg(intNo)
                                                               End Select
                                                           End Sub
            Next
        Next
    End Sub

    '項目のラベル・From/To・自由選択ボタンを作り、イベントを項目番号で結ぶ
    Private Sub sub項目_Add(ByVal intI As Integer, ByVal txtF As NnsTextBox.NnsTextBox, ByVal txtT As NnsTextBox.NnsTextBox)
        mtxtFrom(intI) = txtF
        mtxtTo(intI) = txtT
        mlbl項目(intI) = New Label With {.AutoSize = True, .Visible = False}
        mlbl範囲(intI) = New Label With {.Text = "～", .AutoSize = True, .Visible = False}
        mbtn選択(intI) = New Button With {.Text = "選択…", .Size = New Size(90, 24), .Visible = False}
        AddHandler mbtn選択(intI).Click, Sub() sub自由選択(intI)
        For Each txt As NnsTextBox.NnsTextBox In New NnsTextBox.NnsTextBox() {txtF, txtT}
            txt.Visible = False
            AddHandler txt.Enter, Sub() subGot(intI)
            AddHandler txt.Leave, Sub() subLost(intI)
            AddHandler txt.TextChanged, Sub() RaiseEvent Frmプリント範囲_Txtchg(intI)
            ' Enter is swallowed, so it produces no key press. TxtIn is raised, then focus moves
            ' to the next tab stop, which fires Leave and so the input check.
            AddHandler txt.KeyDown, Sub(s As Object, e As KeyEventArgs)
                                        If e.KeyCode = Keys.Enter Then
                                            e.SuppressKeyPress = True
                                            RaiseEvent Frmプリント範囲_TxtIn(intI)
                                            Me.SelectNextControl(CType(s, Control), True, True, True, True)
                                        End If
                                    End Sub
        Next
        ' Tab order is not set here; OnLoad sets it from the definition.
        Me.Controls.AddRange(New Control() {mlbl項目(intI), txtF, mlbl範囲(intI), txtT, mbtn選択(intI)})
    End Sub

    '画面定義から配置する（チェック状態は Shown の直前に決まるので、表示時に付ける）
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        glngIni担当者 = ModMT0224_Main.glngIni担当者
        For intI As Integer = 1 To 23
            If mtxtFrom(intI) Is Nothing Then Continue For
            With gudt項目Data(intI)
                ' Items 1, 6, 7 and 8 with flag 10 or 11 use the selection button instead of text
                ' boxes. For example, item 7 with flag 10 is free, while item 4 with flag 10 still
                ' shows its boxes.
                Dim blnFree As Boolean = (.mintFlag = 10 Or .mintFlag = 11) And (intI = 1 Or (intI >= 6 And intI <= 8))
                mblnFrom(intI) = .mintFlag <> 0 And Not blnFree
                ' The To box exists only when From is shown and mintToTxtFlag is 1.
                mblnTo(intI) = mblnFrom(intI) And .mintToTxtFlag = 1
                mlbl項目(intI).Text = .mstrName.Trim
                mlbl項目(intI).Location = New Point(.mintPosX, .mintPosY + 4)
                mlbl項目(intI).Visible = .mintFlag <> 0
                mbtn選択(intI).Location = New Point(.mintPosX + 130, .mintPosY)
                mbtn選択(intI).Visible = .mintFlag <> 0 And blnFree
                ' Mode 1 (date) when mintNoteFlag is 2, mode 2 for item 16, otherwise 0. Mode 1 is
                ' validated as a date, and mode 0 is right-aligned and parsed as a number.
                Dim intMode As Integer = If(.mintNoteFlag = 2, 1, If(intI = 16, 2, 0))
                ' Dates allow 10 characters, enough for "0000/00/00" after formatting; other items
                ' use the defined byte length, at least 1.
                Dim intLen As Integer = If(intMode = 1, 10, Math.Max(1, .mintNnsMaxByte))
                Dim intX As Integer = .mintPosX + 130
                For Each txt As NnsTextBox.NnsTextBox In New NnsTextBox.NnsTextBox() {mtxtFrom(intI), mtxtTo(intI)}
                    txt.NnsMode = intMode
                    txt.MaxLength = intLen
                    ' Width is 12 px plus 9 px per character, at least 50. Length 10 gives 102 px,
                    ' and length 3 (39 px) is raised to 50.
                    txt.Size = New Size(Math.Max(50, 12 + intLen * 9), 22)
                    txt.Location = New Point(intX, .mintPosY)
                    txt.TextAlign = If(intMode = 0, HorizontalAlignment.Right, HorizontalAlignment.Left)
                    ' From gets mintIndex*2 and To gets mintIndex*2+1, so Tab goes From, To, then
                    ' the next item. Group boxes get 101 to 105 and follow all items.
                    txt.TabIndex = .mintIndex * 2 + If(txt Is mtxtTo(intI), 1, 0)
                    ' To is placed 30 px right of From, leaving room for the "～" label set 6 px
                    ' after From.
                    intX = txt.Right + 30
                Next
                mlbl範囲(intI).Location = New Point(mtxtFrom(intI).Right + 6, .mintPosY + 4)
                mtxtFrom(intI).Visible = mblnFrom(intI)
                mtxtTo(intI).Visible = mblnTo(intI)
                mlbl範囲(intI).Visible = mblnTo(intI)
            End With
        Next
        For intG As Integer = 1 To 5
            ' Boxes 1 and 2 take check definitions 1 and 2; boxes 3 to 5 take radio definitions 1
            ' to 3.
            Dim udt As ボックス項目Data = If(intG <= 2, gudtチェックボックス項目Data(intG), gudtラジオボックス項目Data(intG - 2))
            With mgbx(intG)
                .Text = udt.mstrGbxNm.Trim
                .Bounds = New Rectangle(udt.mintLocationX, udt.mintLocationY, udt.mintSizeWidth, udt.mintSizeHeight)
                .Visible = udt.mintFlag <> 0
                .TabIndex = 100 + intG
            End With
            For intK As Integer = 1 To 8
                ' ButtonBase lets one loop set text, position and visibility for check boxes and
                ' radio buttons alike.
                Dim btn As ButtonBase = If(intG <= 2, CType(mchk(intG, intK), ButtonBase), mrbn(intG - 2, intK))
                ' Field names such as mstrchkNm3 are built as strings. If a name does not match a
                ' field of ボックス項目Data, GetField returns Nothing and the read fails.
                btn.Text = CStr(fncBox(udt, "mstrchkNm" & intK))
                btn.Location = New Point(CInt(fncBox(udt, "mintchkNm" & intK & "_X")), CInt(fncBox(udt, "mintchkNm" & intK & "_Y")))
                btn.Visible = CBool(fncBox(udt, "mblnchkNm" & intK & "Flag"))
            Next
        Next
        ' Initial values are set before MyBase.OnLoad raises Load, so Load handlers already see
        ' them.
        sub初期値_Set()
        MyBase.OnLoad(e)
    End Sub

    'Shown → ShownGo → Disp_New_Go
    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        ' The base call raises Shown first, so Shown handlers run before ShownGo.
        MyBase.OnShown(e)
        RaiseEvent Frmプリント範囲_ShownGo()
        RaiseEvent Frmプリント範囲_Disp_New_Go()
    End Sub

    'ボックス定義の項目（mblnchkNm1Flag など）を名前で読む
    Private Function fncBox(ByVal udt As ボックス項目Data, ByVal strField As String) As Object
        Return GetType(ボックス項目Data).GetField(strField).GetValue(udt)
    End Function

    '入力を定義の初期値に戻す（見えない項目も含む）
    Private Sub sub初期値_Set()
        For intI As Integer = 1 To 23
            If mtxtFrom(intI) Is Nothing Then Continue For
            With gudt項目Data(intI)
                ' Item 16 keeps its text. Date items format the number with slashes, so 12345678
                ' becomes "1234/56/78". Other items show the number as is.
                If intI = 16 Then
                    mtxtFrom(intI).Text = (.mstrInitFrom & "").Trim
                    mtxtTo(intI).Text = (.mstrInitTo & "").Trim
                ElseIf .mintNoteFlag = 2 Then
                    mtxtFrom(intI).Text = Format(.mlngInitFrom, "0000/00/00")
                    mtxtTo(intI).Text = Format(.mlngInitTo, "0000/00/00")
                Else
                    mtxtFrom(intI).Text = CStr(.mlngInitFrom)
                    mtxtTo(intI).Text = CStr(.mlngInitTo)
                End If
            End With
        Next
        '処理店舗が決まっている時はその店舗だけ
        If gintIni処理店舗 <> gint全店情報 Then
            txt店舗From.Text = CStr(gintIni処理店舗)
            txt店舗To.Text = CStr(gintIni処理店舗)
        End If
        txt店舗From.Enabled = gintIni処理店舗 = gint全店情報
        txt店舗To.Enabled = txt店舗From.Enabled
        mbtn選択(1).Enabled = txt店舗From.Enabled
        ' Check states come from the definition's _Chk fields. Assigning them raises the Chk and
        ' Rbn events for any state that changes.
        For intK As Integer = 1 To 8
            mchk(1, intK).Checked = CBool(fncBox(gudtチェックボックス項目Data(1), "mblnchkNm" & intK & "_Chk"))
            mchk(2, intK).Checked = CBool(fncBox(gudtチェックボックス項目Data(2), "mblnchkNm" & intK & "_Chk"))
            For intG As Integer = 1 To 3
                mrbn(intG, intK).Checked = CBool(fncBox(gudtラジオボックス項目Data(intG), "mblnchkNm" & intK & "_Chk"))
            Next
        Next
        ' A reset also clears any error and its message.
        mblnERR_On = False
        CntFP.mcntFPstrMsg = ""
        CntFP.cntsubFP_Disp(5)
    End Sub

    'フォーカスを得た：案内を表示（エラー中はその理由を残す）
    Private Sub subGot(ByVal intI As Integer)
        ' Guidance comes from mstrMemo1 of the focused item; while an error is shown, its reason
        ' stays.
        If mblnERR_On = False Then
            CntFP.mcntFPstrMsg = (gudt項目Data(intI).mstrMemo1 & "").Trim
            CntFP.cntsubFP_Disp(5)
        End If
        RaiseEvent Frmプリント範囲_Got(intI)
    End Sub

    'フォーカスが外れた：中止でなければ入力チェック、その後 Lost を通知
    Private Sub subLost(ByVal intI As Integer)
        ' A Lost event is raised even when the check is skipped.
        If mblnChk_Cancel = False Then
            sub入力_Chk(intI)
        End If
        RaiseEvent Frmプリント範囲_Lost(intI)
    End Sub

    '項目をチェックし、エラー有無を mblnERR_On に、理由をメッセージ行に（正しければ他の項目のエラーを探す）
    Private Sub sub入力_Chk(ByVal intI As Integer)
        ' If this item is valid, items 1 to 23 are scanned and the first error found is shown
        ' instead. The error flag therefore clears only when every visible, enabled item passes.
        Dim strWhy As String = fnc項目_Chk(intI)
        For intJ As Integer = 1 To 23
            If strWhy <> "" Then Exit For
            strWhy = fnc項目_Chk(intJ)
        Next
        mblnERR_On = strWhy <> ""
        CntFP.mcntFPstrMsg = strWhy
        CntFP.cntsubFP_Disp(5)
    End Sub

    '１項目のチェック　正しければ""、誤りはその理由
    Private Function fnc項目_Chk(ByVal intI As Integer) As String
        ' Missing, hidden or disabled items always pass.
        If mtxtFrom(intI) Is Nothing OrElse mblnFrom(intI) = False OrElse mtxtFrom(intI).Enabled = False Then
            Return ""
        End If
        ' Trailing ':', '*' and half- or full-width spaces are removed for messages, so "店舗 :"
        ' becomes "店舗".
        Dim strName As String = gudt項目Data(intI).mstrName.Trim.TrimEnd(":"c, "*"c, " "c, "　"c)
        Dim lngFrom As Long
        Dim lngTo As Long
        ' Item 16 is compared as text with an ordinal comparison only; its content is not
        ' validated.
        If intI = 16 Then
            If mblnTo(intI) AndAlso String.CompareOrdinal(txt品番From.Text.Trim, txt品番to.Text.Trim) > 0 Then
                Return strName & "：開始が終了より大きくなっています。"
            End If
            Return ""
        End If
        ' From is validated first. To is checked only if it is shown and From passed. The numeric
        ' comparison also orders dates correctly, because yyyyMMdd values grow with the date.
        Dim strWhy As String = fnc値_Chk(mtxtFrom(intI), lngFrom)
        If strWhy = "" AndAlso mblnTo(intI) Then
            strWhy = fnc値_Chk(mtxtTo(intI), lngTo)
            If strWhy = "" AndAlso lngFrom > lngTo Then
                strWhy = "開始が終了より大きくなっています。"
            End If
        End If
        Return If(strWhy = "", "", strName & "：" & strWhy)
    End Function

    '数値・日付の値　日付は yyyy/MM/dd に整える
    Private Function fnc値_Chk(ByVal txt As NnsTextBox.NnsTextBox, ByRef lngValue As Long) As String
        Dim strText As String = txt.Text.Trim
        If txt.NnsMode = 1 Then
            ' The slashes are removed, then exactly eight digits forming a real calendar date are
            ' required. A one-digit month or day typed with slashes leaves fewer than 8 digits and
            ' fails.
            strText = strText.Replace("/", "")
            Dim datValue As Date
            If strText.Length <> 8 OrElse Not Long.TryParse(strText, lngValue) OrElse
               Not Date.TryParseExact(strText, "yyyyMMdd", Nothing, Globalization.DateTimeStyles.None, datValue) Then
                Return "日付を正しく入力してください。（年月日８桁）"
            End If
            ' Rewrites the box as yyyy/MM/dd. Setting Text raises TextChanged, so Txtchg is raised
            ' for this item.
            txt.Text = Format(lngValue, "0000/00/00")
            Return ""
        End If
        ' A blank box fails TryParse and gets the number message.
        If Not Long.TryParse(strText, lngValue) Then
            Return "数値を入力してください。"
        End If
        ' Values below NnsMinValue, or negative values when Nnsﾏｲﾅｽ is False, are rejected, and
        ' the message names NnsMinValue.
        If lngValue < txt.NnsMinValue OrElse (lngValue < 0 AndAlso txt.Nnsﾏｲﾅｽ = False) Then
            Return Format(txt.NnsMinValue) & " 以上を入力してください。"
        End If
        Return ""
    End Function

    'キー操作：F1-F12 は 1-12、Shift+F1-F12 は 13-24。Shift の間は 13-24 を表示
    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        ' The flag test means a held Shift key, which repeats KeyDown, redraws the keys once.
        If e.KeyCode = Keys.ShiftKey AndAlso CntFP.mblnShift = False Then
            CntFP.mblnShift = True
            CntFP.cntsubFP_Disp(1)
        ElseIf e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F12 Then
            e.Handled = True
            ' F1 maps to 1, and Shift+F5 maps to 5 + 12 = 17.
            subFkey_Press(e.KeyCode - Keys.F1 + 1 + If(e.Shift, 12, 0))
            '別画面の間に Shift が離された時は戻す
            If CntFP.mblnShift AndAlso (Control.ModifierKeys And Keys.Shift) = 0 Then
                CntFP.mblnShift = False
                CntFP.cntsubFP_Disp(1)
            End If
        End If
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
        ' Releasing Shift switches the labels back to keys 1 to 12.
        If e.KeyCode = Keys.ShiftKey AndAlso CntFP.mblnShift Then
            CntFP.mblnShift = False
            CntFP.cntsubFP_Disp(1)
        End If
        MyBase.OnKeyUp(e)
    End Sub

    'ファンクションキー（1-24）の処理　3:中止 13:担当者　他は Out で呼び出し元へ
    Public Sub subFkey_Press(ByVal intKey As Integer)
        ' Key numbers outside 1 to 24, and keys disabled in Fkey, do nothing.
        If intKey < 1 OrElse intKey > 24 OrElse Fkey(intKey) = False Then
            Exit Sub
        End If
        Select Case intKey
            Case 3
                ' The cancel flag stays on through the reset and the Disp_New_Go handlers, so
                ' focus moves they cause raise no input errors.
                mblnChk_Cancel = True
                sub初期値_Set()
                RaiseEvent Frmプリント範囲_Disp_New_Go()
                mblnChk_Cancel = False
            Case 13
                ' Key 13 is Shift+F1.
                sub担当者_Change()
            Case Else
                '入力中の項目は出力の前にチェックする
                For intI As Integer = 1 To 23
                    If intKey <> 1 AndAlso ActiveControl IsNot Nothing AndAlso (ActiveControl Is mtxtFrom(intI) OrElse ActiveControl Is mtxtTo(intI)) Then
                        sub入力_Chk(intI)
                    End If
                Next
                RaiseEvent Frmプリント範囲_Out(intKey)
                '出力の画面・ダイアログを閉じた後、キーボードを戻す
                If Visible Then sub入力_Focus(ActiveControl)
        End Select
    End Sub

    '担当者変更：コードを聞き、マスターに有れば担当者・レベル・ヘッダーを変える
    Private Sub sub担当者_Change()
        Dim strCd As String = ""
        ' Remembered before the dialog opens, so focus can return there afterwards.
        Dim ctl入力 As Control = ActiveControl
        Using frm As New Form, txt As New NnsTextBox.NnsTextBox, btnOK As New Button, btnNG As New Button
            frm.Name = "frm担当者入力"
            frm.Text = "担当者"
            frm.ClientSize = New Size(280, 100)
            frm.FormBorderStyle = FormBorderStyle.FixedDialog
            frm.StartPosition = FormStartPosition.CenterParent
            frm.MaximizeBox = False
            frm.MinimizeBox = False
            frm.ShowInTaskbar = False
            txt.Name = "txt担当者"
            txt.MaxLength = 5
            txt.Bounds = New Rectangle(10, 32, 80, 22)
            btnOK.Text = "決定"
            btnOK.Bounds = New Rectangle(100, 64, 80, 28)
            btnOK.DialogResult = DialogResult.OK
            btnNG.Text = "取消"
            btnNG.Bounds = New Rectangle(190, 64, 80, 28)
            btnNG.DialogResult = DialogResult.Cancel
            frm.Controls.AddRange(New Control() {New Label With {.Text = "担当者コードを入力してください。", .Bounds = New Rectangle(10, 8, 260, 20)}, txt, btnOK, btnNG})
            frm.AcceptButton = btnOK
            frm.CancelButton = btnNG
            ' The buttons' DialogResult values close the dialog, and only 決定 keeps the typed code.
            If frm.ShowDialog(Me) = DialogResult.OK Then
                strCd = txt.Text.Trim
            End If
        End Using
        ' Focus is restored whether the dialog was confirmed or cancelled.
        sub入力_Focus(ctl入力)
        ' A cancelled dialog or a blank code changes nothing and shows no message.
        If strCd = "" Then
            Exit Sub
        End If
        Dim lngCd As Long
        ' The code must parse as a number and be found by the staff master. Only then are the
        ' level and name read from gobjTanto.
        If Long.TryParse(strCd, lngCd) AndAlso ModMT0224_Main.gobjTanto.fnc担当者_get(lngCd) Then
            glngIni担当者 = lngCd
            ModMT0224_Main.glngIni担当者 = lngCd
            gintIni担当Level = ModMT0224_Main.gobjTanto.mintLEVEL
            ' Header slot 8 shows the code as five digits, so 42 becomes "00042".
            CntHP.mcntHP_NAME(8) = Format(lngCd, "00000")
            CntHP.mcntHP_Disp()
            CntFP.mcntFPstrMsg = "担当者を " & Format(lngCd, "00000") & " " & ModMT0224_Main.gobjTanto.mstrNAME & " に変更しました。"
        Else
            CntFP.mcntFPstrMsg = "担当者 " & strCd & " は登録されていません。"
        End If
        CntFP.cntsubFP_Disp(5)
    End Sub

    '別画面を閉じた後、入力中の項目にキーボードを戻す
    Private Sub sub入力_Focus(ByVal ctl入力 As Control)
        ' Activates the form again before focusing, since a closed dialog or selection window may
        ' leave it inactive.
        Me.Activate()
        If ctl入力 IsNot Nothing Then
            ctl入力.Focus()
        End If
    End Sub

    'キーの使用可否（Fkey）をキー表示に反映する
    Public Sub subFkey_Function()
        ' Index 0 is not copied.
        For intI As Integer = 1 To 24
            CntFP.mcntFPintF_FUNC(intI) = Fkey(intI)
        Next
        CntFP.cntsubFP_Disp(1)
    End Sub

    '店舗の自由選択
    Public Sub Sub店舗自由選択()
        ' Public entry point that opens the store selection for item 1.
        sub自由選択(1)
    End Sub

    '自由選択画面を開く（1:店舗 6:部門 7:仕入先 8:メーカー）
    Private Sub sub自由選択(ByVal intI As Integer)
        Dim ctl入力 As Control = ActiveControl
        ' Other item numbers open nothing, but focus is still restored.
        Select Case intI
            Case 1 : gFrm店舗選択.sub選択(Me)
            Case 6 : gFrm部門選択.sub選択(Me)
            Case 7 : gFrm仕入選択.sub選択(Me)
            Case 8 : gFrmメーカー選択.sub選択(Me)
        End Select
        sub入力_Focus(ctl入力)
    End Sub
End Class
