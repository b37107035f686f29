Imports Npgsql

Namespace clsTANAKAN_SUB
    '--------------------------------------------------------------------------------
    '　機能：棚卸ワーク（TANAKAN）に対象の店舗・商品をセットする
    '--------------------------------------------------------------------------------
    Public Class mclsTANAKAN_SUB
        ''' <summary>
        ''' Together with mintTENPO and mintTNMTNO, this picks the terminal's rows in TANAKAN
        ''' (columns KAISYA, TNTENPO, TNMTNO), so callers set all three before
        ''' FncMain_To_TANAKAN_SET_GO.
        ''' </summary>
        Public mintKAISYA As Integer
        Public mintTENPO As Integer
        Public mintTNMTNO As Integer

        '端末の行を dtb の（店舗、商品）で入替　blnImp=True:全店コードの行 False:全ての行（店舗別＋全店）
        Public Function FncMain_To_TANAKAN_SET_GO(ByVal dtb As DataTable, ByVal blnImp As Boolean) As Boolean
            ' These are parallel lists, where the same index is one (store, product) pair; they
            ' are sent as two arrays and unnested side by side, so they must stay the same length.
            Dim lstTenpo As New List(Of Integer)
            Dim lstSyohn As New List(Of Long)
            For Each dRow As DataRow In dtb.Rows
                ' With blnImp False every row is kept; with True only the all-store rows are kept,
                ' e.g. rows (1,101) and (gint全店情報,101) leave just the second.
                If blnImp = False OrElse CInt(dRow("TENPO")) = gint全店情報 Then
                    lstTenpo.Add(CInt(dRow("TENPO")))
                    lstSyohn.Add(CLng(dRow("SYOHN")))
                End If
            Next
            Try
                ' Delete and insert share one transaction, so the terminal's rows are replaced as
                ' a whole; if either step throws, the transaction is disposed uncommitted and the
                ' old rows stay.
                Using trn As NpgsqlTransaction = gobjCommDB.mcnnMate.BeginTransaction()
                    Using cmd As New NpgsqlCommand("DELETE FROM TANAKAN WHERE KAISYA = @k AND TNTENPO = @t AND TNMTNO = @m", gobjCommDB.mcnnMate, trn)
                        With cmd.Parameters
                            .AddWithValue("k", mintKAISYA)
                            .AddWithValue("t", mintTENPO)
                            .AddWithValue("m", mintTNMTNO)
                            cmd.ExecuteNonQuery()
                            ' The same command is reused, so @k, @t and @m keep their values; two
                            ' equal-length UNNESTs in the select list pair up element by element,
                            ' and empty lists insert nothing.
                            cmd.CommandText = "INSERT INTO TANAKAN (KAISYA, TNTENPO, TNMTNO, TENPO, SYOHN) SELECT @k, @t, @m, UNNEST(@tenpo), UNNEST(@syohn)"
                            .AddWithValue("tenpo", lstTenpo.ToArray)
                            .AddWithValue("syohn", lstSyohn.ToArray)
                            cmd.ExecuteNonQuery()
                        End With
                    End Using
                    trn.Commit()
                End Using
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function
    End Class
End Namespace
