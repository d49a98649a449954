' スタブ：メーカーの clsSIIRE ライブラリ（仕入先マスター SIIRE）の代わり
Namespace clsSIIRE

    Public Class mclsSIIRE
        Public mcnnMate As System.Data.OracleClient.OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mudtSIIRE As Data() = New Data(0) {}
        Public Structure Data
            Public mintCD As Integer
            Public mintHAHOU As Integer
            Public mintHAKUBN As Integer
            Public mintKAISYA As Integer
            Public mintSOUGAKU As Integer
            Public mintTAXCOMP As Integer
            Public mintTAXKUBN As Integer
            Public mstrNM As String
            Public mintNCYCLE1 As Integer
            Public mintNCYCLE2 As Integer
            Public mintNCYCLE3 As Integer
            Public mintNCYCLE4 As Integer
            Public mintNCYCLE5 As Integer
            Public mintNCYCLE6 As Integer
            Public mintNCYCLE7 As Integer
        End Structure
        Public Function fnc仕入先_get() As Boolean
            Return StubDB.GetRow(mcnnMate, "select * from SIIRE where KAISYA = :KAISYA and CD = :CD", mudtSIIRE(0))
        End Function
    End Class
End Namespace
