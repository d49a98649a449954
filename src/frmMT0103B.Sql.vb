' Builds the text of SELECT statements that read rows for program id 'MT0103' from a set of
' tables, and declares two structures that hold string settings. Eight of the builders reshape
' their table into one shared column list: KUBUN, DELFLAG, CD_01, CD_02, NUM_01 to NUM_20 and
' CHR_01 to CHR_08. Columns a table lacks are filled with constants, so rows from any of them
' share the same column names and positions, and KUBUN tells which builder produced a row. The
' SFSCKEY builder uses its own layout and attaches a per-pattern row count to each row. None of
' the functions opens a connection or runs a statement; each only returns SQL text.
Partial Public Class frmMT0103B
    Inherits System.Windows.Forms.Form

#Region "DB関連"
    '--------------------------------------
    'SQL作成 SSYOHN
    '--------------------------------------
    Private Function fncMakeSQL_SSYOHN(ByVal intKaisya As Integer, ByVal intTenpo As Integer) As String
        ' Filters on both company and store, as SMIXMT, STOKBI and SFSCKEY do; SBUMON, STANTO,
        ' SSNAME, SKMF and SBUNRI filter on company only.
        Dim strSQL As String

        ' Starting from an empty string lets every following line use the same append form. Each
        ' fragment begins with a space, so adjacent fragments never run tokens together.
        strSQL = ""
        strSQL = strSQL & " SELECT "
        ' KUBUN is a different constant for each builder: 1 here, 2 SBUMON, 3 STANTO, 4 SSNAME, 5
        ' SKMF, 6 SMIXMT, 7 STOKBI and 8 SBUNRI. Changing one would mislabel this table's rows for
        ' anything that tells rows apart by KUBUN.
        strSQL = strSQL & "                1   AS KUBUN"
        ' NVL swaps a NULL column for the given default, so a missing numeric value reads as 0 and
        ' a missing text value reads as a single space. The aliased columns therefore never come
        ' back NULL from this query.
        strSQL = strSQL & " ,NVL(DELFLAG  ,0 ) AS DELFLAG"
        ' CD and SCD give this table two code slots. STOKBI is the only other store-filtered
        ' builder that fills CD_02 from data.
        strSQL = strSQL & " ,NVL(CD       ,0 ) AS CD_01"
        strSQL = strSQL & " ,NVL(SCD      ,0 ) AS CD_02"
        strSQL = strSQL & " ,NVL(BUMON    ,0 ) AS NUM_01"
        strSQL = strSQL & " ,NVL(CLASS    ,0 ) AS NUM_02"
        strSQL = strSQL & " ,NVL(MAKER    ,0 ) AS NUM_03"
        strSQL = strSQL & " ,NVL(MAKER    ,0 ) AS NUM_04"
        strSQL = strSQL & " ,NVL(KISETU   ,0 ) AS NUM_05"
        strSQL = strSQL & " ,NVL(URITAX   ,0 ) AS NUM_06"
        strSQL = strSQL & " ,NVL(DKIN     ,0 ) AS NUM_07"
        strSQL = strSQL & " ,NVL(DKINS    ,0 ) AS NUM_08"
        ' TRUNC(...,0) drops the fractional part after the NULL default is applied, so 1234.56
        ' becomes 1234 and -7.9 becomes -7. UKINS, TEIKA and TUKIN get the same treatment, while
        ' the other numeric columns pass through unchanged.
        strSQL = strSQL & " ,TRUNC(NVL(UKIN ,0), 0) AS NUM_09"
        strSQL = strSQL & " ,TRUNC(NVL(UKINS ,0), 0) AS NUM_10"
        strSQL = strSQL & " ,NVL(ITAK     ,0 ) AS NUM_11"
        strSQL = strSQL & " ,NVL(NKUBN1   ,0 ) AS NUM_12"
        strSQL = strSQL & " ,NVL(MENKUBN  ,0 ) AS NUM_13"
        strSQL = strSQL & " ,NVL(SSDATE   ,0 ) AS NUM_14"
        strSQL = strSQL & " ,NVL(MIX      ,0 ) AS NUM_15"
        strSQL = strSQL & " ,TRUNC(NVL(TEIKA ,0), 0) AS NUM_16"
        strSQL = strSQL & " ,TRUNC(NVL(TUKIN ,0), 0) AS NUM_17"
        strSQL = strSQL & " ,NVL(IRISUU   ,0 ) AS NUM_18"
        strSQL = strSQL & " ,NVL(NKUBN2   ,0 ) AS NUM_19"
        strSQL = strSQL & " ,NVL(PBAISU   ,0 ) AS NUM_20"
        strSQL = strSQL & " ,NVL(NM     ,' ' ) AS CHR_01"
        strSQL = strSQL & " ,NVL(KANA   ,' ' ) AS CHR_02"
        strSQL = strSQL & " ,NVL(HINBAN ,' ' ) AS CHR_03"
        strSQL = strSQL & " ,NVL(COLOR  ,' ' ) AS CHR_04"
        strSQL = strSQL & " ,NVL(SSIZE  ,' ' ) AS CHR_05"
        ' CHR_06 and CHR_07 are filled with a literal of spaces because this table supplies
        ' nothing for them. The shared layout still needs all eight CHR columns in order.
        strSQL = strSQL & " ,       '      '   AS CHR_06"
        strSQL = strSQL & " ,       '      '   AS CHR_07"
        ' NM is selected a second time as CHR_08, so CHR_01 and CHR_08 carry the same value for
        ' rows from this table.
        strSQL = strSQL & " ,NVL(NM     ,' ' ) AS CHR_08"
        strSQL = strSQL & " FROM SSYOHN "
        ' The Integer arguments are written straight into the text through ToString, so a fresh
        ' statement is built for each company and store rather than using bind parameters.
        strSQL = strSQL & " WHERE KAISYA = " & intKaisya.ToString
        strSQL = strSQL & "   AND TENPO = " & intTenpo.ToString
        ' The program id is fixed in the text, so only rows tagged 'MT0103' are returned, whatever
        ' company and store are passed.
        strSQL = strSQL & "   AND PGMID = 'MT0103'"

        ' Assigning to the function name sets the return value; there is no other exit path.
        fncMakeSQL_SSYOHN = strSQL

    End Function

    '--------------------------------------
    'SQL作成 SMIXMT
    '--------------------------------------
    Private Function fncMakeSQL_SMIXMT(ByVal intKaisya As Integer, ByVal intTenpo As Integer) As String
        ' Uses the same company, store and program filter as SSYOHN. This table fills only CD_01,
        ' NUM_01 to NUM_10 and CHR_01, and every other slot is a constant.
        Dim strSQL As String

        strSQL = ""
        strSQL = strSQL & " SELECT "
        strSQL = strSQL & "                6   AS KUBUN"
        strSQL = strSQL & " ,NVL(DELFLAG  ,0 ) AS DELFLAG"
        strSQL = strSQL & " ,NVL(CD       ,0 ) AS CD_01"
        ' CD_02 is a constant 0, so the pair CD_01, CD_02 for a row from this table always has 0
        ' as its second member.
        strSQL = strSQL & " ,              0   AS CD_02"
        ' STRDATE, ENDDATE, STRTIME and ENDTIME occupy NUM_01 to NUM_04 both here and in STOKBI,
        ' so the first four numeric slots line up between those two builders.
        strSQL = strSQL & " ,NVL(STRDATE  ,0 ) AS NUM_01"
        strSQL = strSQL & " ,NVL(ENDDATE  ,0 ) AS NUM_02"
        strSQL = strSQL & " ,NVL(STRTIME  ,0 ) AS NUM_03"
        strSQL = strSQL & " ,NVL(ENDTIME  ,0 ) AS NUM_04"
        ' The three KOSU/KIN pairs alternate, with NUM_05/NUM_06 holding the first pair,
        ' NUM_07/NUM_08 the second and NUM_09/NUM_10 the third.
        strSQL = strSQL & " ,NVL(KOSU1    ,0 ) AS NUM_05"
        strSQL = strSQL & " ,NVL(KIN1     ,0 ) AS NUM_06"
        strSQL = strSQL & " ,NVL(KOSU2    ,0 ) AS NUM_07"
        strSQL = strSQL & " ,NVL(KIN2     ,0 ) AS NUM_08"
        strSQL = strSQL & " ,NVL(KOSU3    ,0 ) AS NUM_09"
        strSQL = strSQL & " ,NVL(KIN3     ,0 ) AS NUM_10"
        ' Zeros fill NUM_11 to NUM_20 so that the column count and order match the shared layout.
        ' Dropping any of these would shift every later column.
        strSQL = strSQL & " ,              0   AS NUM_11"
        strSQL = strSQL & " ,              0   AS NUM_12"
        strSQL = strSQL & " ,              0   AS NUM_13"
        strSQL = strSQL & " ,              0   AS NUM_14"
        strSQL = strSQL & " ,              0   AS NUM_15"
        strSQL = strSQL & " ,              0   AS NUM_16"
        strSQL = strSQL & " ,              0   AS NUM_17"
        strSQL = strSQL & " ,              0   AS NUM_18"
        strSQL = strSQL & " ,              0   AS NUM_19"
        strSQL = strSQL & " ,              0   AS NUM_20"
        strSQL = strSQL & " ,NVL(NM     ,' ' ) AS CHR_01"
        strSQL = strSQL & " ,       '      '   AS CHR_02"
        strSQL = strSQL & " ,       '      '   AS CHR_03"
        strSQL = strSQL & " ,       '      '   AS CHR_04"
        strSQL = strSQL & " ,       '      '   AS CHR_05"
        strSQL = strSQL & " ,       '      '   AS CHR_06"
        strSQL = strSQL & " ,       '      '   AS CHR_07"
        strSQL = strSQL & " ,       '      '   AS CHR_08"
        strSQL = strSQL & " FROM SMIXMT "
        strSQL = strSQL & " WHERE KAISYA = " & intKaisya.ToString
        strSQL = strSQL & "   AND TENPO = " & intTenpo.ToString
        strSQL = strSQL & "   AND PGMID = 'MT0103'"

        fncMakeSQL_SMIXMT = strSQL

    End Function

    '--------------------------------------
    'SQL作成 STOKBI
    '--------------------------------------
    Private Function fncMakeSQL_STOKBI(ByVal intKaisya As Integer, ByVal intTenpo As Integer) As String
        ' Uses the company, store and program filter as above. CD_01 comes from JAN and CD_02 from
        ' CD, whereas the other builders that read CD put it in CD_01.
        Dim strSQL As String

        strSQL = ""
        strSQL = strSQL & " SELECT "
        strSQL = strSQL & "                7   AS KUBUN"
        strSQL = strSQL & " ,NVL(DELFLAG  ,0 ) AS DELFLAG"
        strSQL = strSQL & " ,NVL(JAN      ,0 ) AS CD_01"
        strSQL = strSQL & " ,NVL(CD       ,0 ) AS CD_02"
        strSQL = strSQL & " ,NVL(STRDATE  ,0 ) AS NUM_01"
        strSQL = strSQL & " ,NVL(ENDDATE  ,0 ) AS NUM_02"
        strSQL = strSQL & " ,NVL(STRTIME  ,0 ) AS NUM_03"
        strSQL = strSQL & " ,NVL(ENDTIME  ,0 ) AS NUM_04"
        ' UKIN is truncated to a whole number as in SSYOHN, while DKIN and MIX are passed through
        ' as stored.
        strSQL = strSQL & " ,TRUNC(NVL(UKIN ,0), 0) AS NUM_05"
        strSQL = strSQL & " ,NVL(DKIN     ,0 ) AS NUM_06"
        strSQL = strSQL & " ,NVL(MIX      ,0 ) AS NUM_07"
        strSQL = strSQL & " ,              0   AS NUM_08"
        strSQL = strSQL & " ,              0   AS NUM_09"
        strSQL = strSQL & " ,              0   AS NUM_10"
        strSQL = strSQL & " ,              0   AS NUM_11"
        strSQL = strSQL & " ,              0   AS NUM_12"
        strSQL = strSQL & " ,              0   AS NUM_13"
        strSQL = strSQL & " ,              0   AS NUM_14"
        strSQL = strSQL & " ,              0   AS NUM_15"
        strSQL = strSQL & " ,              0   AS NUM_16"
        strSQL = strSQL & " ,              0   AS NUM_17"
        strSQL = strSQL & " ,              0   AS NUM_18"
        strSQL = strSQL & " ,              0   AS NUM_19"
        strSQL = strSQL & " ,              0   AS NUM_20"
        ' No text columns are read from this table, so all eight CHR slots hold the space literal.
        strSQL = strSQL & " ,       '      '   AS CHR_01"
        strSQL = strSQL & " ,       '      '   AS CHR_02"
        strSQL = strSQL & " ,       '      '   AS CHR_03"
        strSQL = strSQL & " ,       '      '   AS CHR_04"
        strSQL = strSQL & " ,       '      '   AS CHR_05"
        strSQL = strSQL & " ,       '      '   AS CHR_06"
        strSQL = strSQL & " ,       '      '   AS CHR_07"
        strSQL = strSQL & " ,       '      '   AS CHR_08"
        strSQL = strSQL & " FROM STOKBI "
        strSQL = strSQL & " WHERE KAISYA = " & intKaisya.ToString
        strSQL = strSQL & "   AND TENPO = " & intTenpo.ToString
        strSQL = strSQL & "   AND PGMID = 'MT0103'"

        fncMakeSQL_STOKBI = strSQL

    End Function

    '--------------------------------------
    'SQL作成 SBUMON
    '--------------------------------------
    Private Function fncMakeSQL_SBUMON(ByVal intKaisya As Integer) As String
        ' Takes only the company, so the statement has no TENPO condition and returns rows for
        ' every store of that company.
        Dim strSQL As String

        strSQL = ""
        strSQL = strSQL & " SELECT "
        strSQL = strSQL & "                2   AS KUBUN"
        strSQL = strSQL & " ,NVL(DELFLAG  ,0 ) AS DELFLAG"
        strSQL = strSQL & " ,NVL(CD       ,0 ) AS CD_01"
        strSQL = strSQL & " ,              0   AS CD_02"
        ' Seventeen table columns fill NUM_01 to NUM_17 in the order written, leaving NUM_18 to
        ' NUM_20 as zeros.
        strSQL = strSQL & " ,NVL(GRUP     ,0 ) AS NUM_01"
        strSQL = strSQL & " ,NVL(BKUBN2   ,0 ) AS NUM_02"
        strSQL = strSQL & " ,NVL(GENKARITU,0 ) AS NUM_03"
        strSQL = strSQL & " ,NVL(IKUBN    ,0 ) AS NUM_04"
        strSQL = strSQL & " ,NVL(ISIIRE   ,0 ) AS NUM_05"
        strSQL = strSQL & " ,NVL(KRRKI    ,0 ) AS NUM_06"
        strSQL = strSQL & " ,NVL(KYKF     ,0 ) AS NUM_07"
        strSQL = strSQL & " ,NVL(ZKUBN    ,0 ) AS NUM_08"
        strSQL = strSQL & " ,NVL(URITAX   ,0 ) AS NUM_09"
        strSQL = strSQL & " ,NVL(BKUBN1   ,0 ) AS NUM_10"
        strSQL = strSQL & " ,NVL(NBRITU   ,0 ) AS NUM_11"
        strSQL = strSQL & " ,NVL(NBSDATE  ,0 ) AS NUM_12"
        strSQL = strSQL & " ,NVL(NBEDATE  ,0 ) AS NUM_13"
        strSQL = strSQL & " ,NVL(NKUBN2   ,0 ) AS NUM_14"
        strSQL = strSQL & " ,NVL(PBAISU   ,0 ) AS NUM_15"
        strSQL = strSQL & " ,NVL(MKUBN    ,0 ) AS NUM_16"
        strSQL = strSQL & " ,NVL(MENKUBN  ,0 ) AS NUM_17"
        strSQL = strSQL & " ,              0   AS NUM_18"
        strSQL = strSQL & " ,              0   AS NUM_19"
        strSQL = strSQL & " ,              0   AS NUM_20"
        ' NM and KANA fill CHR_01 and CHR_02, the same positions SSYOHN and SSNAME use for those
        ' two columns.
        strSQL = strSQL & " ,NVL(NM     ,' ' ) AS CHR_01"
        strSQL = strSQL & " ,NVL(KANA   ,' ' ) AS CHR_02"
        strSQL = strSQL & " ,       '      '   AS CHR_03"
        strSQL = strSQL & " ,       '      '   AS CHR_04"
        strSQL = strSQL & " ,       '      '   AS CHR_05"
        strSQL = strSQL & " ,       '      '   AS CHR_06"
        strSQL = strSQL & " ,       '      '   AS CHR_07"
        strSQL = strSQL & " ,       '      '   AS CHR_08"
        strSQL = strSQL & " FROM SBUMON "
        strSQL = strSQL & " WHERE KAISYA = " & intKaisya.ToString
        strSQL = strSQL & "   AND PGMID = 'MT0103'"

        fncMakeSQL_SBUMON = strSQL

    End Function
    '--------------------------------------
    'SQL作成 STANTO
    '--------------------------------------
    Private Function fncMakeSQL_STANTO(ByVal intKaisya As Integer) As String
        ' Filters on company only. TENPO is read into NUM_01 as data rather than used in the WHERE
        ' clause.
        Dim strSQL As String

        strSQL = ""
        strSQL = strSQL & " SELECT "
        strSQL = strSQL & "                3   AS KUBUN"
        strSQL = strSQL & " ,NVL(DELFLAG  ,0 ) AS DELFLAG"
        strSQL = strSQL & " ,NVL(CD       ,0 ) AS CD_01"
        strSQL = strSQL & " ,              0   AS CD_02"
        strSQL = strSQL & " ,NVL(TENPO    ,0 ) AS NUM_01"
        ' ANSYO and the FLG columns fill NUM_02 to NUM_16 one per slot, and LEVELNO lands in
        ' NUM_17. Code reading a particular column by position depends on this exact order.
        strSQL = strSQL & " ,NVL(ANSYO    ,0 ) AS NUM_02"
        strSQL = strSQL & " ,NVL(OPNFLG   ,0 ) AS NUM_03"
        strSQL = strSQL & " ,NVL(URIFLG   ,0 ) AS NUM_04"
        strSQL = strSQL & " ,NVL(HENFLG   ,0 ) AS NUM_05"
        strSQL = strSQL & " ,NVL(VIDFLG   ,0 ) AS NUM_06"
        strSQL = strSQL & " ,NVL(TENFLG   ,0 ) AS NUM_07"
        strSQL = strSQL & " ,NVL(CLSFLG   ,0 ) AS NUM_08"
        strSQL = strSQL & " ,NVL(JNLFLG   ,0 ) AS NUM_09"
        strSQL = strSQL & " ,NVL(MONFLG  ,0 ) AS NUM_10"
        strSQL = strSQL & " ,NVL(XPRFLG   ,0 ) AS NUM_11"
        strSQL = strSQL & " ,NVL(NIPFLG   ,0 ) AS NUM_12"
        strSQL = strSQL & " ,NVL(PRMFLG   ,0 ) AS NUM_13"
        strSQL = strSQL & " ,NVL(KAKFLG   ,0 ) AS NUM_14"
        strSQL = strSQL & " ,NVL(SYOFLG   ,0 ) AS NUM_15"
        strSQL = strSQL & " ,NVL(KANFLG   ,0 ) AS NUM_16"
        strSQL = strSQL & " ,NVL(LEVELNO  ,0 ) AS NUM_17"
        strSQL = strSQL & " ,              0   AS NUM_18"
        strSQL = strSQL & " ,              0   AS NUM_19"
        strSQL = strSQL & " ,              0   AS NUM_20"
        strSQL = strSQL & " ,NVL(NM     ,' ' ) AS CHR_01"
        strSQL = strSQL & " ,       '      '   AS CHR_02"
        strSQL = strSQL & " ,       '      '   AS CHR_03"
        strSQL = strSQL & " ,       '      '   AS CHR_04"
        strSQL = strSQL & " ,       '      '   AS CHR_05"
        strSQL = strSQL & " ,       '      '   AS CHR_06"
        strSQL = strSQL & " ,       '      '   AS CHR_07"
        strSQL = strSQL & " ,       '      '   AS CHR_08"
        strSQL = strSQL & " FROM STANTO "
        strSQL = strSQL & " WHERE KAISYA = " & intKaisya.ToString
        strSQL = strSQL & "   AND PGMID = 'MT0103'"

        fncMakeSQL_STANTO = strSQL

    End Function
    '--------------------------------------
    'SQL作成 SSNAME
    '--------------------------------------
    Private Function fncMakeSQL_SSNAME(ByVal intKaisya As Integer) As String
        ' Filters on company only. MAIN and SUB become CD_01 and CD_02, so both code slots carry
        ' table values here.
        Dim strSQL As String

        strSQL = ""
        strSQL = strSQL & " SELECT "
        strSQL = strSQL & "                4   AS KUBUN"
        strSQL = strSQL & " ,NVL(DELFLAG  ,0 ) AS DELFLAG"
        strSQL = strSQL & " ,NVL(MAIN     ,0 ) AS CD_01"
        strSQL = strSQL & " ,NVL(SUB      ,0 ) AS CD_02"
        ' Only VALUE1 and VALUE2 supply numeric data; NUM_03 onward are zeros.
        strSQL = strSQL & " ,NVL(VALUE1   ,0 ) AS NUM_01"
        strSQL = strSQL & " ,NVL(VALUE2   ,0 ) AS NUM_02"
        strSQL = strSQL & " ,              0   AS NUM_03"
        strSQL = strSQL & " ,              0   AS NUM_04"
        strSQL = strSQL & " ,              0   AS NUM_05"
        strSQL = strSQL & " ,              0   AS NUM_06"
        strSQL = strSQL & " ,              0   AS NUM_07"
        strSQL = strSQL & " ,              0   AS NUM_08"
        strSQL = strSQL & " ,              0   AS NUM_09"
        strSQL = strSQL & " ,              0   AS NUM_10"
        strSQL = strSQL & " ,              0   AS NUM_11"
        strSQL = strSQL & " ,              0   AS NUM_12"
        strSQL = strSQL & " ,              0   AS NUM_13"
        strSQL = strSQL & " ,              0   AS NUM_14"
        strSQL = strSQL & " ,              0   AS NUM_15"
        strSQL = strSQL & " ,              0   AS NUM_16"
        strSQL = strSQL & " ,              0   AS NUM_17"
        strSQL = strSQL & " ,              0   AS NUM_18"
        strSQL = strSQL & " ,              0   AS NUM_19"
        strSQL = strSQL & " ,              0   AS NUM_20"
        strSQL = strSQL & " ,NVL(NM     ,' ' ) AS CHR_01"
        strSQL = strSQL & " ,NVL(KANA   ,' ' ) AS CHR_02"
        strSQL = strSQL & " ,       '      '   AS CHR_03"
        strSQL = strSQL & " ,       '      '   AS CHR_04"
        strSQL = strSQL & " ,       '      '   AS CHR_05"
        strSQL = strSQL & " ,       '      '   AS CHR_06"
        strSQL = strSQL & " ,       '      '   AS CHR_07"
        strSQL = strSQL & " ,       '      '   AS CHR_08"
        strSQL = strSQL & " FROM SSNAME "
        strSQL = strSQL & " WHERE KAISYA = " & intKaisya.ToString
        strSQL = strSQL & "   AND PGMID = 'MT0103'"

        fncMakeSQL_SSNAME = strSQL

    End Function
    '--------------------------------------
    'SQL作成 SKMF
    '--------------------------------------
    Private Function fncMakeSQL_SKMF(ByVal intKaisya As Integer) As String
        ' Filters on company only. This is the only builder that fills all eight CHR columns from
        ' its table.
        Dim strSQL As String

        strSQL = ""
        strSQL = strSQL & " SELECT "
        strSQL = strSQL & "                5   AS KUBUN"
        strSQL = strSQL & " ,NVL(DELFLAG  ,0 ) AS DELFLAG"
        strSQL = strSQL & " ,NVL(CD       ,0 ) AS CD_01"
        ' CD_02 is the constant 1 here, where the other single-code builders put 0, so the second
        ' code for this KUBUN never reflects table data.
        strSQL = strSQL & " ,              1   AS CD_02"
        strSQL = strSQL & " ,NVL(CHIKU    ,0 ) AS NUM_01"
        ' TENPO is read into NUM_02 as data, and the query is not restricted by store.
        strSQL = strSQL & " ,NVL(TENPO    ,0 ) AS NUM_02"
        strSQL = strSQL & " ,NVL(TANTO    ,0 ) AS NUM_03"
        strSQL = strSQL & " ,NVL(NYUKAI   ,0 ) AS NUM_04"
        strSQL = strSQL & " ,NVL(RANK     ,0 ) AS NUM_05"
        strSQL = strSQL & " ,NVL(MEIFLG   ,0 ) AS NUM_06"
        strSQL = strSQL & " ,NVL(POINT    ,0 ) AS NUM_07"
        strSQL = strSQL & " ,NVL(UDATE    ,0 ) AS NUM_08"
        strSQL = strSQL & " ,NVL(PRANK    ,0 ) AS NUM_09"
        strSQL = strSQL & " ,NVL(YUKODATE ,0 ) AS NUM_10"
        strSQL = strSQL & " ,NVL(DMFLG    ,0 ) AS NUM_11"
        strSQL = strSQL & " ,              0   AS NUM_12"
        strSQL = strSQL & " ,              0   AS NUM_13"
        strSQL = strSQL & " ,              0   AS NUM_14"
        strSQL = strSQL & " ,              0   AS NUM_15"
        strSQL = strSQL & " ,              0   AS NUM_16"
        strSQL = strSQL & " ,              0   AS NUM_17"
        strSQL = strSQL & " ,              0   AS NUM_18"
        strSQL = strSQL & " ,              0   AS NUM_19"
        strSQL = strSQL & " ,              0   AS NUM_20"
        ' The text order differs from the other builders: KANA comes first and NM third, so CHR_01
        ' does not hold NM for this table.
        strSQL = strSQL & " ,NVL(KANA   ,' ' ) AS CHR_01"
        strSQL = strSQL & " ,NVL(TEL    ,' ' ) AS CHR_02"
        strSQL = strSQL & " ,NVL(NM     ,' ' ) AS CHR_03"
        strSQL = strSQL & " ,NVL(ZIPCD  ,' ' ) AS CHR_04"
        strSQL = strSQL & " ,NVL(ADDR1  ,' ' ) AS CHR_05"
        strSQL = strSQL & " ,NVL(ADDR2  ,' ' ) AS CHR_06"
        strSQL = strSQL & " ,NVL(KEITAI ,' ' ) AS CHR_07"
        strSQL = strSQL & " ,NVL(MEMO   ,' ' ) AS CHR_08"
        strSQL = strSQL & " FROM SKMF "
        strSQL = strSQL & " WHERE KAISYA = " & intKaisya.ToString
        strSQL = strSQL & "   AND PGMID = 'MT0103'"

        fncMakeSQL_SKMF = strSQL

    End Function
    '--------------------------------------
    'SQL作成 SBUNRI
    '--------------------------------------
    Private Function fncMakeSQL_SBUNRI(ByVal intKaisya As Integer) As String
        ' Filters on company only. Only CD and NM come from the table, and every NUM slot is 0.
        Dim strSQL As String

        strSQL = ""
        strSQL = strSQL & " SELECT "
        strSQL = strSQL & "                8   AS KUBUN"
        strSQL = strSQL & " ,NVL(DELFLAG  ,0 ) AS DELFLAG"
        strSQL = strSQL & " ,NVL(CD       ,0 ) AS CD_01"
        strSQL = strSQL & " ,              0   AS CD_02"
        strSQL = strSQL & " ,              0   AS NUM_01"
        strSQL = strSQL & " ,              0   AS NUM_02"
        strSQL = strSQL & " ,              0   AS NUM_03"
        strSQL = strSQL & " ,              0   AS NUM_04"
        strSQL = strSQL & " ,              0   AS NUM_05"
        strSQL = strSQL & " ,              0   AS NUM_06"
        strSQL = strSQL & " ,              0   AS NUM_07"
        strSQL = strSQL & " ,              0   AS NUM_08"
        strSQL = strSQL & " ,              0   AS NUM_09"
        strSQL = strSQL & " ,              0   AS NUM_10"
        strSQL = strSQL & " ,              0   AS NUM_11"
        strSQL = strSQL & " ,              0   AS NUM_12"
        strSQL = strSQL & " ,              0   AS NUM_13"
        strSQL = strSQL & " ,              0   AS NUM_14"
        strSQL = strSQL & " ,              0   AS NUM_15"
        strSQL = strSQL & " ,              0   AS NUM_16"
        strSQL = strSQL & " ,              0   AS NUM_17"
        strSQL = strSQL & " ,              0   AS NUM_18"
        strSQL = strSQL & " ,              0   AS NUM_19"
        strSQL = strSQL & " ,              0   AS NUM_20"
        strSQL = strSQL & " ,NVL(NM     ,' ' ) AS CHR_01"
        ' The filler literal here is a single space, not the six-space literal used by the other
        ' builders, so CHR_02 to CHR_08 from this query are one character long.
        strSQL = strSQL & " ,            ' '   AS CHR_02"
        strSQL = strSQL & " ,            ' '   AS CHR_03"
        strSQL = strSQL & " ,            ' '   AS CHR_04"
        strSQL = strSQL & " ,            ' '   AS CHR_05"
        strSQL = strSQL & " ,            ' '   AS CHR_06"
        strSQL = strSQL & " ,            ' '   AS CHR_07"
        strSQL = strSQL & " ,            ' '   AS CHR_08"
        strSQL = strSQL & " FROM SBUNRI "
        strSQL = strSQL & " WHERE KAISYA = " & intKaisya.ToString
        strSQL = strSQL & "   AND PGMID = 'MT0103'"

        fncMakeSQL_SBUNRI = strSQL

    End Function
    '--------------------------------------
    'SQL作成 SFSCKEY
    '--------------------------------------
    Private Function fncMakeSQL_SFSCKEY(ByVal intKaisya As Integer, ByVal intTenpo As Integer) As String
        ' Returns a layout different from the other builders: PATTERN, RECCNT, KUBN and COL01 to
        ' COL10. Rows from this query cannot be read with the shared CD/NUM/CHR names.
        Dim strSQL As String

        strSQL = ""
        ' The vbCrLf breaks only spread the statement over lines when it is printed. Where no
        ' break is added, as after "FROM SFSCKEY A", the leading space of the next fragment still
        ' keeps the tokens apart.
        strSQL = strSQL & " SELECT " & vbCrLf
        strSQL = strSQL & "  NVL(B.PATTERN,0 ) AS PATTERN" & vbCrLf
        strSQL = strSQL & " ,NVL(B.RECCNT ,0 ) AS RECCNT" & vbCrLf
        ' KUBN is the constant 60 and COL01 the constant 0 on every row. COL02 to COL06 carry
        ' numeric table columns.
        strSQL = strSQL & " ,              60  AS KUBN" & vbCrLf
        strSQL = strSQL & " ,              0   AS COL01" & vbCrLf
        strSQL = strSQL & " ,NVL(PAGE     ,0 ) AS COL02" & vbCrLf
        strSQL = strSQL & " ,NVL(KEY_NO   ,0 ) AS COL03" & vbCrLf
        strSQL = strSQL & " ,NVL(KEY_TYPE ,0 ) AS COL04" & vbCrLf
        strSQL = strSQL & " ,NVL(KEY_CD   ,0 ) AS COL05" & vbCrLf
        strSQL = strSQL & " ,NVL(KEY_VALUE,0 ) AS COL06" & vbCrLf
        ' The four text columns COL07 to COL10 use the literal '' as their NVL default rather than
        ' the single space used by the other builders.
        strSQL = strSQL & " ,NVL(BACKCOLOR,'') AS COL07" & vbCrLf
        strSQL = strSQL & " ,NVL(FORECOLOR,'') AS COL08" & vbCrLf
        strSQL = strSQL & " ,NVL(PRISET1  ,'') AS COL09" & vbCrLf
        strSQL = strSQL & " ,NVL(PRISET2  ,'') AS COL10" & vbCrLf
        strSQL = strSQL & " FROM SFSCKEY A"
        strSQL = strSQL & " INNER JOIN" & vbCrLf
        ' The derived table B counts rows per PATTERN under the same company, store and program
        ' filter as the outer query. For example, if pattern 2 has 30 key rows, each of those 30
        ' rows carries RECCNT 30 after the join.
        strSQL = strSQL & "(SELECT" & vbCrLf
        strSQL = strSQL & "  NVL(PATTERN  ,0 ) AS PATTERN" & vbCrLf
        strSQL = strSQL & " ,COUNT(*) AS RECCNT" & vbCrLf
        strSQL = strSQL & " FROM  SFSCKEY C" & vbCrLf
        strSQL = strSQL & " WHERE C.KAISYA = " & intKaisya.ToString
        strSQL = strSQL & "   AND C.TENPO  = " & intTenpo.ToString
        strSQL = strSQL & "   AND C.PGMID   = 'MT0103'" & vbCrLf
        strSQL = strSQL & " GROUP BY C.PATTERN" & vbCrLf
        strSQL = strSQL & ") B" & vbCrLf
        ' Joining on PATTERN attaches each pattern's count to that pattern's key rows.
        strSQL = strSQL & " ON   (A.PATTERN = B.PATTERN)" & vbCrLf
        strSQL = strSQL & " WHERE A.KAISYA  = " & intKaisya.ToString
        strSQL = strSQL & "   AND A.TENPO   = " & intTenpo.ToString
        strSQL = strSQL & "   AND A.PGMID   = 'MT0103'" & vbCrLf
        ' Sorting by pattern, then page, then key number returns one pattern's keys together in
        ' page order, with the keys inside a page in KEY_NO order.
        strSQL = strSQL & " ORDER BY B.PATTERN, A.PAGE, A.KEY_NO"

        ' The returned text holds line breaks, unlike the other builders, whose statements are
        ' single-line strings.
        fncMakeSQL_SFSCKEY = strSQL

    End Function

