' スタブ：メーカーの clsREGMF ライブラリ（レジマスター REGMF）の代わり
Namespace clsREGMF

    Public Class mclsREGMF
        ' mbln有効 の添字は REGMF の列の位置
        Private Shared ReadOnly mstrColumns() As String = { _
            "KAISYA", "TENPO", "CD", "NM", "OPEN_SW", "PC_IP", "TANMATU", "UPDDATE", "UPDTIME", _
            "RECVDATE", "RECVTIME", "RECV", "RECV_CNT", "EODDATE", "EODTIME", "EOD", "EOD_CNT", _
            "SEND_SW", "TNMTNO", "SENDDATE", "SENDTIME", "SEND", "SEND_CNT", "PGMID"}

        Public mcnnMate As System.Data.OracleClient.OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mDBTable As New DataTable
        Public mbln有効(mstrColumns.Length - 1) As Boolean
        Public mudtREGMF As Data() = New Data(0) {}

        Public Structure Data
            Public mintKAISYA As Integer
            Public mintTENPO As Integer
            Public mintCD As Integer
            Public mintRECVDATE As Integer
            Public mintRECVTIME As Integer
            Public mintRECV As Integer
            Public mintRECV_CNT As Integer
            Public mintEODDATE As Integer
            Public mintEODTIME As Integer
            Public mintEOD As Integer
            Public mintEOD_CNT As Integer
            Public mintSENDDATE As Integer
            Public mintSENDTIME As Integer
            Public mintSEND As Integer
            Public mintSEND_CNT As Integer
            Public mintTNMTNO As Integer
            Public mstrPGMID As String
        End Structure

        ' SQL の結果を mDBTable へ
        Public Function fncSQL_DataTable_EXEC(ByVal strSQL As String) As Boolean
            Try
                mDBTable = StubDB.Fill(mcnnMate, strSQL)
            Catch ex As Exception
                mobjcommDB.psbログ出力ERR("fncSQL_DataTable_EXEC", strSQL, ex)
                Return False
            End Try
            Return True
        End Function

        ' 要素 0 のレジ（会社・店舗・CD）の、mbln有効 の列と端末・PGMID・更新日時を書き換える
        Public Function fncレジ集配信_変更() As Boolean
            Dim dic As Dictionary(Of String, Object) = StubDB.ValuesOf(mudtREGMF(0))
            dic("UPDDATE") = CInt(Now.ToString("yyyyMMdd"))
            dic("UPDTIME") = CInt(Now.ToString("HHmmss"))
            Dim lstSet As New List(Of String) From {"UPDDATE = :UPDDATE", "UPDTIME = :UPDTIME", "TNMTNO = :TNMTNO", "PGMID = :PGMID"}
            For i As Integer = 0 To mstrColumns.Length - 1
                If mbln有効(i) AndAlso Not lstSet.Contains(mstrColumns(i) & " = :" & mstrColumns(i)) Then lstSet.Add(mstrColumns(i) & " = :" & mstrColumns(i))
            Next
            Try
                Return StubDB.Execute(mcnnMate, "update REGMF set " & String.Join(", ", lstSet) & _
                                      " where KAISYA = :KAISYA and TENPO = :TENPO and CD = :CD", dic) = 1
            Catch ex As Exception
                mobjcommDB.psbログ出力ERR("fncレジ集配信_変更", ex.Message, ex)
                Return False
            End Try
        End Function
    End Class
End Namespace
