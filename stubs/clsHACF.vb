' スタブ：メーカーの clsHACF ライブラリ（発注ファイル HACF）の代わり。発注行は mudtM(1..mintM_udt_Max) を１行ずつ HACF へ書く
Namespace clsHACF

    Public Class mclsHACF
        Public mcnnMate As System.Data.OracleClient.OracleConnection
        Public mintKaisya As Integer
        Public mintM_udt_Max As Integer
        Public mintTNMTNO As Integer
        Public mlngTANTO As Long
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mstrPGMID As String = ""
        Public mudtM As Data_M() = New Data_M(0) {}
        Public Structure Data_M
            Public decDKIN As Decimal
            Public decDKINS As Decimal
            Public decKOSU As Decimal
            Public decUKIN As Decimal
            Public decUKINS As Decimal
            Public intBUMON As Integer
            Public intBUNRI As Integer
            Public intERFLAG As Integer
            Public intHAHOU As Integer
            Public intHDATE As Integer
            Public intHTNO As Integer
            Public intIKUBN As Integer
            Public intKAISYA As Integer
            Public intKOSI As Integer
            Public intKUBN As Integer
            Public intNDATE As Integer
            Public intSDATE As Integer
            Public intSIIRE As Integer
            Public intTAXKUBN As Integer
            Public intTENPO As Integer
            Public intTNMTNO As Integer
            Public lngJAN As Long
            Public lngTANTO As Long
            Public strJANNM As String
            Public strMEMO1 As String
            Public strMEMO2 As String
            Public strPGMID As String
            Public strSIIRENM As String
        End Structure
        ' 書けなければ False（呼び出し側が書き直す）
        Public Function FncHACFL_Insert_Syori() As Boolean
            Try
                For i As Integer = 1 To mintM_udt_Max
                    StubDB.Insert(mcnnMate, "HACF", mudtM(i))
                Next
            Catch ex As Exception
                If mobjcommDB IsNot Nothing Then mobjcommDB.psbログ出力ERR("FncHACFL_Insert_Syori", ex.Message, ex)
                Return False
            End Try
            Return True
        End Function
    End Class
End Namespace