#End Region

    ''' <summary>
    ''' Every field is declared String. The structure does no conversion or checking, so any numeric
    ''' use of a field needs parsing by the code that reads it.
    ''' </summary>
    Public Structure HandyIni
        Public XmlMyPrinter As String
        Public XmlPort As String
        Public XmlBaudRate As String
        Public XmlModem As String
        Public XmlErrOK As String
        ''' <summary>
        ''' The 桁数_ fields from 区分 through 部門FLG are stored as text like the rest, and their order
        ''' here has no effect on how they are read.
        ''' </summary>
        Public Xml桁数_区分 As String
        Public Xml桁数_店番 As String
        Public Xml桁数_号機 As String
        Public Xml桁数_汎用 As String
        Public Xml桁数_JAN As String
        Public Xml桁数_数量 As String
        Public Xml桁数_日付 As String
        Public Xml桁数_時刻 As String
        Public Xml桁数_担当 As String
        Public Xml桁数_仕入先 As String
        Public Xml桁数_帳合先 As String
        Public Xml桁数_原価 As String
        Public Xml桁数_売価 As String
        Public Xml桁数_部門FLG As String
    End Structure

    ''' <summary>
    ''' A second plain holder of String fields, separate from HandyIni. As with any Structure, a
    ''' newly declared value starts with every String field set to Nothing until it is assigned.
    ''' </summary>
    Public Structure XmlData
        Public XmlRadioHandy As String
        Public XmlPos As String
        Public XmlFtpRoot As String
        Public XmlKaisya As String
        Public XmlShow As String
        Public XmlTenpoTitle As String
    End Structure

End Class
