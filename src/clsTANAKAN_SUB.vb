Namespace clsTANAKAN_SUB
    '--------------------------------------------------------------------------------
    '　機能：棚卸ワーク（TANAKAN）に対象の店舗・商品をセットする
    '--------------------------------------------------------------------------------
    Public Class mclsTANAKAN_SUB
        Public mintKAISYA As Integer
        Public mintTENPO As Integer
        Public mintTNMTNO As Integer

        Public Function FncMain_To_TANAKAN_SET_GO(ByVal dtb As DataTable, ByVal blnImp As Boolean) As Boolean
            Return False
        End Function
    End Class
End Namespace
