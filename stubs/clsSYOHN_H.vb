' スタブ：メーカーの clsSYOHN_H ライブラリ（発注商品マスター SYOHN_H）の代わり
Namespace clsSYOHN_H

    Public Class mclsSYOHN_H
        Public mcnnMate As System.Data.OracleClient.OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mudtSYOHN_H As Data() = New Data(0) {}
        Public Structure Data
            Public mintHATDATE As Integer
            Public mintKAISYA As Integer
            Public mintTENPO As Integer
            Public mlngCD As Long
        End Structure
        Public Function fnc発注商品_get() As Boolean
            Return StubDB.GetRow(mcnnMate, "select * from SYOHN_H where KAISYA = :KAISYA and TENPO = :TENPO and CD = :CD", mudtSYOHN_H(0))
        End Function
    End Class
End Namespace
