' Handles a fixed-width data file of terminal records: builds one output line from field values,
' checks the numeric and date fields of a row, marks processed records in place, detects the
' file's layout by line length, and rewrites a file into the other layout. Field positions come
' from the HtFldNum enumeration and record width from gintDataKeta. fncReWriteFlg_C works on the
' file already open as gintFileNum at positions listed by the caller, while the format routines
' open and close their own file numbers.
Option Strict Off
Option Explicit On
Module modToDB

    Public gint書込失敗件数 As Integer = 0
    Public glngNowRecNum As Long = 0
    ''' <summary>
    ''' File number of the data file opened elsewhere; fncReWriteFlg_C reads and writes through it.
    ''' </summary>
    Public gintFileNum As Integer = 0

    Public Function fncMake1Line(ByVal strRowData() As String) As String
        Dim strNowRow As String

        '１行の文字列作成
        strNowRow = strRowData(HtFldNum.区分) & strRowData(HtFldNum.店番) & strRowData(HtFldNum.号機) _
                        & strRowData(HtFldNum.汎用) & strRowData(HtFldNum.商品) & strRowData(HtFldNum.数量) _
                        & strRowData(HtFldNum.日付) & strRowData(HtFldNum.時刻) & strRowData(HtFldNum.担当) _
                        & strRowData(HtFldNum.仕入) & strRowData(HtFldNum.帳合) & strRowData(HtFldNum.原価) _
                        & strRowData(HtFldNum.売価) & strRowData(HtFldNum.部門FLG) _
                        & vbCrLf

        Return strNowRow
    End Function
    ''' <summary>
    ''' 数値変換チェック
    ''' </summary>
    ''' <param name="strRowData"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function fncCheckNumeric(ByVal strRowData() As String) As String
        Dim strMoji As String

        strMoji = ""

        ' Checks run in field order and stop at the first failure because each one needs strMoji
        ' still empty; the message names the field and quotes its raw value. An empty return means
        ' every check passed.
        If strMoji = "" AndAlso Not IsNumeric(strRowData(HtFldNum.区分)) Then strMoji = "区分コードが数値でない " & strRowData(HtFldNum.区分)

        If strMoji = "" AndAlso Not IsNumeric(strRowData(HtFldNum.店番)) Then strMoji = "店番コードが数値でない " & strRowData(HtFldNum.店番)

        If strMoji = "" AndAlso Not IsNumeric(strRowData(HtFldNum.号機)) Then strMoji = "号機番号が数値でない " & strRowData(HtFldNum.号機)

        If strMoji = "" AndAlso Not IsNumeric(strRowData(HtFldNum.汎用)) Then strMoji = "汎用コードが数値でない " & strRowData(HtFldNum.汎用)

        If strMoji = "" AndAlso Not IsNumeric(strRowData(HtFldNum.商品)) Then strMoji = "商品コードが数値でない " & strRowData(HtFldNum.商品)

        If strMoji = "" AndAlso Not IsNumeric(strRowData(HtFldNum.数量)) Then strMoji = "数量が数値でない " & strRowData(HtFldNum.数量)

        ' The date field is read as yyMMdd: slashes are inserted and "20" prefixed, giving
        ' 20yy/MM/dd. A date field shorter than 4 characters makes Insert throw.
        Dim strWork As String = "20" & strRowData(HtFldNum.日付).Insert(2, "/").Insert(5, "/")
        If strMoji = "" AndAlso Not IsDate(strWork) Then strMoji = "日付の値が不正 " & strRowData(HtFldNum.日付)

        If strMoji = "" AndAlso Not IsNumeric(strRowData(HtFldNum.時刻)) Then strMoji = "時刻が数値でない " & strRowData(HtFldNum.時刻)

        If strMoji = "" AndAlso Not IsNumeric(strRowData(HtFldNum.担当)) Then strMoji = "担当者コードが数値でない " & strRowData(HtFldNum.担当)

        ' A supplier field that is all spaces or empty is accepted without the numeric test.
        If strMoji = "" AndAlso Not strRowData(HtFldNum.仕入) = Space(strRowData(HtFldNum.仕入).Length) Then
            If Not IsNumeric(strRowData(HtFldNum.仕入)) Then strMoji = "仕入先コードが数値でない " & strRowData(HtFldNum.仕入)
        End If

        Return strMoji
    End Function

    ''' <summary>
    ''' 出力行を更新
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>20080903 1行単位へ変更対応</remarks>
    Public Function fncReWriteFlg_C(ByVal lstRecNum As List(Of Long)) As Integer

        Try
            Dim CharNewFlg As String
            Dim pos As Long

            For Each pos In lstRecNum
                'フラグを更新
                CharNewFlg = Space(gintDataKeta + 3)
                FileGet(gintFileNum, CharNewFlg, pos, True)
                Seek(gintFileNum, pos)
                ' Only the first character becomes "C"; the rest of the record is written back
                ' unchanged at the same position.
                Mid(CharNewFlg, 1, 1) = "C"
                FilePut(gintFileNum, CharNewFlg, pos, True)
            Next
        Catch ex As Exception
            Write_Log("ReWriteFlg_C", "ＤＢ書込み成功行のﾌﾗｸﾞ更新ｴﾗｰ : " & ex.Message)
            Return -1
        End Try
        Return 0

    End Function 'fncReWriteFlg_C

    ''' <summary>
    ''' フォーマットチェック：２分岐　1=新,0=旧,-1=判定不能
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function fncCheckFileFormat(ByVal strFileName_S As String) As Integer
        Dim intRtn As Integer = 0
        Dim intFileNum As Integer = FreeFile()

        FileOpen(intFileNum, strFileName_S, OpenMode.Input)
        While EOF(intFileNum) = False
            ' Lines of gintDataKeta + 1 characters leave the result unchanged, a line of exactly
            ' gintDataKeta sets it to 1, and any other length returns -1 at once. An empty file,
            ' or one whose lines are all gintDataKeta + 1 long, gives 0.
            Select Case LineInput(intFileNum).Length
                Case gintDataKeta + 1
                Case gintDataKeta
                    intRtn = 1
                Case Else
                    intRtn = -1
                    Exit While
            End Select
        End While
        FileClose(intFileNum)
        Return intRtn
    End Function 'fncCheckFileFormat
    ''' <summary>
    ''' フォーマット変換：
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub subReMakeToNewFormat(ByVal blnMode As Boolean, ByVal strFileName_S As String)
        Dim intOut As Integer
        Dim intIn As Integer
        Dim strData As String
        Dim strBackFILENAME As String = Application.StartupPath & "\Handy\Temp.HTALL"
        ' The temporary file is deleted first because it is opened in Append mode below; a
        ' leftover file would otherwise be extended.
        If My.Computer.FileSystem.FileExists(strBackFILENAME) Then My.Computer.FileSystem.DeleteFile(strBackFILENAME)
        '
        intIn = FreeFile()
        FileOpen(intIn, strFileName_S, OpenMode.Input)

        intOut = FreeFile()
        FileOpen(intOut, strBackFILENAME, OpenMode.Append)
        While EOF(intIn) = False
            strData = LineInput(intIn)
            ' With blnMode True, lines starting with a digit get an "A" prefix and others are
            ' copied unchanged; with False, only lines starting with "A" or "B" are kept. An empty
            ' line makes Substring(0, 1) throw.
            If blnMode Then
                If IsNumeric(strData.Substring(0, 1)) Then
                    PrintLine(intOut, "A" & strData)
                Else
                    PrintLine(intOut, strData)
                End If
            Else
                If strData.Substring(0, 1) = "A" Or strData.Substring(0, 1) = "B" Then PrintLine(intOut, strData)
            End If
        End While
        FileClose(intIn)
        FileClose(intOut)
        '
        subMoveToBackDir(strFileName_S)
        If My.Computer.FileSystem.GetFileInfo(strBackFILENAME).Length > 0 Then
            ' RenameFile takes a bare file name, so HtALL.dat ends up in the same Handy folder as
            ' the temp file.
            My.Computer.FileSystem.RenameFile(strBackFILENAME, "HtALL.dat")
        End If

    End Sub 'subReMakeToNewFormat
End Module
