' スタブ：メーカーの cls共通 ライブラリ（税計算・端数処理・JAN 管理）の代わり
Namespace cls共通

    Public Class mclsTAX
        Public mdecTAXInData As Decimal
        Public mdecTAXOutData As Decimal
        Public mintInKeta As Integer
        Public mintInType As Integer
        Public mintTAX As Integer
        ' 税抜額 mdecTAXOutData から税込額 mdecTAXInData を（税率 mintTAX ％、端数 mintInType、桁 mintInKeta）
        Public Sub subTAXIN()
            mdecTAXInData = mcls4Out5in.fncRound(mdecTAXOutData * (100 + mintTAX) / 100, mintInKeta, mintInType)
        End Sub

        ' 税込額 mdecTAXInData から税抜額 mdecTAXOutData を
        Public Sub subTAXOut()
            mdecTAXOutData = mcls4Out5in.fncRound(mdecTAXInData * 100 / (100 + mintTAX), mintInKeta, mintInType)
        End Sub
    End Class
    Public Class mcls4Out5in
        Public mdecInData As Decimal
        Public mdecOutData As Decimal
        Public mintInKETA As Integer
        Public mintInType As Integer
        ' mdecInData を小数 mintInKETA 桁に丸めて mdecOutData へ（mintInType 0:四捨五入 1:切捨 2:切上）
        Public Sub sub4Out5In()
            mdecOutData = fncRound(mdecInData, mintInKETA, mintInType)
        End Sub

        Friend Shared Function fncRound(ByVal decValue As Decimal, ByVal intKeta As Integer, ByVal intType As Integer) As Decimal
            Dim decScale As Decimal = CDec(Math.Pow(10, intKeta))
            Select Case intType
                Case 1
                    Return Decimal.Truncate(decValue * decScale) / decScale
                Case 2
                    Return Math.Sign(decValue) * Decimal.Ceiling(Math.Abs(decValue) * decScale) / decScale
                Case Else
                    Return Math.Round(decValue, intKeta, MidpointRounding.AwayFromZero)
            End Select
        End Function
    End Class
    Public Class mClsＪＡＮ管理
        Public mlngInJAN As Long
        Public mlngOutJAN As Long
        ' 12 桁の mlngInJAN にチェックデジット（モジュラス 10 ウェイト 3-1）を付けて 13 桁の mlngOutJAN へ
        Public Function fncＪＡＮ_Chk_Add() As Boolean
            If mlngInJAN < 0 OrElse mlngInJAN > 999999999999 Then Return False
            Dim strJAN As String = mlngInJAN.ToString("000000000000")
            Dim intSum As Integer = 0
            For i As Integer = 0 To 11
                intSum += CInt(strJAN.Substring(i, 1)) * If(i Mod 2 = 0, 1, 3)
            Next
            mlngOutJAN = mlngInJAN * 10 + (10 - intSum Mod 10) Mod 10
            Return True
        End Function
    End Class
End Namespace
