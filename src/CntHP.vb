'--------------------------------------------------------------------------------
'　機能：ヘッダー（タイトル・会社・バージョン・店舗・端末・担当者・プリンター）
'--------------------------------------------------------------------------------
Public Class CntHP
    Inherits UserControl
    Public mcntHP_NAME(0 To 11) As String

    Public Sub mcntHP_Init()
    End Sub

    Public Sub mcntHP_Disp()
    End Sub
End Class
