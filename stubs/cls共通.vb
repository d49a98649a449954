' スタブ：メーカーの cls共通 ライブラリの代わり（列は PostgreSQL の表）
Namespace cls共通

    Public Class mclsTAX
        Public mdecTAXInData As Decimal
        Public mdecTAXOutData As Decimal
        Public mintInKeta As Integer
        Public mintInType As Integer
        Public mintTAX As Integer
        Public Sub subTAXIN()
            Throw New NotImplementedException()
        End Sub

        Public Sub subTAXOut()
            Throw New NotImplementedException()
        End Sub
    End Class
    Public Class mcls4Out5in
        Public mdecInData As Decimal
        Public mdecOutData As Decimal
        Public mintInKETA As Integer
        Public mintInType As Integer
        Public Sub sub4Out5In()
            Throw New NotImplementedException()
        End Sub
    End Class
    Public Class mClsＪＡＮ管理
        Public mlngInJAN As Long
        Public mlngOutJAN As Long
        Public Function fncＪＡＮ_Chk_Add() As Boolean
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
