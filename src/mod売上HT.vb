''' <summary>
''' Turns one fixed-width handy-terminal sales file into sales records, one slip at a time.
''' Syori_UriageHT reads each line and dispatches on its two-character type. The field parsers fill
''' the shared strFieldAry, which fncSetMeisaiData or subSetGoukeiData then adds to the module's
''' detail (mlstM), loose-item (mlstBara) or total (mlstT) list. These three lists are the shared
''' state: fncCheckExistsInsert receives them whenever a slip ends, which is at a closing total, a
''' 71–73 line, a slip-number change or end of file. A closing total with a subtotal discount calls
''' subReSetMeisai to spread the discount over mlstM, and afterwards the file is normally moved to
''' Data_Bak.
''' </summary>
Module mod売上HT

#Region "変数定義"
    ''' <summary>
    ''' Detail records of the slip being built. subReSetMeisai reads and rewrites this list directly
    ''' rather than through a parameter, so it must hold the same slip that subSetFieldGoukei_0
    ''' receives.
    ''' </summary>
    Private mlstM As New List(Of clsURTZ.ClsURTZ.Data_M)        '売上Meisai 単品情報用
    ''' <summary>
    ''' Loose-item records added by fncAdd売上バラ for details whose intMKUBN is 1. This list is passed
    ''' to every fncCheckExistsInsert call together with the other two lists.
    ''' </summary>
    Private mlstBara As New List(Of clsURTZ.ClsURTZ.Data_M)     '売上Meisai バラ情報用
    ''' <summary>
    ''' Total-side records for the current slip, appended through subSetGoukeiData. A closing total
    ''' alone can add up to three rows here: the last row, an optional refund row and the '0' row.
    ''' </summary>
    Private mlstT As New List(Of clsURTZ.ClsURTZ.Data_T)        '売上Goukei 用
#End Region '変数定義

#Region "ハンディ売上データ処理"
    ''' <summary>
    ''' ハンディ売上データ処理
    ''' </summary>
    ''' <param name="strFileName"></param>
    ''' <remarks></remarks>
    Public Sub Syori_UriageHT(ByVal strFileName As String)
        ' Shared field buffer with indexes 0 to 27, refilled by each parser. The total parsers
        ' write only indexes 0 to 25, so indexes 26 and 27 keep whatever the last detail line put
        ' there.
        Dim strFieldAry(27) As String               '各項目を保持する 
        Dim str1Line As String = ""                 '1レコード分
        Dim intKensu As Integer = 0                 '合計・明細 件数
        Dim intLineSize As Integer = 0              '1行の桁数
        ' Slip number (columns 9 to 12) of the most recent detail or total line. Each new line is
        ' compared with it to detect a change of slip.
        Dim str伝票番号ID As String = ""            '伝票番号ID（退避）
        ' True while a slip is open. Both detail and total lines set it, and it is cleared only
        ' after a flush. While it is False the slip-number comparison is skipped, so the first
        ' line of a slip never triggers a flush.
        Dim b合計行存在 As Boolean = False          '合計行存在 T=在り F=無し
        ' Amount from columns 78 to 86 of the latest total line. Only its sign is used, to choose
        ' between the positive-subtotal path and the closing path.
        Dim dec合計売上 As Decimal = 0              '合計部_売上計（退避）
        ' Keeps a positive total-line amount until the closing total, where it is passed to
        ' subSetFieldGoukei_0 as the subtotal discount.
        Dim dec返金額 As Decimal = 0                '返金額（退避）
        Dim sysFileInfo As IO.FileInfo              'FileInfoオブジェクト

        ' Expected length counted in Shift_JIS bytes, not characters, so each double-byte
        ' character counts as two.
        Const DATA_CHAR_PER_LINE As Integer = 113   '売上データ　１行の桁数
        Dim strFileNameFullPath As String
        Dim str_msg As String = ""
        ' Set to '0' when there is no adjustment, '1' when the positive total line has '9' at
        ' column 77, and '2' when it has '8'. It ends up in field 17 of the closing '0' row.
        Dim str小計値引区分 As String = "0"
        ' Amount returned by fncSetFieldGoukei_Last (columns 51 to 59 of the closing total). A
        ' nonzero value adds a separate refund row unless column 77 is '1'.
        Dim dec小計値引額_Last As Decimal = 0
        Dim str伝票区分 As String = ""             'データ区分
        Dim i As Integer = 0

        sysFileInfo = My.Computer.FileSystem.GetFileInfo(strFileName)
        ' Despite its name this holds only the parent folder name plus the file name: a file a.txt
        ' in a folder In gives In\a.txt. It labels every log message and is passed to every insert
        ' call.
        strFileNameFullPath = sysFileInfo.Directory.Name & "\" & sysFileInfo.Name

        frmMT0103B.lblUriResult.Text = "ハンディー売上データ処理開始・・・" & vbCrLf & strFileName

        ' The lists are module-level and survive between calls, so they are emptied before a new
        ' file is read.
        mlstM.Clear()
        mlstBara.Clear()
        mlstT.Clear()

        Try
            'ファイルを開く
            Dim fs As IO.Stream = New IO.FileStream(strFileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None)
            ' Disposing the reader also closes the FileStream. FileShare.None makes the open fail
            ' while another process holds the file, and that failure lands in the Catch below.
            Using sr As New IO.StreamReader(fs, System.Text.Encoding.Default)
                Do While sr.Peek() <> -1
                    str1Line = sr.ReadLine                                 '1行読込み
                    ' Example: 113 single-byte characters give 113 bytes and pass. 112 single-byte
                    ' characters plus one double-byte character give 114 bytes, so that line is
                    ' only logged and skipped.
                    intLineSize = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(str1Line)  '2バイト文字対応
                    '-------------------------------------------
                    '桁数チェック
                    If intLineSize <> DATA_CHAR_PER_LINE Then
                        '１行の桁数が正しくない場合、エラー表示　　
                        str_msg = String.Concat("■異常売上ﾃﾞｰﾀ。１行の桁数が不正、", "  桁数=", intLineSize.ToString, "  ﾌｧｲﾙ名=", strFileNameFullPath)
                        ' A wrong-length line is skipped without closing or changing the open
                        ' slip. The label shows only the latest message.
                        Write_Log("Syori_UriageHT", str_msg)
                        frmMT0103B.lblUriResult.Text = str_msg
                    Else
                        '-------------------------------------------
                        'データ区分チェック（1・2桁目が'71','72','73'のとき）
                        str伝票区分 = str1Line.Substring(0, 2)
                        ' Cash preparation/collection lines (types 71, 72, 73) form a record set
                        ' of their own. The row goes into mlstT, the insert runs, and all slip
                        ' state is then reset.
                        If str伝票区分 = "71" Or str伝票区分 = "72" Or str伝票区分 = "73" Then
                            subSetFieldGoukei_準備回収最終(str1Line, strFieldAry)         '準備回収最終 Field-Set
                            '合計配列データを格納
                            subSetGoukeiData(strFieldAry, mlstT)
                            '売上データ登録
                            mlstM.Clear()
                            ' Emptying both detail lists before the insert means only mlstT rows
                            ' reach it from this branch.
                            mlstBara.Clear()                    'バラ情報も初期化する！
                            fncCheckExistsInsert(strFileNameFullPath, mlstM, mlstBara, mlstT)

                            ' Closes the slip, so the next line starts fresh without a slip-number
                            ' comparison.
                            b合計行存在 = False : dec返金額 = 0 : dec合計売上 = 0 : str小計値引区分 = "0"
                        End If

                        '-------------------------------------------
                        'データ区分チェック（1・2桁目が'60'のとき）
                        '伝票区分をチェックし、明細処理をおこなう
                        If str伝票区分 = C_URIAGE_MEISAI Then
                            ' The parser's return value (the amount for price type '2') is not
                            ' used here; only the filled strFieldAry matters.
                            fncSetFieldMeisai(str1Line, strFieldAry)             '明細用 Field-Set
                            ' A detail with a different slip number means the previous slip ended
                            ' without a closing total. That slip is logged and flushed, and this
                            ' detail then starts the new slip.
                            If b合計行存在 = False OrElse strFieldAry(7) = str伝票番号ID Then
                                '何もしない
                            Else
                                str_msg = String.Concat("■異常売上ﾃﾞｰﾀ。合計行なしで異なる伝票番号の明細行となる、", "  伝票番号=", str伝票番号ID, "  ﾌｧｲﾙ名=", strFileNameFullPath)
                                Write_Log("Syori_UriageHT", str_msg)
                                frmMT0103B.lblUriResult.Text = str_msg

                                '売上データ登録
                                fncCheckExistsInsert(strFileNameFullPath, mlstM, mlstBara, mlstT)
                            End If

                            str伝票番号ID = strFieldAry(7) '伝票番号を退避
                            b合計行存在 = True
                            '配列データを明細リストにセット
                            If fncSetMeisaiData(strFieldAry, mlstM) Then
                                ' The last element is taken to be the record just added for this
                                ' line. A record with intMKUBN 1 also needs a loose-item entry,
                                ' looked up with the store code from field 2.
                                If mlstM(mlstM.Count - 1).intMKUBN = 1 Then '単品の時、
                                    ' CInt on the store code throws for non-numeric text, which
                                    ' ends processing of the whole file through the Catch. A
                                    ' negative result is only logged.
                                    If fncAdd売上バラ(mlstM(mlstM.Count - 1), mlstBara, CInt(strFieldAry(2))) < 0 Then
                                        str_msg = String.Concat("■異常売上ﾃﾞｰﾀ。バラ商品情報", " 無し。", "  JAN=", strFieldAry(12), "  部門番号=", strFieldAry(10), "  伝票番号=", str伝票番号ID, "  ﾌｧｲﾙ名=", strFileNameFullPath)
                                        Write_Log("Syori_UriageHT", str_msg)
                                        frmMT0103B.lblUriResult.Text = str_msg
                                    End If
                                End If
                            Else
                                ' Processing continues with the next line, and the slip stays
                                ' open.
                                str_msg = String.Concat("■異常売上ﾃﾞｰﾀ。商品ｺｰﾄﾞ 又は 部門ｺｰﾄﾞ", " 無し。", "  JAN=", strFieldAry(12), "  部門番号=", strFieldAry(10), "  伝票番号=", str伝票番号ID, "  ﾌｧｲﾙ名=", strFileNameFullPath)
                                Write_Log("Syori_UriageHT", str_msg)
                                frmMT0103B.lblUriResult.Text = str_msg
                            End If
                            ' Every detail clears the subtotal state, so a subtotal discount
                            ' applies only when its total line comes after the slip's last detail.
                            dec合計売上 = 0                                                                          ' 初期化
                            dec返金額 = 0                                                                            ' 初期化
                            str小計値引区分 = "0"                                                                    ' 初期化
                        End If

                        '-------------------------------------------
                        'データ区分チェック（1・2桁目が'61'のとき）
                        If str伝票区分 = C_URIAGE_GOUKEI Then
                            '合計部の処理
                            If b合計行存在 = False OrElse str1Line.Substring(9, 4) = str伝票番号ID Then      '合計部伝票番号と明細部伝票番号のチェック
                                '何もしない
                            Else
                                ' A total line for a different slip flushes the pending slip
                                ' first. The discount state is also reset here because this total
                                ' line belongs to the next slip.
                                str_msg = String.Concat("■異常売上ﾃﾞｰﾀ。異なる伝票番号の合計行となる、", "  伝票番号=", str伝票番号ID, "  ﾌｧｲﾙ名=", strFileNameFullPath)
                                Write_Log("Syori_UriageHT", str_msg)
                                frmMT0103B.lblUriResult.Text = str_msg

                                '売上データ登録
                                fncCheckExistsInsert(strFileNameFullPath, mlstM, mlstBara, mlstT)

                                dec合計売上 = 0                                                                         ' 初期化
                                dec返金額 = 0                                                                           ' 初期化
                                str小計値引区分 = "0"                                                                   ' 初期化
                            End If

                            '伝票番号を退避
                            str伝票番号ID = str1Line.Substring(9, 4)
                            b合計行存在 = True
                            ' Columns 78 to 86 decide the path. A positive amount marks an
                            ' intermediate subtotal line that only records the discount amount and
                            ' kind. Zero or negative marks a closing or plain total line that adds
                            ' rows to mlstT.
                            dec合計売上 = CDec(str1Line.Substring(78, 9))
                            If 0 < dec合計売上 Then
                                '返金以外の時
                                dec返金額 = dec合計売上
                                ' Any other value at column 77 leaves the kind as it was, which is
                                ' '0' after a detail.
                                If str1Line.Substring(77, 1) = "9" Then
                                    '値引き処理
                                    str小計値引区分 = "1"
                                ElseIf str1Line.Substring(77, 1) = "8" Then
                                    '割増処理
                                    str小計値引区分 = "2"
                                End If
                            Else
                                ' Column 103 = '1' marks the slip's closing total, which adds
                                ' rows, flushes the slip and clears all slip state. Any other
                                ' value adds one plain row and keeps the slip open.
                                If str1Line.Substring(103, 1) = "1" Then
                                    '返金の時
                                    dec小計値引額_Last = fncSetFieldGoukei_Last(str1Line, strFieldAry)
                                    '合計配列データを格納
                                    subSetGoukeiData(strFieldAry, mlstT)

                                    ' Example: columns 51 to 59 hold 300 and column 77 is '0'.
                                    ' fncSetFieldGoukei_Last then left field 14 at 0, so a refund
                                    ' row with -300 is added here. With column 77 '1' the 300 was
                                    ' already placed in field 14 and no refund row follows.
                                    If dec小計値引額_Last <> 0 And str1Line.Substring(77, 1) <> "1" Then
                                        subSetFieldGoukei_返金(str1Line, strFieldAry)
                                        '合計配列データを格納
                                        subSetGoukeiData(strFieldAry, mlstT)
                                    End If

                                    '返金処理(返品区分'0'固定処理)
                                    subSetFieldGoukei_0(str1Line, strFieldAry, mlstM, dec返金額, str小計値引区分)
                                    '合計配列データを格納
                                    subSetGoukeiData(strFieldAry, mlstT)

                                    '売上データ登録
                                    fncCheckExistsInsert(strFileNameFullPath, mlstM, mlstBara, mlstT)

                                    ' Resetting here keeps a later line from comparing against the
                                    ' finished slip's number.
                                    b合計行存在 = False : dec返金額 = 0 : dec合計売上 = 0 : str小計値引区分 = "0"
                                Else
                                    ' Plain total row; the slip stays open for further lines.
                                    subSetFieldGoukei_T(str1Line, strFieldAry)
                                    '合計配列データを格納
                                    subSetGoukeiData(strFieldAry, mlstT)
                                End If
                            End If
                        End If
                    End If
                Loop
            End Using
            'ファイルをバックアップフォルダへ移動
            subMoveToBackDir(strFileName)
        Catch ex As System.Exception
            ' Any exception from parsing (CDec or CInt on non-numeric columns, a Substring past
            ' the line end) or from the inserts ends the whole file here. Lines after the failing
            ' one are not read.
            str_msg = String.Concat("■売上処理 異常。", "  ﾌｧｲﾙ名=", strFileNameFullPath, "  異常内容=", ex.Message)
            Write_Log("Syori_UriageHT", str_msg)
            frmMT0103B.lblUriResult.Text = str_msg
            ' Not applies to the whole comparison, so the file is moved and the method exits only
            ' when the message does not begin with the in-use text. When it does, the file stays
            ' where it is and control falls through to the final flush.
            If Not ex.Message.IndexOf("別のプロセスで使用されているため") = 0 Then
                subMoveToBackDir(strFileName)
                Exit Sub
            End If
        End Try

        ' Flushes a slip still open at end of file, i.e. one whose closing total line never
        ' arrived.
        If 0 < mlstM.Count Or 0 < mlstT.Count Then
            '売上データ登録
            fncCheckExistsInsert(strFileNameFullPath, mlstM, mlstBara, mlstT)
        End If

    End Sub

    ''' <summary>
    ''' 明細部の各項目の属性に合わせて値を属性変換して取得する
    ''' </summary>
    ''' <param name="str1Line">1レコード分</param>
    ''' <param name="strFields">編集済み1レコード</param>
    ''' <remarks></remarks>
    Public Function fncSetFieldMeisai(ByVal str1Line As String, ByVal strFields() As String) As Decimal
        ' Offsets are zero-based character positions. CDec on a blank or non-numeric column
        ' throws, which aborts the file in Syori_UriageHT. Columns 55 to 63 minus columns 78 to 86
        ' serve below as the line's net amount.
        Dim dec点数 As Decimal = CDec(str1Line.Substring(55, 9))                '売上数量
        Dim dec返品数 As Decimal = CDec(str1Line.Substring(78, 9))              '返品数
        Dim dec割数 As Decimal = CDec(str1Line.Substring(50, 5))                '割数
        Dim dec値引額 As Decimal = 0                                            '値引額
        Dim int部門番号 As Integer = CInt(str1Line.Substring(46, 4))            '部門コード

        Dim dec税抜額 As Decimal = 0

        Dim dec売上計 As Decimal = 0
        Dim dec単価 As Decimal

        ' Per-unit value is the net amount divided by the count at columns 50 to 54, e.g. (1000 -
        ' 200) / 4 = 200. With a zero count it stays 0 and no division happens.
        If dec割数 <> 0 Then
            '割数が存在する時
            dec値引額 = ((CDec(str1Line.Substring(55, 9)) - CDec(str1Line.Substring(78, 9))) / dec割数)
        End If

        strFields(0) = str1Line.Substring(0, 2)                                 '伝票区分（2桁数字コード）
        ' The date at columns 66 to 71 gets '20' prefixed, giving an eight-digit YYYYMMDD.
        strFields(1) = "20" & str1Line.Substring(66, 6)                         '売上年月日（YYYYMMDD）
        strFields(2) = str1Line.Substring(2, 4)                                 '店舗コード
        strFields(3) = str1Line.Substring(6, 3)                                 'レジ番号
        strFields(4) = "1"                                                      '税区分（0=税込・1=税抜）
        strFields(5) = str1Line.Substring(30, 13)                               '商品コード（13桁）＝商品マスターのID_INPUT_CODE
        strFields(6) = "20" & str1Line.Substring(66, 6)                         '登録年月日（YYYYMMDD）
        strFields(7) = str1Line.Substring(9, 4)                                 '伝票番号
        '単品番号（一般商品の場合は0001以降 、O円プロパーは001 に設定)
        strFields(8) = str1Line.Substring(13, 4)
        strFields(9) = str1Line.Substring(72, 5)                                '部門コード
        strFields(10) = int部門番号.ToString                                    '部門番号
        strFields(11) = "1"                                                     '取引区分（0=返品・1=売上）
        strFields(12) = str1Line.Substring(17, 13)                              'JANコード
        strFields(13) = str1Line.Substring(93, 3)                               'ラインコード
        strFields(14) = "0"                                                     '値引区分（0=値引無し・1=掛率・2=値引き)
        ' Columns 64 and 65 equal to '00' select price type '2'; anything else selects '1'. This
        ' choice decides both the recalculation and the return value below.
        strFields(15) = IIf(str1Line.Substring(64, 2) = "00", "2", "1").ToString  '販売価格区分（1=プロパー・2=棚替え)

        '16項目
        strFields(16) = str1Line.Substring(50, 5)                               '掛率
        ' Int rounds toward negative infinity, so a per-unit value of -2.5 becomes -3. With the
        ' example above, fields 17 and 18 are '200' and fields 19 and 20 are '800'.
        strFields(17) = Int(dec値引額).ToString                                 '単価（１点毎）
        strFields(18) = Int(dec値引額).ToString                                 '売上単価（売上数量１点毎）
        strFields(19) = (CDec(str1Line.Substring(55, 9)) - CDec(str1Line.Substring(78, 9))).ToString                '売上額【税込】
        strFields(20) = (CDec(str1Line.Substring(55, 9)) - CDec(str1Line.Substring(78, 9))).ToString                '販売額【税込】

        ' The flag comes from column 77 only when columns 78 to 86 are nonzero; otherwise it is
        ' forced to '0'.
        If CDec(str1Line.Substring(78, 9)) = 0 Then
            strFields(21) = "0"                                                 '返品区分（0=売上・1=返品・2=交換・3=部分返品)
        Else
            strFields(21) = str1Line.Substring(77, 1)                           '返品区分（0=売上・1=返品・2=交換・3=部分返品)
        End If

        strFields(22) = str1Line.Substring(78, 9)                               '値引額
        strFields(23) = str1Line.Substring(78, 9)                               '返品数

        strFields(24) = "0"                                                     '交換数
        ' Example: flag '3' with 5 in columns 78 to 86 sets field 25 to that raw nine-character
        ' text. Any other flag gives '0'.
        If strFields(21) = "3" Then                                             '部分返品の場合のみ、返品数が入る
            strFields(25) = strFields(23)                                       '部分返品数
        Else
            strFields(25) = "0"                                                 '部分返品数
        End If

        strFields(26) = str1Line.Substring(43, 3)                               '行番号（単品番号 001〜）
        strFields(27) = str1Line.Substring(87, 6)                               '予約番号（通常はすべて000000)

        ' For price type '1' only fields 19 and 17 are replaced, and fields 18 and 20 keep the
        ' values set above. Field 19 gets fncGet税抜額 of the net amount, and field 17 gets that
        ' amount divided by the count, floored. Example: net 800 and count 4 give fncGet税抜額(800)
        ' and its quotient by 4.
        If strFields(15) = "1" Then             'プロパーの場合
            dec売上計 = fncGet税抜額(CDec(str1Line.Substring(55, 9)) - CDec(str1Line.Substring(78, 9)), gint端数処理, int部門番号)

            dec単価 = 0
            If dec割数 <> 0 Then
                dec単価 = Int(dec売上計 / dec割数)                     '割数で徐算　
            End If
            strFields(19) = dec売上計.ToString               '再セット　売上額
            strFields(17) = dec単価.ToString                        '再セット　単価（１点毎）
        End If

        ' Only price type '2' sets a return value; for type '1' the function returns the Decimal
        ' default 0.
        If strFields(15) = "2" Then     '棚替えの場合、
            '棚替え値引（値引き額）を返す
            fncSetFieldMeisai = CDec(str1Line.Substring(55, 9)) - CDec(str1Line.Substring(78, 9))         ' 値引額を返す
        End If

    End Function

    ''' <summary>
    ''' 小計値引額を明細に按分し、明細の金額項目を再セットする
    ''' </summary>
    ''' <param name="dec小計値引前_合計額"></param>
    ''' <param name="dec小計値引額"></param>
    ''' <remarks></remarks>
    Public Sub subReSetMeisai(ByVal dec小計値引前_合計額 As Decimal, ByVal dec小計値引額 As Decimal)
        ' Running total of the shares given to all but the last detail, so the last one can take
        ' the remainder.
        Dim dec小計値引額Last As Decimal = 0
        Dim dec小計値引額LastTemp As Decimal
        For intIdx As Integer = 0 To mlstM.Count - 1
            Dim recM As clsURTZ.ClsURTZ.Data_M = mlstM(intIdx)
            ' Each non-last detail gets Int(discount × its decURKES / pre-discount total), and the
            ' last gets whatever is left, so the shares add up exactly to the discount. Example:
            ' discount 100 over three details of 100 each (total 300) gives 33, 33 and 34.
            If intIdx < (mlstM.Count - 1) Then
                '値引額（金額）：小計値引額を明細売上額で按分した額
                dec小計値引額LastTemp = If(dec小計値引前_合計額 = 0, 0, Int(((dec小計値引額 * recM.decURKES) / dec小計値引前_合計額)))
                dec小計値引額Last = dec小計値引額Last + dec小計値引額LastTemp
            Else
                '最終明細は残額
                dec小計値引額LastTemp = dec小計値引額 - dec小計値引額Last
            End If
            recM.decNEBKS = recM.decNEBKS + dec小計値引額LastTemp                                           '値引額に按分額を加算
            recM.decURKES = recM.decURKES - dec小計値引額LastTemp                                           '売上額から按分額を減算
            ' Value 6 marks a detail whose only discount is the distributed subtotal share; an
            ' existing discount kind is kept.
            If recM.intNKUBN = 0 Then                                                                       '値引区分：値引がない場合、「6」とする
                recM.intNKUBN = 6
            End If
            ' Per-unit amounts are floored, and a zero decKOSU gives 0 instead of a division.
            If Not recM.decKOSU = 0 Then                                                                    '売上金額（顧客支払額）単価（売上数量１点毎）
                recM.decURKINS = Int(recM.decURKES / recM.decKOSU)
            Else
                recM.decURKINS = 0
            End If
            ' For tax-excluded records the body price is recomputed from the reduced decURKES
            ' through fncGet税抜額. Otherwise the tax-included amounts are copied unchanged.
            If recM.intTAXKUBN = 1 Then '税区分 0:税込 1:税抜
                recM.decURKEN = fncGet税抜額(recM.decURKES, gint端数処理, recM.intBUMON)                     '売上金額（本体価格）
                If Not recM.decKOSU = 0 Then
                    recM.decURKIN = Int(recM.decURKEN / recM.decKOSU)                                       '売上単価（１点毎）
                Else
                    recM.decURKIN = 0
                End If
            Else
                recM.decURKEN = recM.decURKES
                recM.decURKIN = recM.decURKINS
            End If
            ' Computed from the body price just recalculated, so it reflects the subtotal share as
            ' well as the line's own discount.
            recM.decNEBK = recM.decUKEI - recM.decURKEN                                                     '値引額合計額（本体価格）
            recM.decSKEIANBN = dec小計値引額LastTemp                                                        '値引額（小計値引按分額）
            ' Writing the record back stores the changes. If Data_M is a structure, recM is a
            ' copy, and edits to it alone would not reach the list.
            mlstM(intIdx) = recM
        Next
    End Sub

    ''' <summary>
    ''' 合計部の各項目の属性に合わせて値を属性変換して取得する（T)
    ''' </summary>
    ''' <param name="str1Line">1レコードの全データ文字</param>
    ''' <param name="strFields">レコードをセットする配列</param>
    ''' <remarks></remarks>
    Public Sub subSetFieldGoukei_T(ByVal str1Line As String, ByVal strFields() As String)
        ' Fills a plain total row: fixed columns are copied as text, field 13 comes from columns
        ' 42 to 50, and fields 14 to 25 are zero.
        strFields(0) = str1Line.Substring(0, 2)                                 '伝票区分（2桁数字コード）
        strFields(1) = "20" & str1Line.Substring(60, 6)                         '登録年月日（YYYYMMDD）
        strFields(2) = str1Line.Substring(2, 4)                                 '店舗コード
        strFields(3) = str1Line.Substring(6, 3)                                 'レジ番号
        strFields(4) = "1"                                                      '税区分（0=税込・1=税抜）
        strFields(5) = str1Line.Substring(87, 13)                               '精算額（実際の売上額）
        strFields(6) = "20" & str1Line.Substring(60, 6)                         '登録年月日（YYYYMMDD）
        strFields(7) = str1Line.Substring(9, 4)                                 '伝票番号
        strFields(8) = str1Line.Substring(13, 4)                                '単品番号
        strFields(9) = str1Line.Substring(72, 5)                                '部門コード
        ' Field 10 keeps the raw three-character text from columns 100 to 102, unlike the detail
        ' parser, which stores the parsed number without leading zeros.
        strFields(10) = str1Line.Substring(100, 3)                              '部門番号
        strFields(11) = str1Line.Substring(66, 6)                               '登録日
        strFields(12) = str1Line.Substring(77, 1)                               '返品区分（0=売上・1=返品・2=交換・3=部分返品)
        strFields(13) = str1Line.Substring(42, 9)                               '返品額

        strFields(14) = "0"                                                     '購入数
        strFields(15) = "0"                                                     '返品数
        strFields(16) = "0"                                                     '交換数
        strFields(17) = "0"                                                     '値引区分（0=値引無し・1=値引有り）
        strFields(18) = "0"                                                     '値引額
        strFields(19) = "0"                                                     '交換金額
        strFields(20) = "0"                                                     '小計額
        strFields(21) = "0"                                                     '返品額
        strFields(22) = "0"                                                     '釣り銭額
        strFields(23) = "0"                                                     '預かり金額
        strFields(24) = "0"                                                     '一括値引額
        strFields(25) = "0"                                                     '返品額
    End Sub

    ''' <summary>
    ''' 合計部の各項目の属性に合わせて値を属性変換して取得する（T)
    ''' </summary>
    ''' <param name="str1Line">1レコードの全データ文字</param>
    ''' <param name="strFields">レコードをセットする配列</param>
    ''' <remarks></remarks>
    Public Function fncSetFieldGoukei_Last(ByVal str1Line As String, ByVal strFields() As String) As Decimal
        ' Both amounts are parsed first, so non-numeric text in columns 42 to 59 throws before any
        ' field is written.
        Dim dec小計額 As Decimal = CDec(str1Line.Substring(42, 9))              '小計額（値引き額を引いた値）
        Dim dec値引査定額 As Decimal = CDec(str1Line.Substring(51, 9))          '値引額
        strFields(0) = str1Line.Substring(0, 2)                                 '伝票区分（2桁数字コード）
        strFields(1) = "20" & str1Line.Substring(60, 6)                         '登録年月日（YYYYMMDD）
        strFields(2) = str1Line.Substring(2, 4)                                 '店舗コード
        strFields(3) = str1Line.Substring(6, 3)                                 'レジ番号
        strFields(4) = "1"                                                      '税区分（0=税込・1=税抜）
        strFields(5) = str1Line.Substring(87, 13)                               '精算額（実際の売上額）
        strFields(6) = "20" & str1Line.Substring(60, 6)                         '登録年月日（YYYYMMDD）
        strFields(7) = str1Line.Substring(9, 4)                                 '伝票番号
        strFields(8) = str1Line.Substring(13, 4)                                '単品番号
        strFields(9) = str1Line.Substring(72, 5)                                '部門コード
        strFields(10) = str1Line.Substring(100, 3)                              '部門番号
        strFields(11) = str1Line.Substring(66, 6)                               '登録日
        strFields(12) = str1Line.Substring(77, 1)                               '返品区分（0=売上・1=返品・2=交換・3=部分返品)

        ' Example: subtotal 5000, discount 300 and column 77 '1' give field 13 '4700' and field 14
        ' '300'. With any other flag, field 13 is '5000' and field 14 '0'.
        If (strFields(12) = "1") Then
            strFields(13) = (dec小計額 - dec値引査定額).ToString
            strFields(14) = dec値引査定額.ToString
        Else
            strFields(13) = dec小計額.ToString
            strFields(14) = "0"
        End If
        strFields(15) = "0"                                                     '購入数
        strFields(16) = "0"                                                     '返品数
        strFields(17) = "0"                                                     '交換数
        strFields(18) = "0"                                                     '値引区分（0=値引無し・1=値引有り）
        strFields(19) = "0"                                                     '値引額
        strFields(20) = "0"                                                     '交換金額
        strFields(21) = "0"                                                     '小計額
        strFields(22) = "0"                                                     '返品額
        strFields(23) = "0"                                                     '釣り銭額
        strFields(24) = "0"                                                     '預かり金額
        strFields(25) = "0"                                                     '一括値引額

        ' The discount is returned whatever the flag; Syori_UriageHT uses it to decide whether a
        ' separate refund row is needed.
        fncSetFieldGoukei_Last = dec値引査定額
    End Function

    ''' <summary>
    ''' 合計部の各項目の属性に合わせて値を属性変換して取得する（返金用）
    ''' </summary>
    ''' <param name="str1Line">1レコードの全データ文字</param>
    ''' <param name="strFields">レコードをセットする配列</param>
    ''' <remarks></remarks>
    Public Sub subSetFieldGoukei_返金(ByVal str1Line As String, ByVal strFields() As String)
        ' dec小計額 is parsed but only the discount amount feeds the row.
        Dim dec小計額 As Decimal = CDec(str1Line.Substring(42, 9))              '小計額（値引き額を引いた値）
        Dim dec値引査定額 As Decimal = CDec(str1Line.Substring(51, 9))          '値引額
        strFields(0) = str1Line.Substring(0, 2)                                 '伝票区分（2桁数字コード）
        strFields(1) = "20" & str1Line.Substring(60, 6)                         '登録日  
        strFields(2) = str1Line.Substring(2, 4)                                 '店舗コード
        strFields(3) = str1Line.Substring(6, 3)                                 'レジ番号
        strFields(4) = "1"                                                      '税区分（0=税込・1=税抜）
        strFields(5) = str1Line.Substring(87, 13)                               '精算額（実際の売上額）
        strFields(6) = "20" & str1Line.Substring(60, 6)                         '登録年月日（YYYYMMDD）
        strFields(7) = str1Line.Substring(9, 4)                                 '伝票番号
        strFields(8) = str1Line.Substring(13, 4)                                '単品番号
        strFields(9) = str1Line.Substring(72, 5)                                '部門コード
        strFields(10) = str1Line.Substring(100, 3)                              '部門番号
        strFields(11) = str1Line.Substring(66, 6)                               '登録日  
        ' The row is always flagged '1' and carries the discount negated in field 13, so 300
        ' becomes '-300'.
        strFields(12) = "1"                                                     '返品区分（0=売上・1=返品・2=交換・3=部分返品)
        strFields(13) = (-1 * dec値引査定額).ToString
        strFields(14) = "0"                                                     '購入数
        strFields(15) = "0"                                                     '返品数
        strFields(16) = "0"                                                     '交換数
        strFields(17) = "0"                                                     '値引区分（0=値引無し・1=値引有り）
        strFields(18) = "0"                                                     '値引額
        strFields(19) = "0"                                                     '交換金額
        strFields(20) = "0"                                                     '小計額
        strFields(21) = "0"                                                     '返品額
        strFields(22) = "0"                                                     '釣り銭額
        strFields(23) = "0"                                                     '預かり金額
        strFields(24) = "0"                                                     '一括値引額
        strFields(25) = "0"                                                     '返品額
    End Sub

    ''' <summary>
    ''' 合計部の各項目の属性に合わせて値を属性変換して取得する（'0'）
    ''' </summary>
    ''' <param name="str1Line"></param>
    ''' <param name="strFields"></param>
    ''' <param name="lstM">Meisai情報の合計 小計値引用</param>
    ''' <param name="dec小計値引額"></param>
    ''' <param name="str小計値引区分"></param>
    ''' <remarks></remarks>
    Public Sub subSetFieldGoukei_0(ByVal str1Line As String, ByVal strFields() As String, _
                                   ByVal lstM As List(Of clsURTZ.ClsURTZ.Data_M), _
                                   ByVal dec小計値引額 As Decimal, ByVal str小計値引区分 As String)
        ' Here dec小計額 comes from columns 33 to 41 and dec値引対象額 from columns 17 to 25, not the
        ' positions used by the other total parsers.
        Dim dec小計額 As Decimal = CDec(str1Line.Substring(33, 9))              '小計額（値引き額を引いた値）
        Dim dec値引対象額 As Decimal = CDec(str1Line.Substring(17, 9))          '値引額

        ' dec小計値引額 is the positive subtotal amount kept by Syori_UriageHT, or 0 when no such line
        ' followed the last detail.
        Dim dec値引査定額 As Decimal = dec小計額 - dec小計値引額                        '値引額

        Dim dec仮値引額 As Decimal = 0
        '#---------------------------------------------
        '小計値引額・小計額ともに０ではない場合
        '#---------------------------------------------
        If (dec小計値引額 <> 0) AndAlso (dec小計額 <> 0) Then
            dec仮値引額 = Int(dec小計値引額 * dec値引対象額 / dec小計額)
        End If
        Dim dec仮値引預け金額 As Decimal = dec値引対象額 - dec仮値引額

        '小計値引額（後で算出する）
        Dim dec小計値引額_仮 As Decimal = dec値引査定額 - dec仮値引預け金額

        strFields(0) = str1Line.Substring(0, 2)                                 '伝票区分（2桁数字コード）
        strFields(1) = "20" & str1Line.Substring(60, 6)                         '登録日  
        strFields(2) = str1Line.Substring(2, 4)                                 '店舗コード
        strFields(3) = str1Line.Substring(6, 3)                                 'レジ番号
        strFields(4) = "1"                                                      '税区分（0=税込・1=税抜）
        strFields(5) = str1Line.Substring(87, 13)                               '精算額（実際の売上額）
        strFields(6) = "20" & str1Line.Substring(60, 6)                         '登録年月日（YYYYMMDD）
        strFields(7) = str1Line.Substring(9, 4)                                 '伝票番号
        strFields(8) = str1Line.Substring(13, 4)                                '単品番号
        strFields(9) = str1Line.Substring(72, 5)                                '部門コード
        strFields(10) = str1Line.Substring(100, 3)                              '部門番号
        strFields(11) = str1Line.Substring(66, 6)                               '登録日  
        strFields(12) = "0"                                                     '返品区分（0=売上・1=返品・2=交換・3=部分返品)
        strFields(13) = "1"
        ' Fields 14 and 16 read lstM before subReSetMeisai runs below, so the detail-discount sum
        ' excludes the subtotal shares added afterwards.
        strFields(14) = fncGetTotalKosu(lstM)                                   '購入数
        strFields(15) = dec値引査定額.ToString
        strFields(16) = fncGetTotal明細値引(lstM)                               '明細値引額合計
        strFields(17) = str小計値引区分                                         '値引区分（0=値引無し・1=掛率・2=値引き)
        ' Discounts are stored negated, so 100 becomes '-100'.
        strFields(18) = (-1 * dec小計値引額).ToString                           '値引額
        strFields(19) = "0"                                                     '交換金額
        strFields(20) = dec仮値引預け金額.ToString
        strFields(21) = (dec値引査定額 - dec仮値引預け金額).ToString

        strFields(22) = "0"                                                     '釣り銭額
        strFields(23) = str1Line.Substring(26, 7)                               '預かり金額
        strFields(24) = "0"                                                     '一括値引額
        strFields(25) = "0"

        ' Redistribution runs only for a nonzero discount and, as the last step, rewrites the
        ' module's mlstM before it is inserted. When called from Syori_UriageHT, mlstM is the same
        ' list as lstM.
        If Not (dec小計値引額 = 0) Then
            '再セットメソッドを呼び出す
            subReSetMeisai(dec小計額, dec小計値引額)
        End If

    End Sub

    ''' <summary>
    ''' 合計部の各項目の属性に合わせて値を属性変換して取得する（準備回収金最終行）
    ''' </summary>
    ''' <param name="str1Line"></param>
    ''' <param name="strFields"></param>
    ''' <remarks></remarks>
    Public Sub subSetFieldGoukei_準備回収最終(ByVal str1Line As String, ByVal strFields() As String)
        ' Builds the single row for a type 71, 72 or 73 line, with field 12 fixed at '25'.
        strFields(0) = str1Line.Substring(0, 2)                                 '伝票区分（2桁数字コード）
        strFields(1) = "20" & str1Line.Substring(60, 6)                         '登録日  
        strFields(2) = str1Line.Substring(2, 4)                                 '店舗コード
        strFields(3) = str1Line.Substring(6, 3)                                 'レジ番号
        strFields(4) = "1"                                                      '税区分（0=税込・1=税抜）
        strFields(5) = str1Line.Substring(87, 13)                               '精算額（実際の売上額）
        strFields(6) = "20" & str1Line.Substring(60, 6)                         '登録年月日（YYYYMMDD）
        strFields(7) = str1Line.Substring(9, 4)                                 '伝票番号
        strFields(8) = str1Line.Substring(13, 4)                                '単品番号
        strFields(9) = str1Line.Substring(72, 5)                                '部門コード
        strFields(10) = str1Line.Substring(100, 3)                              '部門番号
        strFields(11) = str1Line.Substring(66, 6)                               '登録日  
        strFields(12) = "25"                                                    '返品区分
        ' The amount at columns 33 to 41 goes to field 13 for type 71 and to field 14 for types 72
        ' and 73, leaving the other field '0'.
        If strFields(0) = "71" Then
            strFields(13) = str1Line.Substring(33, 9)
            strFields(14) = "0"
        Else
            strFields(13) = "0"
            strFields(14) = str1Line.Substring(33, 9)
        End If
        strFields(15) = "0"                                                     '購入数
        strFields(16) = "0"                                                     '返品数
        strFields(17) = "0"                                                     '交換数
        strFields(18) = "0"                                                     '値引区分（0=値引無し・1=値引有り）
        strFields(19) = "0"                                                     '値引額
        strFields(20) = "0"                                                     '交換金額
        strFields(21) = "0"                                                     '小計額
        strFields(22) = "0"                                                     '返品額
        strFields(23) = "0"                                                     '釣り銭額
        strFields(24) = "0"                                                     '預かり金額
        ' Field 25 takes columns 42 to 50 as raw text.
        strFields(25) = str1Line.Substring(42, 9)                               '一括値引額
    End Sub

    ''' <summary>
    ''' 購入数 取得
    ''' </summary>
    ''' <param name="lstM">out:Meisaiレコードワークリスト</param>
    ''' <remarks></remarks>
    Public Function fncGetTotalKosu(ByVal lstM As List(Of clsURTZ.ClsURTZ.Data_M)) As String
        ' Sum of decKOSU across the slip's details; an empty list gives '0'.
        Dim dec購入数 As Decimal = 0

        For Each recM As clsURTZ.ClsURTZ.Data_M In lstM
            dec購入数 = dec購入数 + recM.decKOSU
        Next

        fncGetTotalKosu = dec購入数.ToString
    End Function

    ''' <summary>
    ''' 値引額を足し算する
    ''' </summary>
    ''' <param name="lstM">out:Meisaiレコードワークリスト</param>
    ''' <remarks></remarks>
    Public Function fncGetTotal明細値引(ByVal lstM As List(Of clsURTZ.ClsURTZ.Data_M)) As String
        ' Sums decNEBKS and returns it negated, matching the negative-discount convention of
        ' subSetFieldGoukei_0.
        Dim dec値引額 As Decimal = 0

        For Each recM As clsURTZ.ClsURTZ.Data_M In lstM
            dec値引額 = dec値引額 + recM.decNEBKS
        Next
        fncGetTotal明細値引 = (-1 * dec値引額).ToString
    End Function

    ''' <summary>
    ''' ファイルをバックディレクトリへ移動
    ''' </summary>
    ''' <param name="strFileName">フルパス・ファイル名</param>
    ''' <remarks></remarks>
    Public Sub subMoveToBackDir(ByVal strFileName As String)
        Dim sysFileInfo As IO.FileInfo                      'FileInfoオブジェクト
        Dim strBakDirPath As String                         'BackUpディレクトリパス
        Dim strBakFullPath As String                        'BackUpファイル名

        sysFileInfo = My.Computer.FileSystem.GetFileInfo(strFileName)
        ' The backup folder is Data_Bak inside the file's own folder, created on first use.
        strBakDirPath = sysFileInfo.DirectoryName & "\Data_Bak"
        If Not My.Computer.FileSystem.DirectoryExists(strBakDirPath) Then
            My.Computer.FileSystem.CreateDirectory(strBakDirPath)
        End If
        ' MoveFile is called with overwrite True, so a file of the same name already in Data_Bak
        ' is replaced.
        strBakFullPath = strBakDirPath & "\" & sysFileInfo.Name

        'ファイルを移動
        My.Computer.FileSystem.MoveFile(strFileName, strBakFullPath, True)
    End Sub
#End Region
End Module
