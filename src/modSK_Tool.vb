' Product helpers built on shared global data objects: issuing a new JAN code from a database
' sequence, checking whether a product code exists for a store, and fetching size and
' item-category names from the sub-name master. Each function sets key fields on a shared object
' such as gobjSYOHN or gobjSName, calls its check method, and reads the result from that same
' object.
Option Strict On
Option Explicit On
Module modSK_Tool

    Public Function fncGetNewJAN() As Long
        Dim lngReturnJan As Long = 0
        'オンライン用　ラベルナンバー作成+1
        gobjCommDB.pfcGetLabelSEQ_999()
        ' The label sequence is fetched first so mintLabelSEQ_999 holds a fresh value, which is
        ' added to the fixed base to form the code passed to fncＪＡＮ_Chk_Add.
        gobj共通JAN.mlngInJAN = 210000000000 + gobjCommDB.mintLabelSEQ_999
        ' 0 is returned when fncＪＡＮ_Chk_Add fails, so callers must treat 0 as no code issued.
        If gobj共通JAN.fncＪＡＮ_Chk_Add Then
            lngReturnJan = gobj共通JAN.mlngOutJAN
        End If
        Return (lngReturnJan)
    End Function 'fncGetNewJAN
    ''' <summary>
    ''' JANの存在チェック
    ''' </summary>
    ''' <param name="intTenpo"></param>
    ''' <param name="lngJAN"></param>
    ''' <returns></returns>
    ''' <remarks>返り値 1なら　汎用コードに使用していない商品.　2なら 使用している</remarks>
    Public Function fncGetJAN_Flag(ByVal intTenpo As Integer, ByVal lngJAN As Long) As Integer

        gobjSYOHN.mintKaisya = gintNowKaisya
        gobjSYOHN.mintTenpo = intTenpo
        gobjSYOHN.mlngCd = lngJAN
        ' A successful fncSyohn_Check for this company, store and code returns 1, otherwise 2.
        Return If(gobjSYOHN.fncSyohn_Check, 1, 2)

    End Function 'fncGetJAN_Flag 
    ''' <summary>
    ''' サイズ名取得（最大１０文字）2007/10/02
    ''' </summary>
    ''' <param name="intSIZEKUBN"></param>
    ''' <param name="intSIZENO"></param>
    ''' <param name="intBUMON"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function fncGetSIZE_NM(ByVal intSIZEKUBN As Integer, ByVal intSIZENO As Integer, Optional ByVal intBUMON As Integer = 0) As String
        Dim intMain_Subno As Integer = intSIZEKUBN
        Dim intMaxLeng As Integer = 10
        '部門指定あればサイズ区分を取得し上書き
        If 0 < intBUMON Then
            With gobjBumon
                .mudtBUMON = New clsBUMON.mclsBUMON.Data() {New clsBUMON.mclsBUMON.Data}
                .mudtBUMON(0).mintKAISYA = gintNowKaisya
                .mudtBUMON(0).mintCD = intBUMON
                If .fnc部門_get() Then
                    intMain_Subno = gobjBumon.mudtBUMON(0).mintSIZEKUBN
                Else
                    Return ""
                End If
            End With
        End If

        With gobjSName
            .mintKaisya = gintNowKaisya
            .mintMain = intMain_Subno
            .mlngSub = intSIZENO
        End With
        If gobjSName.fncSname_Check() Then
            ' The name is cut to at most 10 Shift_JIS bytes, that is 10 half-width or 5 full-width
            ' characters, without splitting a character.
            Return fncTrimByteSize(gobjSName.mstrSname_Name, intMaxLeng) 'サイズ名称
        Else
            Return ""
        End If

    End Function 'fncGetSIZE_NM
    Public Function fncGetBumonNMForTag(ByVal intBUMON As Integer, ByVal intKIKAKMEISAI As Integer) As String

        Dim strRetrun As String = ""

        Return strRetrun

    End Function 'fncGetBumonNMForTag

    ''' <summary>
    ''' 品番区分名称取得
    ''' </summary>
    ''' <param name="intHINKUBN1"></param>
    ''' <param name="intHINKUBN2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function fncGet品番区分名称(ByVal intHINKUBN1 As Integer, ByVal intHINKUBN2 As Integer) As String

        With gobjSName
            .mintKaisya = gintNowKaisya
            .mintMain = intHINKUBN1
            .mlngSub = intHINKUBN2
        End With
        ' The return value of fncSname_Check is not tested; the name is read from mstrSname_Name
        ' either way.
        gobjSName.fncSname_Check()
        Return gobjSName.mstrSname_Name
    End Function 'fncGet品番区分名称

End Module
