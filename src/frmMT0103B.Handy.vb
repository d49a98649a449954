' Processes handheld-terminal records for frmMT0103B. Fixed-width lines are cut into fields,
' checked against the store, product, department and order masters, and routed by their
' two-character record type to inventory, order, purchase, return, transfer, price-change or
' disposal handling. The form-level line counters and last slip keys are shared by two methods:
' fncSet_WriteData advances them as rows are added, and subCheckDbInsert writes a pending slip and
' resets its counter when a key changes or a line limit is reached. Doubtful or rejected rows are
' appended to HtErr.dat and counted in mint内容不正件数, and fncReWriteFlg_B_E stamps each source record
' with a B, C or E status letter. subSyori_Handy hands one qualifying subfolder of the Handy
' directory per call to Syori_RcvFile, while AppendHTall copies a received file into HtALL.dat
' with an A prefix before moving it to backup.
Option Strict Off
Option Explicit On 

Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports System.Data.OracleClient
Imports System.Windows.Forms.Application

Partial Public Class frmMT0103B
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Cuts one fixed-width line into strRowData by moving the offset intX through the widths
    ''' configured in gudtMyIni, in a fixed field order. Parsing starts at offset 1, so the line's
    ''' first character goes into no field. Example: with a 区分 width of 2 and a 店番 width of 4, 区分 is
    ''' characters 1–2 and 店番 is characters 3–6. A line shorter than the sum of the widths makes
    ''' Substring throw, and strRowData must already be large enough for every HtFldNum index.
    ''' </summary>
    Private Sub subToArrayHtFormat(ByVal str1Line As String, ByRef strRowData() As String)

        Dim intX As Integer = 1
        intX = 1       '"01"
        strRowData(HtFldNum.区分) = str1Line.Substring(intX, CInt(gudtMyIni.Xml桁数_区分))
        intX += CInt(gudtMyIni.Xml桁数_区分)
        strRowData(HtFldNum.店番) = str1Line.Substring(intX, CInt(gudtMyIni.Xml桁数_店番))
        intX += CInt(gudtMyIni.Xml桁数_店番)
        strRowData(HtFldNum.号機) = str1Line.Substring(intX, CInt(gudtMyIni.Xml桁数_号機))
        intX += CInt(gudtMyIni.Xml桁数_号機)
        strRowData(HtFldNum.汎用) = str1Line.Substring(intX, CInt(gudtMyIni.Xml桁数_汎用))
        intX += CInt(gudtMyIni.Xml桁数_汎用)
        strRowData(HtFldNum.商品) = str1Line.Substring(intX, CInt(gudtMyIni.Xml桁数_JAN))
        intX += CInt(gudtMyIni.Xml桁数_JAN)
        strRowData(HtFldNum.数量) = str1Line.Substring(intX, CInt(gudtMyIni.Xml桁数_数量))
        intX += CInt(gudtMyIni.Xml桁数_数量)
        strRowData(HtFldNum.日付) = str1Line.Substring(intX, CInt(gudtMyIni.Xml桁数_日付))
        intX += CInt(gudtMyIni.Xml桁数_日付)
        strRowData(HtFldNum.時刻) = str1Line.Substring(intX, CInt(gudtMyIni.Xml桁数_時刻))
        intX += CInt(gudtMyIni.Xml桁数_時刻)
        strRowData(HtFldNum.担当) = str1Line.Substring(intX, CInt(gudtMyIni.Xml桁数_担当))
        intX += CInt(gudtMyIni.Xml桁数_担当)
        strRowData(HtFldNum.仕入) = str1Line.Substring(intX, CInt(gudtMyIni.Xml桁数_仕入先))
        intX += CInt(gudtMyIni.Xml桁数_仕入先)
        strRowData(HtFldNum.帳合) = str1Line.Substring(intX, CInt(gudtMyIni.Xml桁数_帳合先))
        intX += CInt(gudtMyIni.Xml桁数_帳合先)
        strRowData(HtFldNum.原価) = str1Line.Substring(intX, CInt(gudtMyIni.Xml桁数_原価))
        intX += CInt(gudtMyIni.Xml桁数_原価)
        strRowData(HtFldNum.売価) = str1Line.Substring(intX, CInt(gudtMyIni.Xml桁数_売価))
        intX += CInt(gudtMyIni.Xml桁数_売価)
        strRowData(HtFldNum.部門FLG) = str1Line.Substring(intX, CInt(gudtMyIni.Xml桁数_部門FLG))
    End Sub

	''' <summary>
	''' Decides from the incoming row which pending slips must be written to the database, and
	''' resets their counters; it never adds the row itself. The checks run in a fixed order: the
	''' store/terminal key change first, then the purchase, return and transfer slip keys, then the
	''' line-count limits.
	''' </summary>
	Private Sub subCheckDbInsert(ByVal strRowData() As String)

        Dim blnRet As Boolean
        Dim strKbn As String

		'処理
		'-----------------
		'伝票・行（部門）が変わったら、棚卸・仕入・移動出を DBにInsertする

		strKbn = strRowData(HtFldNum.区分)
        ' fncCheckChange also stores the key for the next call, so it has to run once for every
        ' row, even when no slip is pending.
        If fncCheckChange(strRowData) Then
            subCheckInsert()
        End If

		' The 0 < mint仕入Count guard means nothing is written until at least one purchase row has
		' been counted. For these record types the 汎用 field must convert with CInt, or the
		' comparison below throws.
		If 0 < mint仕入Count AndAlso (strKbn = "21" Or strKbn = "22" Or strKbn = "23" Or strKbn = "50" Or strKbn = "53") Then
			' The slip number is compared with the last purchase row stored. A change, or a return
			' row (returns add to the same totals, gobjSITZ.mudtT), writes the pending slip before
			' the current row is added, and the count resets even if the insert fails.
			If CInt(strRowData(HtFldNum.汎用)) <> mint前回仕入伝票 Or strKbn = "50" Or strKbn = "53" Then
				If gintIniMATE = 1 Then
					blnRet = fnc仕入_1伝票_Insert()
				Else
					blnRet = fnc仕入Mate2_1伝票_Insert()
				End If

				mint仕入Count = 0
			End If
		End If

		If 0 < mint返品Count AndAlso (strKbn = "50" Or strKbn = "53" Or strKbn = "21" Or strKbn = "22" Or strKbn = "23") Then
			' Same rule for returns: a new slip number or a purchase row flushes the pending return slip.
			If CInt(strRowData(HtFldNum.汎用)) <> mint前回返品伝票 Or Not (strKbn = "50" Or strKbn = "53") Then
				If gintIniMATE = 1 Then
					blnRet = fnc返品_1伝票_Insert()
				Else
					blnRet = fnc返品Mate2_1伝票_Insert()
				End If

				mint返品Count = 0
			End If
		End If

        ' A transfer's store pair (field 3) is its slip's key: a new pair writes the pending slip.
        If 0 < mint移動出行番号 AndAlso (strKbn = "40" Or strKbn = "41") AndAlso strRowData(HtFldNum.汎用) <> mstr前回移動 Then
            blnRet = fnc移動_1伝票_Insert()
            mint移動出行番号 = 0
        End If

        ' fncSet_WriteData raises mint棚卸行番号 after each inventory row, so with gintMax棚卸行番号 = 10
        ' the slip holds line numbers 0 to 9. It is written on the first check after the counter
        ' reaches 10.
        If gintMax棚卸行番号 <= mint棚卸行番号 Then
            blnRet = fnc棚卸_1伝票_Insert()
            mint棚卸行番号 = 0
        End If

        ' Transfers and disposals share gintMax移動行番号 as their limit. Both counters are raised
        ' before their row is added, so their line numbers run from 1 (1 to 10 for a limit of 10).
        If gintMax移動行番号 <= mint移動出行番号 Then
            blnRet = fnc移動_1伝票_Insert()
            mint移動出行番号 = 0
        End If

        If gintMax移動行番号 <= mint廃棄行番号 Then
            blnRet = fnc廃棄_1伝票_Insert()
            mint廃棄行番号 = 0
        End If
    End Sub

    ''' <summary>
    ''' Holds the last row's 店番 and 号機 joined by a comma; it is empty only before the first row.
    ''' </summary>
    Private mstr前回Key As String = ""
    ''' <summary>
    ''' Holds the 汎用 field (issuing and receiving store digits) of the last transfer row.
    ''' fncSet_WriteData sets it and subCheckDbInsert compares against it.
    ''' </summary>
    Private mstr前回移動 As String = ""

    ''' <summary>
    ''' 店番・号機（伝票のキー）が前のレコードと変わったら True（最初のレコードは False）
    ''' </summary>
    Private Function fncCheckChange(ByVal strRowData() As String) As Boolean
        Dim strKey As String = strRowData(HtFldNum.店番) & "," & strRowData(HtFldNum.号機)
        ' Example: the keys "0012,01" then "0012,02" give True. The very first call returns False
        ' because mstr前回Key is still empty.
        Dim blnChange As Boolean = (mstr前回Key <> "" AndAlso mstr前回Key <> strKey)
        mstr前回Key = strKey
        Return blnChange
    End Function

    ''' <summary>
    ''' Validates one parsed row and adds it to the slip for its record type. Returns -2 when the
    ''' row is rejected; otherwise returns the type-specific add result, or 0 for a price-change
    ''' row. intHacyErrStatus stays 0 while no error has been logged for the row. A nonzero value (1
    ''' master missing, 2 store missing, 10 unknown receiving store, 11 same store) lets the row
    ''' continue under the lenient rules and suppresses most further error-file entries for it.
    ''' intSyohnErrStatus = 2 marks an inventory item found only under store 0.
    ''' </summary>
    Private Function fncSet_WriteData(ByVal strRowData() As String) As Integer

        Dim blnRet As Boolean
        Dim intRet As Integer = 0
        Dim intTenpoCD As Integer
        Dim str店舗名称 As String
        Dim strKbn As String = ""

        Dim intSyohnErrStatus As Integer = 0
        Dim intHacyErrStatus As Integer = 0
        Dim strErrMsg As String = ""

        ' A non-empty text from fncCheckNumeric means a bad numeric field; such a row is logged
        ' and rejected before any master lookup.
        strErrMsg = fncCheckNumeric(strRowData)
        If strErrMsg <> "" Then
            subAppendErrFile(strRowData, strErrMsg, " ", " ")
            mint内容不正件数 += 1
            Return -2
        End If

        If gblnUseHT処理日 Then
            ' The date field is prefixed with "20" as the century before conversion, so a
            ' year-month-day field with a two-digit year becomes a number with a four-digit year.
            gintPC処理日 = CInt("20" & strRowData(HtFldNum.日付))
        End If

        strKbn = strRowData(HtFldNum.区分)

        intSyohnErrStatus = 0
        intHacyErrStatus = 0

        'PC仕様(支店発注なし) '20,15,21,22,23,50,53
        'PC仕様(支店発注あり) '20,10,11',21,22,23,50,53

        If strKbn = "40" Or strKbn = "41" Then
            ' A transfer carries the issuing store in the first four characters of 汎用 and the
            ' receiving store in the next four; only the issuing store is checked here.
            intTenpoCD = CInt(strRowData(HtFldNum.汎用).Substring(0, 4))
        Else
            intTenpoCD = CInt(strRowData(HtFldNum.店番))
        End If

        str店舗名称 = fncGetNM_MyTable(gdtbTENPO, intTenpoCD)
        If str店舗名称 = C_NM_NG Then
            If strKbn = "40" Or strKbn = "41" Then
                strErrMsg &= "　／出庫店舗 未登録 " & strRowData(HtFldNum.汎用).Substring(0, 4)
            Else
                strErrMsg &= "　／店舗未登録" & strRowData(HtFldNum.店番)
            End If
            '----------------------------------
            subAppendErrFile(strRowData, strErrMsg, " ", " ")
            '----------------------------------
            mint内容不正件数 += 1
            ' An unknown store is tolerated for order (20) and inventory (10, 11) rows, or for any
            ' row when gblnErrOK is set; the row then continues with status 2.
            If strKbn = "20" Or strKbn = "10" Or strKbn = "11" Or gblnErrOK = True Then
                intHacyErrStatus = 2
            Else
                Return -2
            End If
        End If

        ' Mate2 purchases without gblnMate2UseSyohn look up the order master instead of the
        ' product master, keyed by store, kind 1, supplier and product code. The same condition is
        ' repeated further down to skip the department tax lookup.
        If gintIniMATE = 2 AndAlso (strKbn = "21" Or strKbn = "22" Or strKbn = "23") And Not gblnMate2UseSyohn Then
            'テナント 1Tenpo 1Jan 1s区分　状態
            'Mate2仕入の場合 商品マスタを参照せず 発注マスタを参照
            gobjHACY.mintKaisya = gintIni会社
            With gobjHACY
                .mudtKey.intTENPO = intTenpoCD
                .mudtKey.intKUBN = 1
                .mudtKey.intSIIRE = CInt(strRowData(HtFldNum.仕入))   '仕入先

            End With
            blnRet = gobjHACY.FncFindJAN(CLng(strRowData(HtFldNum.商品)))
            If blnRet = False Or gobjHACY.mintM_Raed_Max = 0 Then
                ' Leaves gobjHACY.mudtM as a fresh two-element array of default values after a
                ' failed lookup.
                ReDim gobjHACY.mudtM(1)
                '----------------------------------
                strErrMsg &= "　／発注未登録 又は 仕入完了"
                subAppendErrFile(strRowData, strErrMsg, str店舗名称, " ")
                '----------------------------------
                mint内容不正件数 += 1
                If gblnErrOK Then
                    intHacyErrStatus = 1
                Else
                    Return -2
                End If
            End If

        Else    'Mate1 又は Mate2商品マスタ参照の仕入
            'テナント 1Tenpo n Jan 1s区分　状態

            'Read Syohin
            ReDim gobjSYOHN.mudtSYOHN(0)

            ' When 部門FLG is "1", the 商品 field holds a department code. A product record with code
            ' 0 is built from that department's category and tax fields. The copies happen even
            ' when fnc部門_get fails, so the record then carries whatever the department entry holds
            ' after the call.
            If strRowData(HtFldNum.部門FLG) = "1" Then
                'Read Bumon
                ReDim gobjBumon.mudtBUMON(0)
                gobjBumon.mudtBUMON(0).mintKAISYA = gintIni会社
                gobjBumon.mudtBUMON(0).mintCD = CInt(strRowData(HtFldNum.商品))
                blnRet = gobjBumon.fnc部門_get()
                With gobjSYOHN
                    .mudtSYOHN(0).mlngCD = 0
                    .mudtSYOHN(0).mintBUMON = gobjBumon.mudtBUMON(0).mintCD
                    .mudtSYOHN(0).mintITAK = gobjBumon.mudtBUMON(0).mintIKUBN
                    .mudtSYOHN(0).mintSIRTAX = gobjBumon.mudtBUMON(0).mintSIRTAX
                    .mudtSYOHN(0).mintURITAX = gobjBumon.mudtBUMON(0).mintURITAX
                End With
                If blnRet = False Then
                    ' The status test keeps one error-file entry per row: if the store check has
                    ' already logged, this entry is skipped, but the row still gets status 1.
                    If intHacyErrStatus = 0 Then
                        strErrMsg &= "　／部門未登録"
                        '----------------------------------
                        subAppendErrFile(strRowData, "　／部門未登録", str店舗名称, " ")
                        '----------------------------------
                        mint内容不正件数 += 1
                    End If
                    If gblnErrOK Then
                        intHacyErrStatus = 1
                    Else
                        Return -2
                    End If
                End If
            Else


                With gobjSYOHN
                    .mudtSYOHN(0).mintKAISYA = gintIni会社
                    .mudtSYOHN(0).mintTENPO = intTenpoCD
                    .mudtSYOHN(0).mlngCD = CLng(strRowData(HtFldNum.商品))
                End With
                blnRet = gobjSYOHN.fnc商品_get()
                ' A product counts as missing when it is not found or when its mintDELDATE is
                ' greater than 0.
                If blnRet = False OrElse gobjSYOHN.mudtSYOHN(0).mintDELDATE > 0 Then
                    '------------------------------
                    'Hacyも無いもの
                    If strKbn = "10" Or strKbn = "11" Then
                        'v3.5棚卸　★商品未登録でも伝票部門一致 ==> バラ扱い

                        '---------------------------------------
                        gobjSYOHN.mudtSYOHN(0).mintTENPO = 0
                        ' Inventory rows retry with store 0. A live hit there sets
                        ' intSyohnErrStatus = 2, and the row continues without an error entry.
                        blnRet = gobjSYOHN.fnc商品_get()
                        If blnRet AndAlso gobjSYOHN.mudtSYOHN(0).mintDELDATE = 0 Then
                            intSyohnErrStatus = 2
                        Else
                            If intHacyErrStatus = 0 Then
                                strErrMsg &= "　／商品未登録"
                                '----------------------------------
                                subAppendErrFile(strRowData, "　／商品未登録", str店舗名称, " ")
                                '----------------------------------
                                mint内容不正件数 += 1
                            End If
                            ' An inventory row whose product is found nowhere continues with
                            ' status 1 whatever gblnErrOK says.
                            intHacyErrStatus = 1
                        End If
                        '---------------------------------------

                    Else
                        If intHacyErrStatus = 0 Then
                            strErrMsg &= "　／商品未登録"
                            '----------------------------------
                            subAppendErrFile(strRowData, "　／商品未登録", str店舗名称, " ")
                            '----------------------------------
                            mint内容不正件数 += 1
                        End If

                        ' Other record types continue only for orders (20) or when gblnErrOK is
                        ' set; otherwise the row is rejected.
                        If strKbn = "20" Or gblnErrOK Then
                            intHacyErrStatus = 1
                        Else
                            Return -2
                        End If

                    End If
                End If
            End If
        End If

        If gintIniMATE = 2 AndAlso (strKbn = "21" Or strKbn = "22" Or strKbn = "23") And Not gblnMate2UseSyohn Then
        Else
            ' A product whose purchase tax code is 省略 takes the purchase tax of its department. If
            ' the department lookup fails, the 省略 value stays.
            If gobjSYOHN.mudtSYOHN(0).mintSIRTAX = Byte_SIRTAX.省略 Then
                '発注しない商品(マスタ)の部門が9の場合
                ReDim gobjBumon.mudtBUMON(0)
                gobjBumon.mudtBUMON(0).mintKAISYA = gintIni会社
                gobjBumon.mudtBUMON(0).mintCD = gobjSYOHN.mudtSYOHN(0).mintBUMON

                blnRet = gobjBumon.fnc部門_get()
                If blnRet Then
                    gobjSYOHN.mudtSYOHN(0).mintSIRTAX = gobjBumon.mudtBUMON(0).mintSIRTAX
                End If

            End If
        End If

        Select Case strKbn
            Case "10", "11"
                ' Inventory line numbers are 0-based: the current counter is passed, then raised
                ' when the add returns 0 or more or when errors are allowed. A result of -1 is
                ' logged as バラ商品未登録.
                intRet = fncAdd棚卸明細(strRowData, gobjSYOHN.mudtSYOHN(0), mint棚卸行番号, intSyohnErrStatus, intHacyErrStatus)
                If intRet >= 0 Or gblnErrOK Then mint棚卸行番号 += 1
                If intRet = -1 Then
                    If intHacyErrStatus = 0 Then
                        '----------------------------------
                        subAppendErrFile(strRowData, "　／バラ商品未登録", str店舗名称, " ")
                        '----------------------------------
                        mint内容不正件数 += 1
                    End If
                End If

            Case "20"
                ' Under Mate2, order rows are always rejected with -2.
                If gintIniMATE = 2 Then
                    If intHacyErrStatus = 0 Then
                        '----------------------------------
                        subAppendErrFile(strRowData, "　／発注データ", str店舗名称, " ")
                        '----------------------------------
                        mint内容不正件数 += 1
                    End If
                    Return -2
                End If

                intRet = fnc発注処理(strRowData, gobjSYOHN.mudtSYOHN(0), strErrMsg)
                ' While intHacyErrStatus is 0, no earlier step in this method has appended to
                ' strErrMsg, so any text in it here comes from fnc発注処理.
                If strErrMsg <> "" And intHacyErrStatus = 0 Then
                    '----------------------------------
                    subAppendErrFile(strRowData, strErrMsg, str店舗名称, gobjSYOHN.mudtSYOHN(0).mstrNM)
                    '----------------------------------
                    mint内容不正件数 += 1
                End If

            Case "21", "22", "23"
                ' Records the slip number that subCheckDbInsert compares with the next purchase
                ' row to decide when this slip is complete.
                mint前回仕入伝票 = CInt(strRowData(HtFldNum.汎用))

                If gintIniMATE = 1 Then
                    intRet = fncAdd仕入明細(strRowData, gobjSYOHN.mudtSYOHN(0), intHacyErrStatus)
                Else
                    If gblnMate2UseSyohn Then
                        intRet = fncAdd仕入明細Mate2商品ﾏｽﾀ(strRowData, gobjSYOHN.mudtSYOHN(0), intHacyErrStatus)
                    Else
                        intRet = fncAdd仕入明細Mate2(strRowData, gobjHACY, intHacyErrStatus)
                    End If
                End If

                ' The count rises on success or whenever gblnErrOK is set, so with gblnErrOK even
                ' a failed row makes the purchase slip count as pending.
                If intRet = 0 Or gblnErrOK Then mint仕入Count += 1

                ' Each pair of result codes shares one message: -11 loose item, -2/-12 supplier,
                ' -3/-13 department, -4/-14 帳合先. Any other negative result is returned without an
                ' entry.
                If intRet = -11 Then
                    If intHacyErrStatus = 0 Then
                        '----------------------------------
                        subAppendErrFile(strRowData, "　／バラ商品未登録", str店舗名称, " ")
                        '----------------------------------
                        mint内容不正件数 += 1
                    End If
                ElseIf intRet = -2 Or intRet = -12 Then
                    If intHacyErrStatus = 0 Then
                        '----------------------------------
                        subAppendErrFile(strRowData, "　／仕入先未登録", str店舗名称, " ")
                        '----------------------------------
                        mint内容不正件数 += 1
                    End If
                ElseIf intRet = -3 Or intRet = -13 Then
                    If intHacyErrStatus = 0 Then
                        '----------------------------------
                        subAppendErrFile(strRowData, "　／部門未登録", str店舗名称, " ")
                        '----------------------------------
                        mint内容不正件数 += 1
                    End If
                ElseIf intRet = -4 Or intRet = -14 Then
                    If intHacyErrStatus = 0 Then
                        '----------------------------------
                        subAppendErrFile(strRowData, "　／帳合先未登録", str店舗名称, " ")
                        '----------------------------------
                        mint内容不正件数 += 1
                    End If

                End If

            Case "50", "53"
                ' Records the return slip number, compared in subCheckDbInsert in the same way as
                ' the purchase one.
                mint前回返品伝票 = CInt(strRowData(HtFldNum.汎用))

                If gintIniMATE = 1 Then
                    intRet = fncAdd返品明細(strRowData, gobjSYOHN.mudtSYOHN(0), intHacyErrStatus)
                Else
                    intRet = fncAdd返品明細Mate2(strRowData, gobjSYOHN.mudtSYOHN(0), intHacyErrStatus)
                End If

                ' Uses the same counting rule as purchases. Returns have no -4/-14 branch, so
                ' those codes log nothing here.
                If intRet = 0 Or gblnErrOK Then mint返品Count += 1

                If intRet = -11 Then
                    If intHacyErrStatus = 0 Then
                        '----------------------------------
                        subAppendErrFile(strRowData, "　／バラ商品未登録", str店舗名称, " ")
                        '----------------------------------
                        mint内容不正件数 += 1
                    End If
                ElseIf intRet = -2 Or intRet = -12 Then
                    If intHacyErrStatus = 0 Then
                        '----------------------------------
                        subAppendErrFile(strRowData, "　／返品先未登録", str店舗名称, " ")
                        '----------------------------------
                        mint内容不正件数 += 1
                    End If
                ElseIf intRet = -3 Or intRet = -13 Then
                    If intHacyErrStatus = 0 Then
                        '----------------------------------
                        subAppendErrFile(strRowData, "　／部門未登録", str店舗名称, " ")
                        '----------------------------------
                        mint内容不正件数 += 1
                    End If

                End If

            Case "40", "41"
                ' The receiving store is characters 4–7 of 汎用. Only with gblnErrOK does a row
                ' continue: with status 10 if that store is unknown, or 11 if it equals the
                ' issuing store.
                str店舗名称 = fncGetNM_MyTable(gdtbTENPO, CInt(strRowData(HtFldNum.汎用).Substring(4, 4)))
                If str店舗名称 = C_NM_NG Then
                    If intHacyErrStatus = 0 Then
                        '----------------------------------
                        subAppendErrFile(strRowData, "　／入庫店舗 未登録 " & strRowData(HtFldNum.汎用).Substring(4, 4), " ", " ")
                        '----------------------------------
                        mint内容不正件数 += 1
                    End If
                    If gblnErrOK Then
                        intHacyErrStatus = 10
                    Else
                        Return -2
                    End If

                End If
                If strRowData(HtFldNum.汎用).Substring(0, 4) = (strRowData(HtFldNum.汎用).Substring(4, 4)) Then
                    If intHacyErrStatus = 0 Then
                        '----------------------------------
                        subAppendErrFile(strRowData, "　／移動店舗番号 同一", str店舗名称, " ")
                        '----------------------------------
                        mint内容不正件数 += 1
                    End If
                    If gblnErrOK Then
                        intHacyErrStatus = 11
                    Else
                        Return -2
                    End If
                End If

                ' Transfer line numbers are 1-based because the counter is raised before the add.
                ' mstr前回移動 is updated here so that subCheckDbInsert can compare the next row's
                ' store pair.
                mint移動出行番号 += 1
                mstr前回移動 = strRowData(HtFldNum.汎用)
                intRet = fncAdd移動明細(strRowData, gobjSYOHN.mudtSYOHN(0), mint移動出行番号, intHacyErrStatus)
                If intRet = -1 Then
                    '----------------------------------
                    subAppendErrFile(strRowData, "　／バラ商品未登録", str店舗名称, " ")
                    '----------------------------------
                    mint内容不正件数 += 1
                End If

            Case "30"      'MT0103_S00.exe
                If gintIniMATE = 2 Then
                    '----------------------------------
                    subAppendErrFile(strRowData, "　／売価変更データ", str店舗名称, " ")
                    '----------------------------------
                    mint内容不正件数 += 1
                    Return -2
                End If
                ' Price-change rows do not go to the database here; they are appended to
                ' HtBaihen.dat, and intRet stays 0.
                subAppend売変File(strRowData)

            Case "91"
                'MT0103_S91.exe
                mint廃棄行番号 += 1
                ' Disposal line numbers are 1-based like transfers, and a result of -1 is logged
                ' as バラ商品未登録.
                intRet = fncAdd廃棄明細(strRowData, gobjSYOHN.mudtSYOHN(0), mint廃棄行番号, intHacyErrStatus)
                If intRet = -1 Then
                    '----------------------------------
                    subAppendErrFile(strRowData, "　／バラ商品未登録", str店舗名称, " ")
                    '----------------------------------
                    mint内容不正件数 += 1
                End If
            ' Any record type not listed above is logged with its code and rejected.
            Case Else
                '----------------------------------
                subAppendErrFile(strRowData, "　／不正区分 = " & strKbn, str店舗名称, " ")
                '----------------------------------
                mint内容不正件数 += 1
                Return -2

        End Select

        Return intRet

    End Function

    ''' <summary>
    ''' Rewrites record lngRecNum of the already-open file gintFileNum with a leading status letter.
    ''' C marks successful type 20 and 30 rows, B other successful rows, and E rows where intRet is
    ''' negative; the type is read from the first two characters of str1Line. The True argument
    ''' writes the string as fixed length, without a length descriptor, so the record holds only the
    ''' letter and the line. Returns 0, or -1 after logging any exception.
    ''' </summary>
    Private Function fncReWriteFlg_B_E(ByVal lngRecNum As Long, ByVal str1Line As String, ByVal intRet As Integer) As Integer
        Const strThisFunc As String = "ReWriteFlg_B_E"

        Try
            Seek(gintFileNum, lngRecNum)
            If intRet >= 0 Then
                If str1Line.Substring(0, 2) = "20" Or str1Line.Substring(0, 2) = "30" Then
                    FilePut(gintFileNum, "C" & str1Line, lngRecNum, True)
                Else
                    FilePut(gintFileNum, "B" & str1Line, lngRecNum, True)
                End If
            Else
                FilePut(gintFileNum, "E" & str1Line, lngRecNum, True)
            End If
            fncReWriteFlg_B_E = 0
        Catch ex As Exception
            Write_Log(strThisFunc, "■Read Error : " & ex.Message)
            fncReWriteFlg_B_E = -1
        End Try

    End Function

    ''' <summary>
    ''' Appends one comma-separated line to Handy\HtErr.dat in the system default encoding. The line
    ''' holds the row's fields at indexes 0 to 9, then the message, the store name and the product
    ''' name. Callers pass " " for a name they do not have. strRowData needs at least ten elements.
    ''' No return value is set, so the function returns 0.
    ''' </summary>
    Private Function subAppendErrFile(ByVal strRowData() As String, ByVal strErrMsg As String _
                , ByVal str店舗名称 As String, ByVal str商品名称 As String) As Integer
        Dim str1row As String = ""
        Dim strF As String = gstrAPL_PATH & "\Handy\HtErr.dat"

        For intX As Integer = 0 To 9
            str1row &= strRowData(intX) & ","
        Next
        str1row &= strErrMsg & "," & str店舗名称 & "," & str商品名称 & vbCrLf
        My.Computer.FileSystem.WriteAllText(strF, str1row, True, System.Text.Encoding.Default)

    End Function

    '*********************************************************************************
    '　処理名：売変変更ファイルへの出力
    '　関数名：Private Function subAppend売変File(ByVal strRowData() As String) As Integer
    '　引数  ：  
    '　戻値  ：なし
    '　処理  ：
    '*********************************************************************************
    Private Function subAppend売変File(ByVal strRowData() As String) As Integer

        Dim str1row As String = ""
        Dim strF As String = gstrAPL_PATH & "\Handy\HtBaihen.dat"

        ' The line layout comes from fncMake1Line and is appended unchanged; WriteAllText in
        ' append mode creates HtBaihen.dat on the first write.
        str1row = fncMake1Line(strRowData)
        My.Computer.FileSystem.WriteAllText(strF, str1row, True, System.Text.Encoding.Default)

    End Function

    ''' <summary>
    ''' Copies every non-empty line of strSocFile into Handy\HtALL.dat, each prefixed with "A", then
    ''' moves the source to the backup folder with subMoveToBackDir. The target path is based on
    ''' Application.StartupPath rather than gstrAPL_PATH. Returns 0, or -1 after logging when any
    ''' step throws.
    ''' </summary>
    Private Function AppendHTall(ByVal strSocFile As String) As Integer
        Dim strAppendFileName As String = Application.StartupPath & "\Handy\HtALL.dat"
        Dim str1Line As String = ""
        Try
            ' FileShare.None opens the source exclusively. While another process still holds the
            ' file open, the call fails, returns -1, and the file is not moved.
            Using sr As New System.IO.StreamReader( _
                                            System.IO.File.Open(strSocFile, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None) _
                                           , System.Text.Encoding.Default)
                Using sw As New System.IO.StreamWriter(strAppendFileName, True, System.Text.Encoding.Default) With {.NewLine = vbCrLf}
                    While sr.EndOfStream = False
                        str1Line = sr.ReadLine()
                        If str1Line.Length > 0 Then
                            sw.WriteLine("A" & str1Line)
                        End If
                    End While
                End Using
            End Using
            ' The move runs only after both Using blocks have closed their streams.
            subMoveToBackDir(strSocFile)
            Return 0
        Catch ex As Exception
            Write_Log("AppendHTall", "▲Failure  FileName=" & strSocFile)
            Return -1
        End Try
    End Function


    '*********************************************************************************
    '　処理名：
    '　関数名：Private Sub subSyori_Handyとりこぼしのチェック
    '　引数  ：なし
    '　戻値  ：なし
    '　処理  ：HT連携仕様の場合、れはデーモン起動でなされる。
    '*********************************************************************************
    Private Sub subSyori_Handy(ByVal blnBeforeQuit As Boolean)

        Dim intCount As Integer

        ' One slot for each subdirectory, sized once the folder has been listed.
        Dim ast() As String

        Dim subDirArray As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Dim strTargetDir As String = gstrAPL_PATH & "\Handy"
        Dim di As System.IO.DirectoryInfo
        Dim strFileName As String

        ' After the loop, intCount is the index of the last qualifying folder, or -1 when there is
        ' none.
        intCount = -1
        subDirArray = My.Computer.FileSystem.GetDirectories(strTargetDir)
        ast = New String(subDirArray.Count - 1) {}

        '順次読込ループ

        For Each strFileName In subDirArray
            di = My.Computer.FileSystem.GetDirectoryInfo(strFileName)
            ' A subfolder qualifies only if its name contains at least two dots (CheckIPdir
            ' returns more than 0); qualifying folders are packed into the front of ast.
            If 0 < CheckIPdir(di.Name) Then
                intCount += 1
                ast(intCount) = strFileName
                ' Before quitting, old backups are pruned in every qualifying folder, and the
                ' method then exits without processing any files.
                If blnBeforeQuit Then
                    subDeleteOldFile(strFileName & "\Data_Bak\")
                End If


            End If
        Next

        If intCount = -1 Or blnBeforeQuit Then Exit Sub
        ' mintN rotates through the folders, one per call. Example: with three qualifying folders
        ' (intCount = 2) and mintN = 3, mintN wraps to 0.
        If intCount < mintN Then mintN = 0
        ' Files in the chosen folder are taken in this order: *UriSend.dat, then *Uri.dat, then
        ' *HT.dat.
        Syori_RcvFile(ast(mintN), "*UriSend.dat")
        Syori_RcvFile(ast(mintN), "*Uri.dat")
        Syori_RcvFile(ast(mintN), "*HT.dat")

        mintN += 1

    End Sub

    ''' <summary>
    ''' Returns the index of the second '.' in strDir, or -1 when there are fewer than two. Example:
    ''' "a.b.c" has dots at 1 and 3, so it returns 3, while "a.b" returns -1. The second dot can
    ''' never be at index 0, so any name with two dots gives a positive result.
    ''' </summary>
    Private Function CheckIPdir(ByVal strDir As String) As Integer

        Dim intK As Integer = strDir.IndexOf("."c)
        If intK <> -1 Then
            intK = strDir.IndexOf("."c, intK + 1)
        End If
        Return intK

    End Function


End Class
