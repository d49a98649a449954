' スタブ：メーカーの clsSYOHN ライブラリ（商品マスター SYOHN）の代わり
Namespace clsSYOHN

    Public Class mclsSYOHN
        Public mbln有効() As Boolean
        Public mcnnMate As System.Data.OracleClient.OracleConnection
        Public mintKaisya As Integer
        Public mintSyohnPR_Mode As Integer
        Public mintSyohnPR_TNMTNO As Integer
        Public mintSyohnTenpoLock As Integer
        Public mintTenpo As Integer
        Public mlngCd As Long
        Public mlngSyohnPR_TANTO As Long
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mstrSyohnPR_PGMID As String = ""
        Public mstrSyohn_Name As String = ""
        Public mudtSYOHN As Data() = New Data(0) {}
        Public Structure Data
            Public mintDELDATE As Integer
            Public mintKINKYU As Integer
            Public mintMIX As Integer
            Public mintPBAISU As Integer
            Public mintTNMTNO As Integer
            Public mintURITAX As Integer
            Public mlngSCD As Long
            Public mlngTANTO As Long
            Public mstrKANA As String
            Public mstrPGMID As String
            Public mdecDKIN As Decimal
            Public mdecDKINS As Decimal
            Public mdecUKIN As Decimal
            Public mdecUKINS As Decimal
            Public mintBUMON As Integer
            Public mintCOLONO As Integer
            Public mintESDATE As Integer
            Public mintGENKA As Integer
            Public mintHINKUBN1 As Integer
            Public mintHINKUBN2 As Integer
            Public mintITAK As Integer
            Public mintKAISYA As Integer
            Public mintKIKAKCD1 As Integer
            Public mintKIKAKCD2 As Integer
            Public mintKIKAKCD3 As Integer
            Public mintKIKAKCD4 As Integer
            Public mintKIKAKCD5 As Integer
            Public mintKIKAKCD6 As Integer
            Public mintKISETU As Integer
            Public mintMAKER As Integer
            Public mintPRES As Integer
            Public mintSETKUB As Integer
            Public mintSIIRE As Integer
            Public mintSIRTAX As Integer
            Public mintSIZENO As Integer
            Public mintSSDATE As Integer
            Public mintTENPO As Integer
            Public mlngCD As Long
            Public mstrCOLOR As String
            Public mstrHINBAN As String
            Public mstrNM As String
            Public mstrSSIZE As String
        End Structure
        Public Function Fnc送信商品ファイル処理(ByVal intMode As Integer) As Boolean
            Throw New NotImplementedException()
        End Function

        Public Function fncSyohn_Check() As Boolean
            ' mintKaisya・mintTenpo・mlngCd の商品があれば名称を mstrSyohn_Name へ
            Dim dtb As DataTable = StubDB.Fill(mcnnMate, "select NM from SYOHN where KAISYA = :KAISYA and TENPO = :TENPO and CD = :CD", _
                New Dictionary(Of String, Object) From {{"KAISYA", mintKaisya}, {"TENPO", mintTenpo}, {"CD", mlngCd}})
            mstrSyohn_Name = If(dtb.Rows.Count = 0, "", dtb.Rows(0)("NM").ToString())
            Return dtb.Rows.Count > 0
        End Function

        Public Function fnc商品_get() As Boolean
            Return StubDB.GetRow(mcnnMate, "select * from SYOHN where KAISYA = :KAISYA and TENPO = :TENPO and CD = :CD", mudtSYOHN(0))
        End Function

        Public Function fnc商品_削除() As Boolean
            Throw New NotImplementedException()
        End Function

        Public Function fnc商品_変更() As Boolean
            Throw New NotImplementedException()
        End Function

        Public Function fnc商品_新規() As Boolean
            Throw New NotImplementedException()
        End Function

        Public Sub sub商品_Clear_All()
            mudtSYOHN = New Data(0) {}
        End Sub
    End Class
End Namespace
