' Holds the shared constants, settings and data-access objects for the program, and fills them at
' startup. fncStartMain copies XML settings into the gstrIni/gintIni globals. fncInitDB then opens
' the database and gives the same connection and gobjCommDB instance to every table helper object.
' It also loads values from the system master and from SNAME rows (MAIN 999) into further globals.
' fncStartMain must run before fncInitDB, because fncInitDB keys its lookups on gintIni会社, and
' glstBoxLog must hold a ListBox before any path that reaches Write_Log.
Imports System.Data.OracleClient
Imports clsCommDB.mclsCommDB

Module modMT0103

    ''' <summary>
    ''' The asterisk is a file-name wildcard; when a pattern like this is given to
    ''' DeleteOldyyyyMMddFile, the asterisk is stripped and "-SEND-TEN.CSV" becomes the suffix
    ''' searched for in each name.
    ''' </summary>
    Public Const C_FILE_REG As String = "*-SEND-TEN.CSV"

    ''' <summary>
    ''' Record codes are kept as two-character strings, in pairs that differ only in the last digit
    ''' (50/51, 60/61, 80/81).
    ''' </summary>
    Public Const C_TORIOKI_MEISAI As String = "50"
    Public Const C_TORIOKI_GOUKEI As String = "51"

    Public Const C_URIAGE_MEISAI As String = "60"
    Public Const C_URIAGE_GOUKEI As String = "61"
    Public Const C_MAEUKE_MEISAI As String = "80"
    Public Const C_MAEUKE_GOUKEI As String = "81"

    Public Const C_MAX_HHT As Integer = 64

    Public Const C_URI_KETA As Integer = 113

    ''' <summary>
    ''' Both values start with a backslash, so they are appended directly to a base directory path
    ''' with no separator added.
    ''' </summary>
    Public Const C_DIR_HANDY As String = "\Handy"
    Public Const C_DIR_BACK As String = "\Data_Bak"

    Public Const C_FILE_HTALL As String = "HtALL.dat"
    Public Const C_FILE_HT_ERR As String = "HtErr.dat"
    Public Const C_FILE_HT_TEMP As String = "HtTemp.dat"

    Public Const C_FILE_BAIHEN As String = "HtBaihen.dat"

    Public Const C_FILE_LOG As String = "Handy.Log"

    ''' <summary>
    ''' These stay at their defaults until fncStartMain copies them from gobjCommDB.Xml初期設定;
    ''' gintIni会社 is later the company key for every lookup in fncInitDB.
    ''' </summary>
    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long

    Public gintInt複数起動 As Integer
    Public gstrIniオラクル As String
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gintIni週開始曜日 As Integer
    Public gstrIniプリンター As String = ""
    Public gintIni合計検証 As Integer
    Public gintIni複数実行 As Integer
    Public gintIni履歴実行 As Integer
    Public gintIniMATE As Integer
    Public gintIni発仕分配 As Integer
    Public gintIni伝票変更Pass As Integer
    Public gintIni伝票削除Pass As Integer
    Public gintIni下代表示 As Integer

    Public gstrAPL_PATH As String

    ''' <summary>
    ''' Filled by fncInitDB from the database clock (mintSYSDATE / mintSYSDATE_Time), not from the
    ''' local PC clock.
    ''' </summary>
    Public gintSTART_Date As Integer '①開始年月日
    Public gintSTART_Time As Integer '①開始時分秒
    Public gint端数処理 As Integer
    Public gintPC処理日 As Integer
    Public gintDataKeta As Integer

    ''' <summary>
    ''' Holds a yyyyMMddHHmm number built in fncInitDB from the system master's mintS_TIME.
    ''' </summary>
    Public glngQuitDateTime As Long

    Public gintNowKaisya As Integer

    Public gblnColorNameType As Boolean
    Public gblnSizeNameType As Boolean

    Public gdec外部呼出 As Decimal
    Public gdec呼出間隔 As Decimal
    Public gstr外部呼出プログラム As String

    Public gstrName As String = "WELVOLOR_MATE"
    Public gstrVER As String = ""
    Public gstrPGMID As String = "MT0103B"

    Public gobjCommDB As clsCommDB.mclsCommDB = New clsCommDB.mclsCommDB
    Public gobjHACF As clsHACF.mclsHACF = New clsHACF.mclsHACF
    Public gobjTNATZ As clsTNAT.ClsTNAT = New clsTNAT.ClsTNAT
    Public gobjIDOTZ As clsIDOT.ClsIDOT = New clsIDOT.ClsIDOT
    Public gobjSITZ As clsSITZ.ClsSITZ = New clsSITZ.ClsSITZ
    Public gobjURTZ As clsURTZ.ClsURTZ = New clsURTZ.ClsURTZ
    Public gobjHACY As clsHACY.ClsHACY = New clsHACY.ClsHACY
    Public gobjTRTZ As clsTRTZ.ClsTRTZ = New clsTRTZ.ClsTRTZ
    Public gobjTENPO As clsTENPO.mclsTENPO = New clsTENPO.mclsTENPO
    Public gobjRegMF As clsREGMF.mclsREGMF = New clsREGMF.mclsREGMF
    Public gobjBumon As clsBUMON.mclsBUMON = New clsBUMON.mclsBUMON
    Public gobjSYOHN As clsSYOHN.mclsSYOHN = New clsSYOHN.mclsSYOHN
    Public gobjSIIRE As clsSIIRE.mclsSIIRE = New clsSIIRE.mclsSIIRE
    Public gobjSETMF As clsSETMF.mclsSETMF = New clsSETMF.mclsSETMF
    Public gobjSYOHN_H As clsSYOHN_H.mclsSYOHN_H = New clsSYOHN_H.mclsSYOHN_H
    Public gobjTaxmf As clsTAXMF.mclsTAXMF = New clsTAXMF.mclsTAXMF
    Public gobjSystem As clsSYSTM.mclsSYSTM = New clsSYSTM.mclsSYSTM
    Public gobjHinban As clsHINBAN.mclsHINBAN = New clsHINBAN.mclsHINBAN
    Public gobjSName As clsSNAME.mclsSNAME = New clsSNAME.mclsSNAME
    Public gobjKmf As clsKMF.mclsKMF = New clsKMF.mclsKMF
    Public gobjMaker As clsMAKER.mclsMAKER = New clsMAKER.mclsMAKER
    Public gobj共通TAX As cls共通.mclsTAX = New cls共通.mclsTAX
    Public gobj共通JAN As cls共通.mClsＪＡＮ管理 = New cls共通.mClsＪＡＮ管理
    Public gobj共通4Out5in As cls共通.mcls4Out5in = New cls共通.mcls4Out5in
    ''' <summary>
    ''' The default of 100 is replaced in fncInitDB only when the system master gives a positive
    ''' value.
    ''' </summary>
    Public gintMax仕入行番号 As Integer = 100
    Public gintMax移動行番号 As Integer = 100
    Public gintMax棚卸行番号 As Integer = 100

    Public gstrDirJanal As String = ""

    ''' <summary>
    ''' Set from SNAME(999,40) VALUE1; it stays 0 when that row cannot be read.
    ''' </summary>
    Public gintSyohnTenpoLock As Integer = 0 ' SNAMEから取得
    Public gint原価率端数 As Integer = 0

    '商品マスターデータ作成区分
    Public gblnCreateFlagSyohn As Boolean = True
    '商品マスターデータ更新区分
    Public gblnUpdateFlagSyohn As Boolean = False

    ''' <summary>
    ''' Write_Log uses this list box on every call, so a ListBox must be assigned here first.
    ''' </summary>
    Public glstBoxLog As System.Windows.Forms.ListBox = Nothing

    Public gblnErrOK As Boolean = False

    Public gblnUseHT処理日 As Boolean = False

    Public gblnASP As Boolean = False
    Public gblnMate2UseSyohn As Boolean = False

    ''' <summary>
    ''' Filled from SNAME SUB 302 to 305, where VALUE1 is the 原価 mode and VALUE2 the 売価 mode; each
    ''' pair falls back to 0 when its row is missing.
    ''' </summary>
    Public gintRound仕入_原価 As Integer = 0
    Public gintRound仕入_売価 As Integer = 0
    Public gintRound移動_原価 As Integer = 0
    Public gintRound移動_売価 As Integer = 0
    Public gintRound売上_原価 As Integer = 0
    Public gintRound売上_売価 As Integer = 0
    Public gintRound棚卸_原価 As Integer = 0
    Public gintRound棚卸_売価 As Integer = 0

    Public gbln値引計算 As Boolean = False

    Public gdtbConvertBumon As New DataTable

    ''' <summary>
    ''' Members have implicit values counting up from 0, so DATA1 is 13, DATA13 is 25 and FLG_END is
    ''' 26.
    ''' </summary>
    Enum Field_G
        D_KUBN
        S_DATE
        TENPO
        REGNO
        KUBN
        CCD
        DDATE
        DENP
        GYO
        TANTO
        KYKSO
        UTIME
        DKUBN
        DATA1
        DATA2
        DATA3
        DATA4
        DATA5
        DATA6
        DATA7
        DATA8
        DATA9
        DATA10
        DATA11
        DATA12
        DATA13
        FLG_END
    End Enum
    ''' <summary>
    ''' There are 37 members, 0 to 36 (JAN is 12, MEN_STATE is 36); positions 0–4 and 6–9 carry the
    ''' same names as Field_G, while position 5 is KYAKU here and CCD there.
    ''' </summary>
    Enum Field_M
        D_KUBN = 0
        S_DATE
        TENPO
        REGNO
        KUBN
        KYAKU
        DDATE
        DENP
        GYO
        TANTO
        BUMON
        KYKSU
        JAN
        MIX
        TOKUBAI
        TAXKUBN
        KOSU
        URKIN
        URKINS
        URKEI
        URKEIS
        NKUBN
        NEBK
        NEBKS
        SKEIANBN
        MIXANBN
        KYKSO
        UTIME
        BGYO
        MKUBN
        UKIN
        UKINS
        URKEI_NT
        URKEIS_NT
        MENKUBN
        MEN_KIN
        MEN_STATE
    End Enum
    ''' <summary>
    ''' Values are explicit and contiguous from 0 to 13, so reordering the lines does not change any
    ''' value.
    ''' </summary>
    Enum HtFldNum
        区分 = 0          '区分
        店番 = 1          '店番
        号機 = 2          '号機
        汎用 = 3          '汎用
        商品 = 4          '商品
        数量 = 5          '数量
        日付 = 6          '日付
        時刻 = 7          '時刻
        担当 = 8          '担当
        仕入 = 9          '仕入
        帳合 = 10         '帳合
        原価 = 11         '原価
        売価 = 12         '売価
        部門FLG = 13      '部門FLG
    End Enum
    ''' <summary>
    ''' Returns False after showing a message if the common start routine fails, and in that case no
    ''' setting is copied. Otherwise each XML value is converted into a global and True is returned.
    ''' </summary>
    Public Function fncStartMain() As Boolean

        Dim strMsg As String = ""

        gstrAPL_PATH = Application.StartupPath

        ' gobjCommDB is given the startup directory before pfc共通開始 runs.
        gobjCommDB.mstrPATH = gstrAPL_PATH
        '共通初期処理 InitXml
        If gobjCommDB.pfc共通開始(True) = False Then
            strMsg = "プログラム開始できませんでした。強制終了いたします。"
            Call MessageBox.Show(strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        ' CInt, CLng and CBool throw if a setting's text cannot be converted, and nothing in this
        ' function catches that, so a bad value escapes to the caller instead of returning False.
        gintIni会社 = CInt(gobjCommDB.Xml初期設定.Xml会社)
        gintIni店舗 = CInt(gobjCommDB.Xml初期設定.Xml店舗)
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = CInt(gobjCommDB.Xml初期設定.Xml端末)
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = CLng(gobjCommDB.Xml初期設定.Xml担当者)
        gintInt複数起動 = CInt(gobjCommDB.Xml初期設定.Xml複数起動)
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = CInt(gobjCommDB.Xml初期設定.XmlCSV_READ_Last)
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = CInt(gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last)
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
        gintIni端末Level = CInt(gobjCommDB.Xml初期設定.Xml端末Level)
        gintIni担当Level = CInt(gobjCommDB.Xml初期設定.Xml担当Level)
        gintIniメンテMode = CInt(gobjCommDB.Xml初期設定.XmlメンテMode)
        gblnIni実行chk = CBool(gobjCommDB.Xml初期設定.Xml実行チェック)
        gintIniSuperPassWord = CInt(gobjCommDB.Xml初期設定.XmlSuperPassWord)
        gintIniPrintNo = CInt(gobjCommDB.Xml初期設定.XmlPrintNo)
        gintIni検索 = CInt(gobjCommDB.Xml初期設定.Xml検索)
        gintIni処理店舗 = CInt(gobjCommDB.Xml初期設定.Xml処理店舗)
        gintIni週開始曜日 = CInt(gobjCommDB.Xml初期設定.Xml週開始曜日)
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni合計検証 = CInt(gobjCommDB.Xml初期設定.Xml合計検証)
        gintIni複数実行 = CInt(gobjCommDB.Xml初期設定.Xml複数実行)
        gintIni履歴実行 = CInt(gobjCommDB.Xml初期設定.Xml履歴実行)
        gintIniMATE = CInt(gobjCommDB.Xml初期設定.XmlMATE)
        gintIni発仕分配 = CInt(gobjCommDB.Xml初期設定.Xml発仕分配)
        gintIni伝票変更Pass = CInt(gobjCommDB.Xml初期設定.Xml伝票変更Pass)
        gintIni伝票削除Pass = CInt(gobjCommDB.Xml初期設定.Xml伝票削除Pass)
        gintIni下代表示 = CInt(gobjCommDB.Xml初期設定.Xml下代表示)
        Return True

    End Function
    ''' <summary>
    ''' Returns "" on success or a Japanese message on failure; the caller must check the string,
    ''' because this function neither shows nor ends anything itself. A failure partway through
    ''' leaves the globals set before that point already changed.
    ''' </summary>
    Public Function fncInitDB() As String

        'データベースのオープン
        If gobjCommDB.pfcDBOpen() = False Then         'DBオープン
            Return "データベースに接続できませんでした。強制終了いたします。"
        End If
        gobjCommDB.mblnMsgBox禁止 = True

        ' Every helper receives the same connection object, so all table access in the program
        ' runs on one shared Oracle session.
        gobjHACF.mcnnMate = gobjCommDB.mcnnMate
        gobjTNATZ.mcnnMate = gobjCommDB.mcnnMate
        gobjIDOTZ.mcnnMate = gobjCommDB.mcnnMate
        gobjSITZ.mcnnMate = gobjCommDB.mcnnMate
        gobjURTZ.mcnnMate = gobjCommDB.mcnnMate
        gobjHACY.mcnnMate = gobjCommDB.mcnnMate
        gobjTRTZ.mcnnMate = gobjCommDB.mcnnMate
        gobjRegMF.mcnnMate = gobjCommDB.mcnnMate
        gobjTENPO.mcnnMate = gobjCommDB.mcnnMate
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gobjSYOHN.mcnnMate = gobjCommDB.mcnnMate
        gobjSIIRE.mcnnMate = gobjCommDB.mcnnMate
        gobjSETMF.mcnnMate = gobjCommDB.mcnnMate
        gobjSYOHN_H.mcnnMate = gobjCommDB.mcnnMate
        gobjTaxmf.mcnnMate = gobjCommDB.mcnnMate
        gobjSystem.mcnnMate = gobjCommDB.mcnnMate
        gobjHinban.mcnnMate = gobjCommDB.mcnnMate
        gobjSName.mcnnMate = gobjCommDB.mcnnMate
        gobjKmf.mcnnMate = gobjCommDB.mcnnMate
        gobjMaker.mcnnMate = gobjCommDB.mcnnMate

        ' The helpers also share the one gobjCommDB instance, including the mblnMsgBox禁止 value set
        ' just above.
        gobjHACF.mobjcommDB = gobjCommDB
        gobjTNATZ.mobjcommDB = gobjCommDB
        gobjIDOTZ.mobjcommDB = gobjCommDB
        gobjSITZ.mobjcommDB = gobjCommDB
        gobjURTZ.mobjcommDB = gobjCommDB
        gobjHACY.mobjcommDB = gobjCommDB
        gobjTRTZ.mobjcommDB = gobjCommDB
        gobjRegMF.mobjcommDB = gobjCommDB
        gobjTENPO.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gobjSYOHN.mobjcommDB = gobjCommDB
        gobjSIIRE.mobjcommDB = gobjCommDB
        gobjSETMF.mobjcommDB = gobjCommDB
        gobjSYOHN_H.mobjcommDB = gobjCommDB
        gobjTaxmf.mobjcommDB = gobjCommDB
        gobjSystem.mobjcommDB = gobjCommDB
        gobjHinban.mobjcommDB = gobjCommDB
        gobjSName.mobjcommDB = gobjCommDB
        gobjKmf.mobjcommDB = gobjCommDB
        gobjMaker.mobjcommDB = gobjCommDB

        '実行時間取得
        gobjCommDB.pfcGetSysdate()
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        '商品_HSET用の初期設定
        With gobjSYOHN
            ' Gives the product helper the terminal number and program ID for its own records.
            .mintSyohnPR_TNMTNO = gintIni端末
            .mstrSyohnPR_PGMID = gstrPGMID
        End With

        'システム情報の読込
        With gobjSystem
            ' mudtSYSTM(0) is used both as the key going in (company) and as the result coming
            ' out, so it is cleared and the key set before fncシステム_get.
            .subシステム_Clear_All()
            .mudtSYSTM(0).mintKAISYA = gintIni会社
            If .fncシステム_get() = True Then
                gint端数処理 = .mudtSYSTM(0).mintHASU
                ' A zero or negative line limit keeps the default of 100 rather than setting a
                ' limit of 0.
                If 0 < .mudtSYSTM(0).mintSIDENGYO Then
                    gintMax仕入行番号 = .mudtSYSTM(0).mintSIDENGYO
                End If
                If 0 < .mudtSYSTM(0).mintIDDENGYO Then
                    gintMax移動行番号 = .mudtSYSTM(0).mintIDDENGYO
                End If
                If 0 < .mudtSYSTM(0).mintTADENGYO Then
                    gintMax棚卸行番号 = .mudtSYSTM(0).mintTADENGYO
                End If
                ' mintS_TIME is compared as HHmm with the current time. With S_TIME 2200 and the
                ' clock at 0930, the quit time is today's yyyyMMdd followed by 2200. At 2200
                ' exactly or later the test fails, so the quit time moves to tomorrow's date with
                ' 2200.
                If CInt(Format(Now, "HHmm")) < .mudtSYSTM(0).mintS_TIME Then
                    glngQuitDateTime = CLng(Format(Today, "yyyyMMdd")) * 10000 + .mudtSYSTM(0).mintS_TIME
                Else
                    glngQuitDateTime = CLng(Format(Today.AddDays(1), "yyyyMMdd")) * 10000 + .mudtSYSTM(0).mintS_TIME
                End If
                gstrDirJanal = .mudtSYSTM(0).mstrJANALDIR

                ' An empty or invalid directory makes CheckMakeDir return False, because
                ' CreateDirectory throws, and startup is then refused.
                If CheckMakeDir(gstrDirJanal) = False Then
                    Return "ジャーナル保存ディレクトリーが不正です。強制終了します。"
                End If

            Else
                Return "システムマスター情報の取得に失敗しました。強制終了します。"
            End If
        End With
        ' その他名称
        With gobjSName
            ' Every SNAME lookup below reuses mudtSNAME(0) as its key, so company, MAIN and SUB
            ' are all set again before each fncその他名_get call.
            .subその他名_Clear_All()
            '（arrudtSNAME（999,40,1)はｼｽﾃﾑ稼働中＝0:稼働中 1:固定
            '（arrudtSNAME（999,40）のvalue1 は、商品マスター保護区分　Value2：ｸﾞﾙｰﾌﾟ分類１保護区分　Value3：ｸﾞﾙｰﾌﾟ分類２保護区分
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 40
            ' Reset before the lookup so that a failed read leaves 0. Convert.ToInt32 on a Decimal
            ' rounds half to even, so 1.5 gives 2 and 2.5 gives 2.
            gintSyohnTenpoLock = 0
            If gobjSName.fncその他名_get() = True Then
                gintSyohnTenpoLock = System.Convert.ToInt32(gobjSName.mudtSNAME(0).mdecVALUE1)
            End If
            ' The lock value is stored in the product helper before the two mod売上共通 flag checks
            ' run.
            gobjSYOHN.mintSyohnTenpoLock = gintSyohnTenpoLock
            gblnCreateFlagSyohn = mod売上共通.CheckCreateFlagSyohn()
            gblnUpdateFlagSyohn = mod売上共通.CheckUpdateFlagSyohn()

            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 49
            gblnColorNameType = False
            ' And evaluates both operands (not short-circuit). The flag becomes True only when the
            ' read succeeds and VALUE1 is above 0; a VALUE1 of 0 or less leaves it False.
            If (gobjSName.fncその他名_get() = True) And (0 < gobjSName.mudtSNAME(0).mdecVALUE1) Then
                gblnColorNameType = True
            End If

            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 50
            gblnSizeNameType = False
            If (gobjSName.fncその他名_get() = True) And (0 < gobjSName.mudtSNAME(0).mdecVALUE1) Then
                gblnSizeNameType = True
            End If

            '---処理日
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 57
            gblnUseHT処理日 = False
            If (gobjSName.fncその他名_get() = True) And (0 < gobjSName.mudtSNAME(0).mdecVALUE1) Then
                gblnUseHT処理日 = True
            End If

            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 95
            gblnMate2UseSyohn = False
            If (gobjSName.fncその他名_get() = True) And (0 < gobjSName.mudtSNAME(0).mdecVALUE1) Then
                gblnMate2UseSyohn = True
            End If

            '外部処理呼出のプログラム名取得
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 173
            ' gdec呼出間隔 is not reset here, so when the row is missing it keeps whatever value it
            ' held before.
            gdec外部呼出 = 0 : gstr外部呼出プログラム = ""
            If gobjSName.fncその他名_get() = True Then
                gdec外部呼出 = gobjSName.mudtSNAME(0).mdecVALUE1 : gdec呼出間隔 = gobjSName.mudtSNAME(0).mdecVALUE2
                ' An interval of 0 in the row becomes 10.
                If gdec呼出間隔 = 0 Then
                    gdec呼出間隔 = 10
                End If
                gstr外部呼出プログラム = Trim(gobjSName.mudtSNAME(0).mstrNM2)
                ' A Decimal 1 (1.0 included) requires NM2 to be a non-empty path to an existing
                ' file, otherwise startup fails. A value of 0 clears the program name, and any
                ' other value, such as 2 or 0.5, turns the call off entirely.
                Select Case gdec外部呼出
                    Case 1
                        If gstr外部呼出プログラム = "" Then
                            Return "SNAME（999,173）　Value1=1　の場合は　NM2　は必須です。強制終了します。"
                        End If
                        If System.IO.File.Exists(gstr外部呼出プログラム) = False Then
                            Return "SNAME（999,173）　NM2(" & gstr外部呼出プログラム & ")が存在しません。強制終了します。"
                        End If
                    Case 0
                        gstr外部呼出プログラム = ""
                    Case Else
                        gdec外部呼出 = 0 : gstr外部呼出プログラム = ""
                End Select
            End If

            '原価・売価の４捨五入方法を取得
            gintRound仕入_原価 = 0 : gintRound仕入_売価 = 0
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 302
            If gobjSName.fncその他名_get() = True Then
                ' CInt on a Decimal also rounds half to even, so a VALUE1 of 2.5 is stored as 2.
                gintRound仕入_原価 = CInt(gobjSName.mudtSNAME(0).mdecVALUE1)
                gintRound仕入_売価 = CInt(gobjSName.mudtSNAME(0).mdecVALUE2)
            End If
            gintRound移動_原価 = 0 : gintRound移動_売価 = 0
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 303
            If gobjSName.fncその他名_get() = True Then
                gintRound移動_原価 = CInt(gobjSName.mudtSNAME(0).mdecVALUE1)
                gintRound移動_売価 = CInt(gobjSName.mudtSNAME(0).mdecVALUE2)
            End If
            gintRound売上_原価 = 0 : gintRound売上_売価 = 0
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 304
            If gobjSName.fncその他名_get() = True Then
                gintRound売上_原価 = CInt(gobjSName.mudtSNAME(0).mdecVALUE1)
                gintRound売上_売価 = CInt(gobjSName.mudtSNAME(0).mdecVALUE2)
            End If
            gintRound棚卸_原価 = 0 : gintRound棚卸_売価 = 0
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 305
            If gobjSName.fncその他名_get() = True Then
                gintRound棚卸_原価 = CInt(gobjSName.mudtSNAME(0).mdecVALUE1)
                gintRound棚卸_売価 = CInt(gobjSName.mudtSNAME(0).mdecVALUE2)
            End If

            '値引計算使用かを取得
            gbln値引計算 = False
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 308
            ' The same both-sided And pattern: the flag is True only for a successful read with
            ' VALUE1 above 0.
            If (gobjSName.fncその他名_get() = True) And (0 < gobjSName.mudtSNAME(0).mdecVALUE1) Then
                gbln値引計算 = True
            End If

        End With
        ' The empty string is the only success signal for the caller.
        Return ""
    End Function
    ''' <summary>
    ''' Returns True when the directory already exists or could be created; CreateDirectory also
    ''' creates any missing parent directories. Any exception is logged and gives False. The ByRef
    ''' argument is never changed.
    ''' </summary>
    Public Function CheckMakeDir(ByRef strDir As String) As Boolean
        Dim blnRtn As Boolean = False

        Try
            If System.IO.Directory.Exists(strDir) = False Then
                System.IO.Directory.CreateDirectory(strDir)
            End If
            blnRtn = True
        Catch ex As Exception
            Write_Log("MakeDir", "■ Failure  Dir = " & strDir)
        End Try
        Return blnRtn
    End Function
    ''' <summary>
    ''' Appends one line to a daily file named LOG_PATH\yyyyMMdd_&lt;assembly name&gt;.LOG, with the
    ''' function name padded left-aligned to 18 characters. File errors are swallowed so that
    ''' logging never stops the caller.
    ''' </summary>
    Public Sub Write_Log(ByVal strFunction As String, ByVal strMessage As String)
        Dim strLogFile As String = gstrIniLOG_PATH & "\" & Today.ToString("yyyyMMdd_") & My.Application.Info.AssemblyName & ".LOG"
        Dim strLogMessage As String = String.Format("{0:yyyy/MM/dd HH:mm:ss}  {1,-18}", Now, strFunction) & strMessage & vbCrLf

        Try
            ' Encoding.Default writes with the system's default code page rather than UTF-8.
            My.Computer.FileSystem.WriteAllText(strLogFile, strLogMessage, True, System.Text.Encoding.Default)
        Catch
        End Try
        ' The list is cleared only once it holds more than 500 entries. A count of 500 still gets
        ' one more line, so it peaks at 501 and then drops to 1.
        If glstBoxLog.Items.Count > 500 Then
            glstBoxLog.Items.Clear()
        End If
        glstBoxLog.Items.Add(Format(Now, "yyyy/MM/dd HH:mm:ss") & "  " & strMessage)
        glstBoxLog.Refresh()

    End Sub

    ''' <summary>
    ''' Deletes files in the top level of the folder whose names match the pattern and begin with a
    ''' numeric date-like prefix older than the given threshold. A missing folder returns silently,
    ''' and deletion errors are not caught.
    ''' </summary>
    Public Sub DeleteOldyyyyMMddFile(ByVal strSerchDir As String, ByVal strFileType As String, ByVal intOldyyyyMMdd As Integer)
        Dim intPos As Integer
        Dim strSuffix As String = strFileType.Replace("*", "")
        Dim fileInfo As System.IO.FileInfo

        If System.IO.Directory.Exists(strSerchDir) <> True Then
            Exit Sub
        End If

        For Each strfilepath As String In My.Computer.FileSystem.GetFiles(strSerchDir, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, strFileType)
            fileInfo = My.Computer.FileSystem.GetFileInfo(strfilepath)
            ' IndexOf finds the first place the suffix appears. For "12345678-SEND-TEN.CSV" with
            ' suffix "-SEND-TEN.CSV", intPos is 8, so the prefix is "12345678".
            intPos = fileInfo.Name.IndexOf(strSuffix)
            ' The prefix must be at least 8 characters long and numeric as a whole. Only its first
            ' 8 characters are then compared, so "1234567899" is compared as 12345678.
            If (7 < intPos) AndAlso (IsNumeric(fileInfo.Name.Substring(0, intPos))) Then
                If (CInt(Val(fileInfo.Name.Substring(0, 8))) < intOldyyyyMMdd) Then
                    My.Computer.FileSystem.DeleteFile(strfilepath)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns the affected-row count, or -1 after logging the SQL and error text. It runs on the
    ''' shared connection, with no transaction set here.
    ''' </summary>
    Public Function fncExecuteNonQuery(strSQL As String) As Integer
        Dim cmdExecute As New OracleCommand
        Dim rtn As Integer = 0
        Try
            With cmdExecute
                .CommandType = CommandType.Text
                .CommandText = strSQL
                .Connection = gobjCommDB.mcnnMate
            End With
            rtn = cmdExecute.ExecuteNonQuery()
        Catch ex As Exception
            Write_Log("ExecuteNonQuery", "■SqlExecute Failure  SQL = " & strSQL & "  " & ex.Message)
            rtn = (-1)
        End Try
        Return rtn
    End Function
    ''' <summary>
    ''' Returns the first column of the first row as an Integer. The result is 0 when no rows come
    ''' back and -1 on any exception, including a NULL value, because CInt throws on DBNull.
    ''' </summary>
    Public Function fncExecuteRead(strSQL As String) As Integer
        Dim cmdExecute As New OracleCommand
        Dim dtrRead As OracleDataReader = Nothing
        Dim rtn As Integer = 0
        Try
            With cmdExecute
                .CommandType = CommandType.Text
                .CommandText = strSQL
                .Connection = gobjCommDB.mcnnMate
            End With
            dtrRead = cmdExecute.ExecuteReader()
            With dtrRead
                If .Read = True Then
                    rtn = CInt(.Item(0))
                End If
            End With
            dtrRead.Close()
        Catch ex As Exception
            ' The reader is closed on the error path too, so the shared connection is not left
            ' with an open reader.
            If dtrRead IsNot Nothing Then dtrRead.Close()
            rtn = (-1)
            Write_Log("ExecuteRead", "■SqlRead Failure  SQL = " & strSQL & "  " & ex.Message)
        End Try
        Return rtn
    End Function
    ''' <summary>
    ''' Loads the MAIN 75 rows of SNAME for every company into dtb, with NULL columns read as 0 and
    ''' rows ordered by company then SUB. A failure is only logged, and the caller is not told.
    ''' </summary>
    Public Sub GetConvertBumon(ByRef dtb As DataTable)
        Dim str As String

        ' Rows are cleared first, so data from an earlier load never mixes with the new result;
        ' the columns are kept.
        dtb.Rows.Clear()

        str = "select "
        str += "  nvl(KAISYA, 0) as KAISYA "
        str += " ,nvl(SUB,    0) as SUB "
        str += " ,nvl(VALUE1, 0) as VALUE1 "
        str += " from SNAME "
        str += " where "
        str += "   MAIN   = 75 "
        str += " order by KAISYA, SUB "
        If Not gobjTENPO.pfcSQL_DataTable_EXEC(str, dtb) Then
            Write_Log("ExecuteRead", "■GetConvertBumon Failure  SQL = " & str)
        End If
    End Sub

End Module
