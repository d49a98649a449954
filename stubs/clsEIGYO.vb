' スタブ：メーカーの clsEIGYO ライブラリ（営業日 EIGYO：会社・店舗・日付ごとの曜日・天気）の代わり
Namespace clsEIGYO

    Public Class mclsEIGYO
        Public mcnnMate As System.Data.OracleClient.OracleConnection
        Public mintKAISYA As Integer
        Public mintTENPO As Integer
        Public mintTNMTNO As Integer
        Public mintYMD As Integer
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mstrPGMID As String = ""
        Public mstrYOUBI As String = ""

        ' 会社・店舗・日付（mintYMD）の行を曜日・端末・PGMID と登録日で作る。天気などの値は 0
        Public Function Fnc新規作成() As Boolean
            Try
                Return StubDB.Execute(mcnnMate, "insert into EIGYO (KAISYA, TENPO, YMD, YOUBI, SETDATE, KOSDATE, KOSTIME, TNMTNO, PGMID)" & _
                    " values (:KAISYA, :TENPO, :YMD, :YOUBI, :SETDATE, :SETDATE, :KOSTIME, :TNMTNO, :PGMID)", _
                    New Dictionary(Of String, Object) From {{"KAISYA", mintKAISYA}, {"TENPO", mintTENPO}, {"YMD", mintYMD}, {"YOUBI", mstrYOUBI}, _
                        {"SETDATE", CInt(Now.ToString("yyyyMMdd"))}, {"KOSTIME", CInt(Now.ToString("HHmmss"))}, {"TNMTNO", mintTNMTNO}, {"PGMID", mstrPGMID}}) = 1
            Catch ex As Exception
                mobjcommDB.psbログ出力ERR("Fnc新規作成", "", ex)
                Return False
            End Try
        End Function

        ' 行の値（天気など）を消す。このスタブはキー・曜日・端末・PGMID のほかに値を持たないので消すものは無い
        Public Sub sub_Clear_All()
        End Sub
    End Class
End Namespace
