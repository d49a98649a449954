' スタブ：メーカーの clsSNAME ライブラリ（その他名称マスター SNAME）の代わり
Namespace clsSNAME

    Public Class mclsSNAME
        Public mcnnMate As System.Data.OracleClient.OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mintKaisya As Integer
        Public mintMain As Integer
        Public mlngSub As Long
        Public mstrSname_Name As String = ""
        Public mudtSNAME As Data() = New Data(0) {}

        Public Structure Data
            Public mintKAISYA As Integer
            Public mintMAIN As Integer
            Public mlngSUB As Long
            Public mstrNM As String
            Public mstrNM2 As String
            Public mdecVALUE1 As Decimal
            Public mdecVALUE2 As Decimal
        End Structure

        ' 要素 0 の会社・区分・コードで読む
        Public Function fncその他名_get() As Boolean
            Return StubDB.GetRow(mcnnMate, "select * from SNAME where KAISYA = :KAISYA and MAIN = :MAIN and SUB = :SUB", mudtSNAME(0))
        End Function

        ' mintKaisya・mintMain・mlngSub の名称があれば mstrSname_Name に入れて True
        Public Function fncSname_Check() As Boolean
            Dim dtb As DataTable = StubDB.Fill(mcnnMate, "select NM from SNAME where KAISYA = :KAISYA and MAIN = :MAIN and SUB = :SUB", _
                New Dictionary(Of String, Object) From {{"KAISYA", mintKaisya}, {"MAIN", mintMain}, {"SUB", mlngSub}})
            mstrSname_Name = If(dtb.Rows.Count = 0, "", dtb.Rows(0)("NM").ToString())
            Return dtb.Rows.Count > 0
        End Function

        ' 区分 intMain のコード intMin～intMax（intMax が 0 なら上限なし）の CD・NM を dtb へ
        Public Sub fncMainDBTable(ByVal dtb As DataTable, ByVal intMain As Integer, ByVal intMin As Long, ByVal intMax As Long)
            Dim dic As New Dictionary(Of String, Object) From {{"KAISYA", mintKaisya}, {"MAIN", intMain}, {"MIN", intMin}, {"MAX", intMax}}
            dtb.Rows.Clear()
            For Each row As DataRow In StubDB.Fill(mcnnMate, "select SUB, NM from SNAME where KAISYA = :KAISYA and MAIN = :MAIN and SUB >= :MIN and (:MAX = 0 or SUB <= :MAX) order by SUB", dic).Rows
                dtb.Rows.Add(CInt(row("SUB")), row("NM").ToString())
            Next
        End Sub

        Public Sub subその他名_Clear_All()
            mudtSNAME = New Data(0) {}
            mstrSname_Name = ""
        End Sub
    End Class
End Namespace
