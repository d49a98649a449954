' スタブ：メーカーの clsSYOHN_H ライブラリの代わり（列は PostgreSQL の表）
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
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
