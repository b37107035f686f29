Imports System.IO
Imports System.Drawing.Printing
Imports System.Xml.Serialization

'--------------------------------------------------------------------------------
'　機能：設定（帳票のプリンター）
'　　　　ＯＫ：画面定義ファイルの Xmlプリンター に保存し、ヘッダーに表示する
'--------------------------------------------------------------------------------
Public Class FrmMT0224_設定
    Inherits Form

    Public WithEvents cmbプリンター As New ComboBox
    Public WithEvents btnOK As New Button
    Public WithEvents btnCancel As New Button

    Private Sub FrmMT0224_設定_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The printer currently in use; it is used to preselect the list.
        Dim strNow As String = gstrPrinterNm
        Me.Text = gstrPGMID & " 設定"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(420, 110)
        Dim lbl As New Label With {.Text = "プリンター", .AutoSize = True, .Location = New Point(12, 18)}
        With cmbプリンター
            .DropDownStyle = ComboBoxStyle.DropDownList
            .SetBounds(100, 14, 305, 24)
            For Each strNm As String In PrinterSettings.InstalledPrinters
                .Items.Add(strNm)
            Next
            '現在のプリンター　無ければ既定のプリンター
            If Len(Trim(strNow)) = 0 Then
                strNow = New PrinterSettings().PrinterName
            End If
            .SelectedIndex = .Items.IndexOf(strNow)
        End With
        btnOK.Text = "ＯＫ"
        btnOK.SetBounds(220, 65, 90, 30)
        btnCancel.Text = "キャンセル"
        btnCancel.SetBounds(315, 65, 90, 30)
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.Controls.AddRange(New Control() {lbl, cmbプリンター, btnOK, btnCancel})
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' The definition file is located as the application path plus the file name held by the
        ' range form.
        Dim strFile As String = gstrAPL_PATH + gFrmプリント範囲.mstr画面定義_File
        Dim serializer As New XmlSerializer(GetType(mFrmMT0224.XmlData))
        Dim Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim udtXml As mFrmMT0224.XmlData
        If cmbプリンター.SelectedIndex < 0 Then
            Exit Sub
        End If
        '画面定義ファイルのプリンターだけを書き換える
        Using objReader As New StreamReader(strFile, Shift_JIS)
            udtXml = CType(serializer.Deserialize(objReader), mFrmMT0224.XmlData)
        End Using
        udtXml.Xmlプリンター = CStr(cmbプリンター.SelectedItem)
        Using objWriter As New StreamWriter(strFile, False, Shift_JIS)
            serializer.Serialize(objWriter, udtXml)
        End Using

        ' Updates the shared printer name and header slot 11 so the range screen shows the new
        ' printer at once.
        gstrPrinterNm = udtXml.Xmlプリンター
        With gFrmプリント範囲.CntHP
            .mcntHP_NAME(11) = gstrPrinterNm
            .mcntHP_Disp()
        End With
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
