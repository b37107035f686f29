'--------------------------------------------------------------------------------
'　機能：自由選択（店舗・部門・仕入先・メーカー・季節）
'　　　　マスターのコード＋名称をチェック付きで一覧し、決定でチェックを保持する
'--------------------------------------------------------------------------------
Public Class Frm自由選択
    Inherits Form
    ''' <summary>
    ''' Rows in the list match indexes of mintCd and mblnSel one to one.
    ''' </summary>
    Public lst選択 As New CheckedListBox
    ''' <summary>
    ''' Parallel arrays holding each row's code and its last confirmed check. They start empty until
    ''' the first open reads the master.
    ''' </summary>
    Protected mintCd() As Integer = {}
    Protected mblnSel() As Boolean = {}
    ''' <summary>
    ''' The master is read only on the first open; later opens reuse the list and the saved checks.
    ''' </summary>
    Private mblnRead As Boolean                  '一覧読込済

    Public Sub New()
        Dim btnOK As New Button With {.Text = "決定", .Location = New Point(170, 378), .Size = New Size(85, 30)}
        ' 取消 closes without saving. 決定 has no DialogResult of its own; its handler saves and then
        ' sets one.
        Dim btnNG As New Button With {.Text = "取消", .Location = New Point(265, 378), .Size = New Size(85, 30),
                                      .DialogResult = DialogResult.Cancel}
        With lst選択
            .Location = New Point(10, 10)
            .Size = New Size(340, 360)
            .CheckOnClick = True
        End With
        AddHandler btnOK.Click, AddressOf subOK_Click
        Me.Controls.AddRange(New Control() {lst選択, btnOK, btnNG})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnNG
        Me.ClientSize = New Size(360, 418)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
    End Sub

    '一覧のマスター
    Protected Overridable Function fncMaster() As clsMaster
        Return Nothing
    End Function

    'チェックを各画面の項目へ移す
    Protected Overridable Sub sub選択_Set()
    End Sub

    '選択画面を開く（初回にマスターを読む。前回のチェックを付けて表示）
    Public Sub sub選択(ByVal frmOwner As IWin32Window)
        If mblnRead = False Then
            ' Expects CD and NAME columns. Each row is listed as a six-digit code, two spaces and
            ' the name, so 12 becomes "000012  name".
            Dim dtb As DataTable = fncMaster().fnc一覧_get()
            ReDim mintCd(dtb.Rows.Count - 1)
            ReDim mblnSel(dtb.Rows.Count - 1)
            lst選択.Items.Clear()
            For intI As Integer = 0 To dtb.Rows.Count - 1
                mintCd(intI) = CInt(dtb.Rows(intI)("CD"))
                lst選択.Items.Add(Format(mintCd(intI), "000000") & "  " & CStr(dtb.Rows(intI)("NAME")))
            Next
            mblnRead = True
            ' Runs once after the first read, so the subclass arrays exist (all unchecked) even
            ' before 決定.
            sub選択_Set()
        End If
        ' Reapplies the saved checks, so changes made before a 取消 are discarded on the next open.
        For intI As Integer = 0 To mintCd.Length - 1
            lst選択.SetItemChecked(intI, mblnSel(intI))
        Next
        Me.ShowDialog(frmOwner)
    End Sub

    Private Sub subOK_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Copies the list checks into mblnSel before the subclass hook. Setting DialogResult then
        ' closes the modal window.
        For intI As Integer = 0 To mintCd.Length - 1
            mblnSel(intI) = lst選択.GetItemChecked(intI)
        Next
        sub選択_Set()
        Me.DialogResult = DialogResult.OK
    End Sub
End Class

