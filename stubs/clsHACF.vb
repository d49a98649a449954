' スタブ：メーカーの clsHACF ライブラリの代わり（列は PostgreSQL の表）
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
        Public Function FncHACFL_Insert_Syori() As Boolean
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
