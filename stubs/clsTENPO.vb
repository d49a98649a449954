' スタブ：メーカーの clsTENPO ライブラリ（店舗マスター TENPO と汎用の抽出）の代わり
Namespace clsTENPO

    Public Class mclsTENPO
        Public mcnnMate As System.Data.OracleClient.OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mintKAISYA As Integer

        ' 会社 mintKAISYA の店舗の CD・NM を dtb へ
        Public Function fncSQL_DataTable_Index_Get(ByVal dtb As DataTable) As Boolean
            dtb.Rows.Clear()
            For Each row As DataRow In StubDB.Fill(mcnnMate, "select CD, NM from TENPO where KAISYA = :KAISYA order by CD", _
                                                   New Dictionary(Of String, Object) From {{"KAISYA", mintKAISYA}}).Rows
                dtb.Rows.Add(CInt(row("CD")), row("NM").ToString())
            Next
            Return True
        End Function

        ' SQL の結果を dtb へ。失敗は False
        Public Function pfcSQL_DataTable_EXEC(ByVal strSQL As String, ByRef dtb As DataTable) As Boolean
            Try
                Call New System.Data.OracleClient.OracleDataAdapter(strSQL, mcnnMate).Fill(dtb)
            Catch ex As Exception
                mobjcommDB.psbログ出力ERR("pfcSQL_DataTable_EXEC", strSQL, ex)
                Return False
            End Try
            Return True
        End Function
    End Class
End Namespace
