' スタブ：メーカーの clsKMF ライブラリ（顧客マスター KMF、レジへの送信待ち SKMF）の代わり
Namespace clsKMF

    Public Class mclsKMF
        Public mcnnMate As System.Data.OracleClient.OracleConnection
        Public mintKaisya As Integer
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mudtKMF As Data() = New Data(0) {}
        Public Structure Data
            Public mintKAISYA As Integer
            Public mintMARR As Integer
            Public mintNYUKAI As Integer
            Public mintPOINT As Integer
            Public mintTENPO As Integer
            Public mintTNMTNO As Integer
            Public mlngCCD As Long
            Public mlngCD As Long
            Public mstrKANA As String
            Public mstrNM As String
            Public mstrPGMID As String
        End Structure
        ' 要素 0 の会社・顧客コードの顧客をレジへの送信待ち（SKMF）に積む（同じ顧客の待ちは積み直す）。
        ' 呼ばれるのは intMode 1（登録・変更）だけ
        Public Function Fnc送信顧客ファイル処理(ByVal intMode As Integer) As Boolean
            Dim dic As New Dictionary(Of String, Object) From {{"KAISYA", mudtKMF(0).mintKAISYA}, {"CD", mudtKMF(0).mlngCD}}
            Try
                StubDB.Execute(mcnnMate, "delete from SKMF where KAISYA = :KAISYA and CD = :CD", dic)
                Return StubDB.Execute(mcnnMate, "insert into SKMF (KAISYA, CD, TENPO, NYUKAI, POINT, KANA, NM, PGMID)" & _
                    " select KAISYA, CD, TENPO, NYUKAI, POINT, KANA, NM, PGMID from KMF where KAISYA = :KAISYA and CD = :CD", dic) = 1
            Catch ex As Exception
                mobjcommDB.psbログ出力ERR("Fnc送信顧客ファイル処理", ex.Message, ex)
                Return False
            End Try
        End Function

        ' 会社 mintKaisya・カード番号 lngCCD の顧客を mudtKMF(0) へ
        Public Function fncGetByCCD(ByVal lngCCD As Long) As Boolean
            sub顧客_Clear_All()
            mudtKMF(0).mintKAISYA = mintKaisya
            mudtKMF(0).mlngCCD = lngCCD
            Return fnc顧客_get2()
        End Function

        ' 要素 0 の会社・カード番号（CCD）で読む
        Public Function fnc顧客_get2() As Boolean
            Return StubDB.GetRow(mcnnMate, "select * from KMF where KAISYA = :KAISYA and CCD = :CCD order by CD", mudtKMF(0))
        End Function

        ' 要素 0 の顧客を登録する
        Public Function fnc顧客_新規() As Boolean
            Try
                StubDB.Insert(mcnnMate, "KMF", mudtKMF(0))
            Catch ex As Exception
                mobjcommDB.psbログ出力ERR("fnc顧客_新規", ex.Message, ex)
                Return False
            End Try
            Return True
        End Function

        Public Sub sub顧客_Clear_All()
            mudtKMF = New Data(0) {}
        End Sub
    End Class
End Namespace
