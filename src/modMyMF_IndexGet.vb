' Keeps code-to-name lookup tables as module-level DataTables and binds them to combo boxes. Each
' loader creates its table on first use with an Integer primary key CD and a String column NM, has
' a data object fill it for the current company, and, if a ComboBox is passed, sets the table as
' its data source showing NM. fncGetNM_MyTable then finds a code's name through that primary key.
Option Strict On
Option Explicit On
Module modMyMF_IndexGet
    ''' <summary>
    ''' Returned by fncGetNM_MyTable when a code is not in the table, which covers a code of 0 as
    ''' well as a missing record.
    ''' </summary>
    Public Const C_NM_NG As String = "未登録" 'CDが０やデータ無しを含む

    Public gdtbTENPO As DataTable 'DEFAULT 先頭から読込み
    Public gdtbSIIRE As DataTable
    Public gdtbTANTO As DataTable
    Public gdtbBUMON As DataTable
    Public gdtbCOLOR As DataTable
    Public gdtbSIZE As DataTable
    Public gdtb季節 As DataTable

#Region "店舗マスタ 2006/01/11"
    ''' <summary>
    ''' 店舗マスタ 2006/01/11
    ''' </summary>
    ''' <param name="ctrl"></param>
    ''' <remarks></remarks>
    Public Sub subMF_Index_Get_Tenpo(Optional ByRef ctrl As ComboBox = Nothing)
        Dim Cols(0) As DataColumn
        ' The table is built once; later calls pass the same instance back to the fill method
        ' instead of creating a new one.
        If gdtbTENPO Is Nothing Then
            gdtbTENPO = New DataTable
            Cols(0) = gdtbTENPO.Columns.Add("CD", GetType(Integer))
            gdtbTENPO.PrimaryKey = Cols
            gdtbTENPO.Columns.Add("NM", GetType(String))
        End If
        With gobjTENPO
            .mintKAISYA = gintNowKaisya
            .fncSQL_DataTable_Index_Get(gdtbTENPO)
        End With
        If Not ctrl Is Nothing Then
            With ctrl
                .DataSource = gdtbTENPO
                .DisplayMember = "NM"
            End With
        End If
    End Sub

#End Region ''店舗マスタ 2006/01/11

#Region "仕入先"
    ''' <summary>
    ''' サブマスタ 2006/01/11
    ''' </summary>
    ''' <param name="ctrl"></param>
    ''' <remarks></remarks>
    Public Sub subMF_Index_Get_その他名(ByRef dtb As DataTable, ByVal intMainKey As Integer, Optional ByRef ctrl As ComboBox = Nothing)
        Dim Cols(0) As DataColumn
        Dim intMin As Long = 1
        Dim intMax As Long = 0

        ' dtb is ByRef, so a table created here is handed back to the caller's variable, such as
        ' one of the gdtb fields, and reused on the next call.
        If dtb Is Nothing Then
            dtb = New DataTable
            Cols(0) = dtb.Columns.Add("CD", GetType(Integer))
            dtb.PrimaryKey = Cols
            dtb.Columns.Add("NM", GetType(String))
        End If
        With gobjSName
            .mintKaisya = gintNowKaisya
            .fncMainDBTable(dtb, intMainKey, intMin, intMax)
        End With
        If Not ctrl Is Nothing Then
            With ctrl
                .DataSource = dtb
                .DisplayMember = "NM"
            End With
        End If

    End Sub

#End Region ''仕入先

#Region "その他 指定名取得"
    ''' <summary>
    ''' その他 指定名取得:'DataTableと値を指定し表示用の名称を取得する
    ''' </summary>
    ''' <param name="dtb"></param>
    ''' <param name="objCD"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function fncGetNM_MyTable(ByVal dtb As DataTable, ByVal objCD As Object) As String
        Dim DR As DataRow
        Dim Finds(0) As Object
        Dim strRtn As String = C_NM_NG

        ' A missing table returns an empty string, which differs from C_NM_NG returned for an
        ' unknown code.
        If dtb Is Nothing Then Return ""
        Finds(0) = objCD
        ' Rows.Find needs the primary key that the loaders set on CD, and objCD must convert to
        ' that Integer key.
        DR = dtb.Rows.Find(Finds)
        If Not DR Is Nothing Then
            strRtn = DR("NM").ToString
        End If
        Return strRtn
    End Function 'fncGetNM_MyTable
#End Region

End Module
