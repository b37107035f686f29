'--------------------------------------------------------------------------------
'　機能：ファンクションキー・メッセージ・進捗バー
'--------------------------------------------------------------------------------
Public Class CntFP
    Inherits UserControl
    ''' <summary>
    ''' Indexes 1 to 24 are key numbers; index 0 is never displayed. When a flag is False, the label
    ''' shows a gray placeholder and clicks on it raise no event.
    ''' </summary>
    Public mcntFPintF_FUNC(0 To 24) As Boolean
    ''' <summary>
    ''' Top line of the key label (trimmed). mcntFPstrB_NAME supplies the second line after a line
    ''' feed.
    ''' </summary>
    Public mcntFPstrL_NAME(0 To 24) As String
    Public mcntFPstrB_NAME(0 To 24) As String
    Public mcntFPcolBColor(0 To 24) As Color
    Public mcntFPcolFColor(0 To 24) As Color
    Public mcntFPstrMsg As String = ""
    ''' <summary>
    ''' Element 0 is the progress maximum and element 1 is the current value. Both are clamped when
    ''' shown in mode 6.
    ''' </summary>
    Public mcntFPintPbar(0 To 1) As Integer
    ''' <summary>
    ''' Adds 12 to every key number, both when drawing the twelve labels and when a label is
    ''' clicked.
    ''' </summary>
    Public mblnShift As Boolean                    'True:シフト側（13-24）を表示

    'キーがクリックされた（キー番号 1-24）
    Public Event cntFP_Click(ByVal intKey As Integer)

    Private lblMsg As New Label
    ''' <summary>
    ''' Only elements 1 to 12 are created; element 0 stays Nothing.
    ''' </summary>
    Private lblKey(0 To 12) As Label
    Private pbr As New ProgressBar

    Public Sub New()
        Me.Height = 96
        Me.TabStop = False
        With lblMsg
            .Location = New Point(4, 2)
            .Size = New Size(990, 22)
            .BorderStyle = BorderStyle.Fixed3D
            .BackColor = Color.White
            .TextAlign = ContentAlignment.MiddleLeft
        End With
        Me.Controls.Add(lblMsg)
        For intI As Integer = 1 To 12
            ' A per-iteration copy, so each click handler keeps its own key number rather than a
            ' shared loop variable.
            Dim intNo As Integer = intI
            ' Keys are 80 px apart, with an extra 10 px gap after every fourth key. Key 5 lands at
            ' x = 4 + 4*80 + 1*10 = 334.
            lblKey(intI) = New Label With {.Location = New Point(4 + (intI - 1) * 80 + ((intI - 1) \ 4) * 10, 28),
                                           .Size = New Size(76, 42), .BorderStyle = BorderStyle.FixedSingle,
                                           .TextAlign = ContentAlignment.MiddleCenter}
            AddHandler lblKey(intI).Click, Sub() subKey_Click(intNo)
            Me.Controls.Add(lblKey(intI))
        Next
        With pbr
            .Location = New Point(4, 76)
            .Size = New Size(990, 14)
        End With
        Me.Controls.Add(pbr)
        mcntFP_Init()
    End Sub

    'キー定義のクリア
    Public Sub mcntFP_Init()
        For intI As Integer = 0 To 24
            mcntFPintF_FUNC(intI) = False
            mcntFPstrL_NAME(intI) = ""
            mcntFPstrB_NAME(intI) = ""
            mcntFPcolBColor(intI) = SystemColors.Control
            mcntFPcolFColor(intI) = Color.Black
        Next
        mcntFPstrMsg = ""
        mcntFPintPbar(0) = 0
        mcntFPintPbar(1) = 0
    End Sub

    '表示　1:キー 5:メッセージ 6:進捗バー
    Public Sub cntsubFP_Disp(ByVal intMode As Integer)
        Select Case intMode
            Case 1
                ' With Shift on, the same twelve labels show definitions 13 to 24.
                Dim intOfs As Integer = If(mblnShift, 12, 0)
                For intI As Integer = 1 To 12
                    Dim intK As Integer = intI + intOfs
                    With lblKey(intI)
                        If mcntFPintF_FUNC(intK) Then
                            .Text = (If(mblnShift, "S-", "") & mcntFPstrL_NAME(intK).Trim) & vbLf & mcntFPstrB_NAME(intK)
                            .BackColor = mcntFPcolBColor(intK)
                            .ForeColor = mcntFPcolFColor(intK)
                        Else
                            ' An undefined key shows its number only. With Shift on, label 3 reads
                            ' "S-F3".
                            .Text = If(mblnShift, "S-F", "F") & intI
                            .BackColor = SystemColors.Control
                            .ForeColor = Color.Gray
                        End If
                    End With
                Next
            Case 5
                lblMsg.Text = mcntFPstrMsg
                lblMsg.Refresh()
            Case 6
                ' Setting Maximum before Value means the clamp uses the new maximum. A maximum of
                ' 0 becomes 1, so (0, 5) displays as Maximum 1 and Value 1, and a negative value
                ' shows as 0.
                pbr.Maximum = Math.Max(1, mcntFPintPbar(0))
                pbr.Value = Math.Min(pbr.Maximum, Math.Max(0, mcntFPintPbar(1)))
                pbr.Refresh()
        End Select
    End Sub

    Private Sub subKey_Click(ByVal intI As Integer)
        ' Uses the same Shift offset as the display, so label 2 clicked while Shift is shown
        ' raises key 14.
        Dim intK As Integer = intI + If(mblnShift, 12, 0)
        If mcntFPintF_FUNC(intK) Then
            RaiseEvent cntFP_Click(intK)
        End If
    End Sub
End Class
