' スタブ：メーカーの clsSYOHN ライブラリ（商品マスター SYOHN、レジへの送信待ち SSYOHN）の代わり
Namespace clsSYOHN

    Public Class mclsSYOHN
        ' mbln有効 の添字は商品の項目の並び（33・34 が売価）
        Private Shared ReadOnly mstrItems() As String = { _
            "KAISYA", "TENPO", "CD", "SCD", "NM", "KANA", "HINBAN", "BUMON", "MAKER", "SIIRE", "COLONO", "SIZENO", "COLOR", _
            "SSIZE", "KISETU", "HINKUBN1", "HINKUBN2", "KIKAKCD1", "KIKAKCD2", "KIKAKCD3", "KIKAKCD4", "KIKAKCD5", "KIKAKCD6", _
            "SETKUB", "MIX", "ITAK", "PRES", "GENKA", "URITAX", "SIRTAX", "PBAISU", "DKIN", "DKINS", "UKIN", "UKINS", _
            "SSDATE", "ESDATE", "KINKYU", "DELDATE", "TANTO", "TNMTNO", "PGMID"}

        Public mbln有効(mstrItems.Length - 1) As Boolean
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
        ' mintKaisya・mintTenpo・mlngCd の商品をレジへの送信待ち（SSYOHN）に積む（同じ商品の待ちは積み直す）。
        ' 呼ばれるのは intMode 1（登録・変更）だけ
        Public Function Fnc送信商品ファイル処理(ByVal intMode As Integer) As Boolean
            Dim dic As New Dictionary(Of String, Object) From {{"KAISYA", mintKaisya}, {"TENPO", mintTenpo}, {"CD", mlngCd}}
            Try
                StubDB.Execute(mcnnMate, "delete from SSYOHN where KAISYA = :KAISYA and TENPO = :TENPO and CD = :CD", dic)
                Return StubDB.Execute(mcnnMate, "insert into SSYOHN (KAISYA, TENPO, CD, SCD, BUMON, MAKER, KISETU, URITAX, DKIN, DKINS, UKIN, UKINS," & _
                    " ITAK, SSDATE, MIX, PBAISU, NM, KANA, HINBAN, COLOR, SSIZE, PGMID) select KAISYA, TENPO, CD, SCD, BUMON, MAKER, KISETU, URITAX," & _
                    " DKIN, DKINS, UKIN, UKINS, ITAK, SSDATE, MIX, PBAISU, NM, KANA, HINBAN, COLOR, SSIZE, PGMID from SYOHN" & _
                    " where KAISYA = :KAISYA and TENPO = :TENPO and CD = :CD", dic) = 1
            Catch ex As Exception
                mobjcommDB.psbログ出力ERR("Fnc送信商品ファイル処理", ex.Message, ex)
                Return False
            End Try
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

        ' mintKaisya・mintTenpo・mlngCd の商品を消す（無くてもよい）
        Public Function fnc商品_削除() As Boolean
            Try
                StubDB.Execute(mcnnMate, "delete from SYOHN where KAISYA = :KAISYA and TENPO = :TENPO and CD = :CD", _
                    New Dictionary(Of String, Object) From {{"KAISYA", mintKaisya}, {"TENPO", mintTenpo}, {"CD", mlngCd}})
            Catch ex As Exception
                mobjcommDB.psbログ出力ERR("fnc商品_削除", ex.Message, ex)
                Return False
            End Try
            Return True
        End Function

        ' 要素 0 の商品（会社・店舗・CD）の、mbln有効 の項目と端末・PGMID を書き換える
        Public Function fnc商品_変更() As Boolean
            Dim lstSet As New List(Of String) From {"TNMTNO = :TNMTNO", "PGMID = :PGMID"}
            For i As Integer = 0 To mstrItems.Length - 1
                If mbln有効(i) AndAlso Not lstSet.Contains(mstrItems(i) & " = :" & mstrItems(i)) Then lstSet.Add(mstrItems(i) & " = :" & mstrItems(i))
            Next
            Try
                Return StubDB.Execute(mcnnMate, "update SYOHN set " & String.Join(", ", lstSet) & _
                                      " where KAISYA = :KAISYA and TENPO = :TENPO and CD = :CD", mudtSYOHN(0)) = 1
            Catch ex As Exception
                mobjcommDB.psbログ出力ERR("fnc商品_変更", ex.Message, ex)
                Return False
            End Try
        End Function

        ' 要素 0 の商品を登録する
        Public Function fnc商品_新規() As Boolean
            Try
                StubDB.Insert(mcnnMate, "SYOHN", mudtSYOHN(0))
            Catch ex As Exception
                mobjcommDB.psbログ出力ERR("fnc商品_新規", ex.Message, ex)
                Return False
            End Try
            Return True
        End Function

        Public Sub sub商品_Clear_All()
            mudtSYOHN = New Data(0) {}
        End Sub
    End Class
End Namespace
