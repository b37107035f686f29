'--------------------------------------------------------------------------------
'　機能：ヘッダー（タイトル・会社・バージョン・店舗・端末・担当者・プリンター）
'--------------------------------------------------------------------------------
Public Class CntHP
    Inherits UserControl
    ''' <summary>
    ''' Slots 0 to 11: 0 is the title, 1 and 2 are the right-hand company line, 3 to 10 are the info
    ''' line in pairs, and 11 is the printer.
    ''' </summary>
    Public mcntHP_NAME(0 To 11) As String

    Private lblタイトル As New Label
    Private lbl会社 As New Label
    Private lbl情報 As New Label

    Public Sub New()
        Me.Height = 60
        Me.BackColor = Color.SteelBlue
        Me.TabStop = False
        With lblタイトル
            .Location = New Point(10, 6)
            .Size = New Size(500, 30)
            .Font = New Font(Me.Font.FontFamily, 16, FontStyle.Bold)
            .ForeColor = Color.White
        End With
        With lbl会社
            .Location = New Point(520, 6)
            .Size = New Size(470, 22)
            .TextAlign = ContentAlignment.TopRight
            .ForeColor = Color.White
        End With
        With lbl情報
            .Location = New Point(10, 38)
            .Size = New Size(980, 20)
            .ForeColor = Color.White
        End With
        Me.Controls.AddRange(New Control() {lblタイトル, lbl会社, lbl情報})
        mcntHP_Init()
    End Sub

    '表示項目のクリア
    Public Sub mcntHP_Init()
        For intI As Integer = 0 To 11
            mcntHP_NAME(intI) = ""
        Next
    End Sub

    '表示　0:タイトル 1:会社 2:バージョン 3-8:店舗・端末・担当者 11:プリンター
    Public Sub mcntHP_Disp()
        lblタイトル.Text = mcntHP_NAME(0)
        ' Trim drops the two-space separator when either part is empty.
        lbl会社.Text = (mcntHP_NAME(1) & "  " & mcntHP_NAME(2)).Trim
        Dim strInfo As String = ""
        ' Joins slots 3 to 10. An odd slot is followed by one space and an even slot by four, so
        ' pairs (3,4), (5,6) and so on read as "a b    c d    …".
        For intI As Integer = 3 To 10
            strInfo = strInfo & mcntHP_NAME(intI) & If(intI Mod 2 = 0, "    ", " ")
        Next
        ' The printer label is added only when a printer name is set; the final Trim removes
        ' trailing separators.
        If mcntHP_NAME(11) <> "" Then
            strInfo = strInfo & "プリンター: " & mcntHP_NAME(11)
        End If
        lbl情報.Text = strInfo.Trim
    End Sub
End Class