''' <summary>
''' Store list read from gobjTenpo; results go to mudtTENPO_SET.
''' </summary>
Public Class Frm店舗選択
    Inherits Frm自由選択
    Public Structure TENPO_SET
        Dim blnTSEL As Boolean
        Dim intCd As Integer
    End Structure
    Public mintTenpo_Max As Integer
    Public mudtTENPO_SET() As TENPO_SET

    Public Sub New()
        Me.Text = "店舗選択"
    End Sub

    Protected Overrides Function fncMaster() As clsMaster
        Return gobjTenpo
    End Function

    Protected Overrides Sub sub選択_Set()
        ' ReDim with upper bound Max gives Max+1 elements. Only 0 to Max-1 are filled, and the
        ' last element stays False/0.
        mintTenpo_Max = mintCd.Length
        ReDim mudtTENPO_SET(mintTenpo_Max)
        For intI As Integer = 0 To mintTenpo_Max - 1
            mudtTENPO_SET(intI).blnTSEL = mblnSel(intI)
            mudtTENPO_SET(intI).intCd = mintCd(intI)
        Next
    End Sub
End Class

''' <summary>
''' Department list read from gobjBumon; results go to mudtBUMON_SET.
''' </summary>
Public Class Frm部門選択
    Inherits Frm自由選択
    Public Structure BUMON_SET
        Dim blnBSEL As Boolean
        Dim intCd As Integer
    End Structure
    Public mintBumon_Max As Integer
    Public mudtBUMON_SET() As BUMON_SET

    Public Sub New()
        Me.Text = "部門選択"
    End Sub

    Protected Overrides Function fncMaster() As clsMaster
        Return gobjBumon
    End Function

    Protected Overrides Sub sub選択_Set()
        ' Same layout as the store array: Max+1 elements, with 0 to Max-1 filled.
        mintBumon_Max = mintCd.Length
        ReDim mudtBUMON_SET(mintBumon_Max)
        For intI As Integer = 0 To mintBumon_Max - 1
            mudtBUMON_SET(intI).blnBSEL = mblnSel(intI)
            mudtBUMON_SET(intI).intCd = mintCd(intI)
        Next
    End Sub
End Class

''' <summary>
''' A shared element type for the supplier, maker and season arrays.
''' </summary>
Public Structure 選択_SET
    Dim blnSEL As Boolean
    Dim intCd As Integer
End Structure

''' <summary>
''' Supplier list read from gobjSiire; results go to mudtSiire_SET.
''' </summary>
Public Class Frm仕入選択
    Inherits Frm自由選択
    Public mintSiire_Max As Integer
    Public mudtSiire_SET() As 選択_SET

    Public Sub New()
        Me.Text = "仕入先選択"
    End Sub

    Protected Overrides Function fncMaster() As clsMaster
        Return gobjSiire
    End Function

    Protected Overrides Sub sub選択_Set()
        ' Same layout as the store array: Max+1 elements, with 0 to Max-1 filled.
        mintSiire_Max = mintCd.Length
        ReDim mudtSiire_SET(mintSiire_Max)
        For intI As Integer = 0 To mintSiire_Max - 1
            mudtSiire_SET(intI).blnSEL = mblnSel(intI)
            mudtSiire_SET(intI).intCd = mintCd(intI)
        Next
    End Sub
End Class

''' <summary>
''' Maker list read from gobjMaker; results go to mudtmaker_SET.
''' </summary>
Public Class Frmメーカー選択
    Inherits Frm自由選択
    Public mintmaker_Max As Integer
    Public mudtmaker_SET() As 選択_SET

    Public Sub New()
        Me.Text = "メーカー選択"
    End Sub

    Protected Overrides Function fncMaster() As clsMaster
        Return gobjMaker
    End Function

    Protected Overrides Sub sub選択_Set()
        ' Same layout as the store array: Max+1 elements, with 0 to Max-1 filled.
        mintmaker_Max = mintCd.Length
        ReDim mudtmaker_SET(mintmaker_Max)
        For intI As Integer = 0 To mintmaker_Max - 1
            mudtmaker_SET(intI).blnSEL = mblnSel(intI)
            mudtmaker_SET(intI).intCd = mintCd(intI)
        Next
    End Sub
End Class

'季節（開く画面は無い：項目のみ）
Public Class Frm季節選択
    ''' <summary>
    ''' Uses the same 選択_SET layout. The class is not a Form and defines no way to fill these
    ''' arrays.
    ''' </summary>
    Public mintKisetu_Max As Integer
    Public mudtKISETU_SET() As 選択_SET
End Class
