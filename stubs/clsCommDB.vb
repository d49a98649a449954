' スタブ：メーカーの clsCommDB ライブラリ（共通処理）の代わり。
' 共通設定ファイル <プログラムフォルダー>\INI\共通設定.xml を読み、その Xmlオラクル（接続文字列）で DB を開く。
Imports System.IO
Imports System.Xml.Serialization
Imports System.Data.OracleClient

Namespace clsCommDB

    Public Class XmlIni
        Public Xml会社 As String = "1"
        Public Xml店舗 As String = "0"
        Public Xml名称 As String = ""
        Public Xml端末 As String = "0"
        Public Xml端末名称 As String = ""
        Public Xml担当者 As String = "0"
        Public Xml複数起動 As String = "0"
        Public Xmlオラクル As String = ""
        Public XmlCSV_READ_PATH As String = ""
        Public XmlCSV_READ_PATHLast As String = ""
        Public XmlCSV_READ_Last As String = "0"
        Public XmlCSV_WRITE_PATH As String = ""
        Public XmlCSV_WRITE_PATHLast As String = ""
        Public XmlCSV_WRITE_Last As String = "0"
        Public XmlEXCEL_PATH As String = ""
        Public XmlPDF_PATH As String = ""
        Public XmlLOG_PATH As String = ""
        Public XmlLOG As String = "1"
        Public Xml端末Level As String = "0"
        Public Xml担当Level As String = "0"
        Public XmlメンテMode As String = "0"
        Public Xml実行チェック As String = "False"
        Public XmlSuperPassWord As String = "0"
        Public XmlPrintNo As String = "0"
        Public Xml検索 As String = "0"
        Public Xml処理店舗 As String = "0"
        Public Xml週開始曜日 As String = "0"
        Public Xmlプリンター As String = ""
        Public Xml合計検証 As String = "0"
        Public Xml複数実行 As String = "0"
        Public Xml履歴実行 As String = "0"
        Public XmlMATE As String = "1"
        Public Xml発仕分配 As String = "0"
        Public Xml伝票変更Pass As String = "0"
        Public Xml伝票削除Pass As String = "0"
        Public Xml下代表示 As String = "0"
    End Class

    Public Class mclsCommDB
        Public Const C_FILE_INI As String = "\INI\共通設定.xml"

        Public Xml初期設定 As New XmlIni
        Public mblnMsgBox禁止 As Boolean
        Public mcnnMate As OracleConnection
        Public mintLabelSEQ_999 As Integer
        Public mintSYSDATE As Integer
        Public mintSYSDATE_Time As Integer
        Public mstrPATH As String = ""

        ' 共通設定ファイルを読む。読めなければ False
        Public Function pfc共通開始(ByVal blnLog As Boolean) As Boolean
            Try
                Using sr As New StreamReader(mstrPATH & C_FILE_INI)
                    Xml初期設定 = CType(New XmlSerializer(GetType(XmlIni)).Deserialize(sr), XmlIni)
                End Using
            Catch ex As Exception
                Return False
            End Try
            If blnLog Then psbログ出力("共通開始")
            Return True
        End Function

        Public Function pfcDBOpen() As Boolean
            Try
                mcnnMate = New OracleConnection(Xml初期設定.Xmlオラクル)
                mcnnMate.Open()
            Catch ex As Exception
                psbログ出力ERR("pfcDBOpen", "", ex)
                Return False
            End Try
            Return True
        End Function

        ' DB の日時を mintSYSDATE（yyyyMMdd）と mintSYSDATE_Time（HHmmss）へ
        Public Function pfcGetSysdate() As Boolean
            Dim dtb As DataTable = StubDB.Fill(mcnnMate, "select to_char(localtimestamp, 'YYYYMMDD') as D, to_char(localtimestamp, 'HH24MISS') as T")
            mintSYSDATE = CInt(dtb.Rows(0)("D"))
            mintSYSDATE_Time = CInt(dtb.Rows(0)("T"))
            Return True
        End Function

        ' ラベル番号（999）を１つ進めて mintLabelSEQ_999 へ
        Public Function pfcGetLabelSEQ_999() As Boolean
            mintLabelSEQ_999 = CInt(StubDB.Fill(mcnnMate, "select nextval('LABELSEQ_999')").Rows(0)(0))
            Return True
        End Function

        Public Sub psbログ出力ERR(ByVal strPGMID As String, ByVal strMsg As String, ByVal ex As Exception)
            psbログ出力("ERR " & strPGMID & " " & strMsg & If(ex Is Nothing, "", " " & ex.Message))
        End Sub

        Public Sub psb共通終了()
            psbログ出力("共通終了")
        End Sub

        ' ログフォルダーの yyyyMMdd_COMMON.LOG に１行足す
        Private Sub psbログ出力(ByVal strMsg As String)
            If Xml初期設定.XmlLOG_PATH = "" OrElse Not Directory.Exists(Xml初期設定.XmlLOG_PATH) Then Exit Sub
            Try
                File.AppendAllText(Path.Combine(Xml初期設定.XmlLOG_PATH, Today.ToString("yyyyMMdd") & "_COMMON.LOG"), _
                                   Now.ToString("yyyy/MM/dd HH:mm:ss ") & strMsg & vbCrLf)
            Catch ex As IOException
            End Try
        End Sub
    End Class
End Namespace
