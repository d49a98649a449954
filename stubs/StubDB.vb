' スタブの共通部品（メーカーのライブラリの代わりの一部）：行と構造体の対応と SQL の実行。
' フィールド名から接頭辞（mint, lng, dec …）を除いた名前が列名。SQL の :NAME は同じ列名のフィールドの値。
Imports System.Data.OracleClient
Imports System.Reflection
Imports System.Text.RegularExpressions

Friend Module StubDB

    Private ReadOnly mstrPrefix() As String = {"mint", "mlng", "mdec", "mstr", "mbln", "mdtm", "int", "lng", "dec", "Dec", "str", "bln", "dtm"}
    Private ReadOnly mdicColumns As New Dictionary(Of String, List(Of String))

    Friend Function ColumnOf(ByVal strField As String) As String
        For Each strPrefix As String In mstrPrefix
            If strField.StartsWith(strPrefix, StringComparison.Ordinal) AndAlso strField.Length > strPrefix.Length _
               AndAlso Not Char.IsLower(strField(strPrefix.Length)) Then
                Return strField.Substring(strPrefix.Length).ToUpperInvariant()
            End If
        Next
        Return strField.ToUpperInvariant()
    End Function

    ' 構造体（または Dictionary）の値を列名で引く
    Friend Function ValuesOf(ByVal objValues As Object) As Dictionary(Of String, Object)
        Dim dic As Dictionary(Of String, Object) = TryCast(objValues, Dictionary(Of String, Object))
        If dic IsNot Nothing Then Return dic
        dic = New Dictionary(Of String, Object)
        If objValues Is Nothing Then Return dic
        For Each fld As FieldInfo In objValues.GetType().GetFields(BindingFlags.Public Or BindingFlags.Instance)
            If Not fld.FieldType.IsArray Then dic(ColumnOf(fld.Name)) = fld.GetValue(objValues)
        Next
        Return dic
    End Function

    Private Function NewCommand(ByVal cnn As OracleConnection, ByVal strSQL As String, ByVal objValues As Object) As OracleCommand
        Dim cmd As New OracleCommand(strSQL, cnn)
        Dim dic As Dictionary(Of String, Object) = ValuesOf(objValues)
        Dim lstDone As New List(Of String)
        For Each m As Match In OracleCommand.mrgxParam.Matches(strSQL)
            Dim strName As String = m.Groups(2).Value.ToUpperInvariant()
            If m.Groups(2).Success AndAlso Not lstDone.Contains(strName) Then
                lstDone.Add(strName)
                cmd.Parameters.AddWithValue(strName, If(dic.ContainsKey(strName), dic(strName), Nothing))
            End If
        Next
        Return cmd
    End Function

    Friend Function Fill(ByVal cnn As OracleConnection, ByVal strSQL As String, Optional ByVal objValues As Object = Nothing) As DataTable
        Dim dtb As New DataTable
        Call New OracleDataAdapter(NewCommand(cnn, strSQL, objValues)).Fill(dtb)
        Return dtb
    End Function

    Friend Function Execute(ByVal cnn As OracleConnection, ByVal strSQL As String, Optional ByVal objValues As Object = Nothing) As Integer
        Return NewCommand(cnn, strSQL, objValues).ExecuteNonQuery()
    End Function

    Friend Function Exists(ByVal cnn As OracleConnection, ByVal strSQL As String, ByVal objValues As Object) As Boolean
        Return Fill(cnn, strSQL, objValues).Rows.Count > 0
    End Function

    ' 行の列を同じ名前のフィールドへ写す
    Friend Sub CopyRow(Of T)(ByVal row As DataRow, ByRef udt As T)
        ' Object 型の変数だと VB は構造体の箱を写してしまうので ValueType で持つ
        Dim obj As ValueType = CType(CObj(udt), ValueType)
        For Each fld As FieldInfo In obj.GetType().GetFields(BindingFlags.Public Or BindingFlags.Instance)
            Dim strCol As String = ColumnOf(fld.Name)
            If Not fld.FieldType.IsArray AndAlso row.Table.Columns.Contains(strCol) Then
                Dim objValue As Object = row(strCol)
                If Convert.IsDBNull(objValue) Then
                    objValue = If(fld.FieldType Is GetType(String), "", Activator.CreateInstance(fld.FieldType))
                End If
                fld.SetValue(obj, Convert.ChangeType(objValue, fld.FieldType))
            End If
        Next
        udt = CType(CObj(obj), T)
    End Sub

    ' キーで１行読み、あれば構造体へ写して True
    Friend Function GetRow(Of T)(ByVal cnn As OracleConnection, ByVal strSQL As String, ByRef udt As T) As Boolean
        Dim dtb As DataTable = Fill(cnn, strSQL, udt)
        If dtb.Rows.Count = 0 Then Return False
        CopyRow(dtb.Rows(0), udt)
        Return True
    End Function

    Friend Function ColumnsOf(ByVal cnn As OracleConnection, ByVal strTable As String) As List(Of String)
        If Not mdicColumns.ContainsKey(strTable) Then
            Dim lst As New List(Of String)
            For Each row As DataRow In Fill(cnn, "select upper(column_name) from information_schema.columns where table_schema = current_schema() and upper(table_name) = :TNAME order by ordinal_position", New Dictionary(Of String, Object) From {{"TNAME", strTable}}).Rows
                lst.Add(row(0).ToString())
            Next
            mdicColumns(strTable) = lst
        End If
        Return mdicColumns(strTable)
    End Function

    ' 伝票の書込み work を１トランザクションで行う。失敗したら戻してログに書き False
    Friend Function InTransaction(ByVal cnn As OracleConnection, ByVal objcommDB As clsCommDB.mclsCommDB, ByVal strName As String, ByVal work As Action) As Boolean
        Try
            Execute(cnn, "begin")
            work()
            Execute(cnn, "commit")
            Return True
        Catch ex As Exception
            Execute(cnn, "rollback")
            If objcommDB IsNot Nothing Then objcommDB.psbログ出力ERR(strName, ex.Message, ex)
            Return False
        End Try
    End Function

    ' 配列の要素 1～intMax を表へ（要素 0 は呼出し元が使わない）
    Friend Sub InsertRows(Of T)(ByVal cnn As OracleConnection, ByVal strTable As String, ByVal udt() As T, ByVal intMax As Integer, ByVal dicExtra As Dictionary(Of String, Object))
        For i As Integer = 1 To intMax
            Insert(cnn, strTable, udt(i), dicExtra)
        Next
    End Sub

    ' 表の列のうち、値（構造体と追加分）のあるものだけを INSERT する
    Friend Function Insert(ByVal cnn As OracleConnection, ByVal strTable As String, ByVal objValues As Object, Optional ByVal dicExtra As Dictionary(Of String, Object) = Nothing) As Integer
        Dim dic As New Dictionary(Of String, Object)(ValuesOf(objValues))
        If dicExtra IsNot Nothing Then
            For Each kv As KeyValuePair(Of String, Object) In dicExtra
                dic(kv.Key) = kv.Value
            Next
        End If
        Dim lstCol As New List(Of String)
        For Each strCol As String In ColumnsOf(cnn, strTable)
            If dic.ContainsKey(strCol) AndAlso dic(strCol) IsNot Nothing Then lstCol.Add(strCol)
        Next
        Dim strSQL As String = "insert into " & strTable & " (" & String.Join(", ", lstCol) & ") values (:" & String.Join(", :", lstCol) & ")"
        Return Execute(cnn, strSQL, dic)
    End Function
End Module
