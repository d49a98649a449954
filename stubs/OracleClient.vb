' スタブ：System.Data.OracleClient の代わり。呼ばれるメンバーだけを持ち、Npgsql で PostgreSQL に渡す。
' 列名は Oracle と同じく大文字で返し、:NAME のパラメーターは Npgsql の @NAME に置き換える。
Imports System.Text.RegularExpressions
Imports Npgsql

Namespace System.Data.OracleClient

    Public Class OracleConnection
        Friend ReadOnly Inner As NpgsqlConnection

        Public Sub New(ByVal connectionString As String)
            Inner = New NpgsqlConnection(connectionString)
        End Sub

        Public Sub Open()
            Inner.Open()
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub
    End Class

    Public Class OracleParameterCollection
        Friend ReadOnly Inner As New List(Of NpgsqlParameter)

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As NpgsqlParameter
            Dim p As New NpgsqlParameter(parameterName.TrimStart(":"c), If(value, DBNull.Value))
            Inner.Add(p)
            Return p
        End Function
    End Class

    Public Class OracleCommand
        Implements IDisposable

        Public Property CommandType As CommandType = CommandType.Text
        Public Property CommandText As String = ""
        Public Property Connection As OracleConnection
        Public ReadOnly Property Parameters As New OracleParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal commandText As String, ByVal connection As OracleConnection)
            Me.CommandText = commandText
            Me.Connection = connection
        End Sub

        ' 文字列の外の :NAME を @NAME にする（:: の型変換はそのまま）
        Friend Shared ReadOnly mrgxParam As New Regex("('[^']*')|(?<![:\w]):(\w+)")

        Friend Function ToNpgsql() As NpgsqlCommand
            Dim sql As String = mrgxParam.Replace(CommandText, Function(m) If(m.Groups(1).Success, m.Value, "@" & m.Groups(2).Value))
            Dim cmd As New NpgsqlCommand(sql, Connection.Inner)
            For Each p As NpgsqlParameter In Parameters.Inner
                cmd.Parameters.Add(p.Clone())
            Next
            Return cmd
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd As NpgsqlCommand = ToNpgsql()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteReader() As OracleDataReader
            Return New OracleDataReader(ToNpgsql())
        End Function

        ''' <summary>
        ''' Dispose is empty in this stub; the Npgsql command built for each execution is disposed
        ''' right after use instead.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ' 結果は読む前に全部 DataTable に取り込む（同じ接続で次のコマンドが使えるように）
    Public Class OracleDataReader
        Implements IDisposable

        Private ReadOnly mdtb As New DataTable
        Private mintRow As Integer = -1

        Friend Sub New(ByVal cmd As NpgsqlCommand)
            Using cmd
                Using rdr As NpgsqlDataReader = cmd.ExecuteReader()
                    mdtb.Load(rdr)
                End Using
            End Using
            For Each col As DataColumn In mdtb.Columns
                col.ColumnName = col.ColumnName.ToUpperInvariant()
            Next
            OracleNumber.Normalize(mdtb)
        End Sub

        Public Function Read() As Boolean
            mintRow += 1
            Return mintRow < mdtb.Rows.Count
        End Function

        Default Public ReadOnly Property Item(ByVal index As Integer) As Object
            Get
                Return mdtb.Rows(mintRow)(index)
            End Get
        End Property

        ''' <summary>
        ''' Close and Dispose are empty in this stub because the rows are already in memory, whereas
        ''' the real reader keeps the connection busy until it is closed.
        ''' </summary>
        Public Sub Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OracleDataAdapter
        Private ReadOnly mcmd As OracleCommand

        Public Sub New(ByVal cmd As OracleCommand)
            mcmd = cmd
        End Sub

        Public Sub New(ByVal sql As String, ByVal cnn As OracleConnection)
            mcmd = New OracleCommand(sql, cnn)
        End Sub

        ''' <summary>
        ''' Unlike DbDataAdapter.Fill, which opens a closed connection and closes it again
        ''' afterwards, this stub never opens it, so Open must already have been called.
        ''' </summary>
        Public Function Fill(ByVal dtb As DataTable) As Integer
            Using cmd As NpgsqlCommand = mcmd.ToNpgsql()
                Using rdr As NpgsqlDataReader = cmd.ExecuteReader()
                    Dim tmp As New DataTable
                    tmp.Load(rdr)
                    For Each col As DataColumn In tmp.Columns
                        col.ColumnName = col.ColumnName.ToUpperInvariant()
                    Next
                    OracleNumber.Normalize(tmp)
                    dtb.Merge(tmp, False, MissingSchemaAction.Add)
                    Return tmp.Rows.Count
                End Using
            End Using
        End Function
    End Class

    ' Oracle の NUMBER は末尾の 0 を持たない（5.000 でなく 5）ので、numeric の値もそう返す
    Friend Module OracleNumber
        Friend Sub Normalize(ByVal dtb As DataTable)
            For Each col As DataColumn In dtb.Columns
                If col.DataType Is GetType(Decimal) Then
                    For Each row As DataRow In dtb.Rows
                        If Not Convert.IsDBNull(row(col)) Then row(col) = Decimal.Parse(CDec(row(col)).ToString("0.############################", Globalization.CultureInfo.InvariantCulture), Globalization.CultureInfo.InvariantCulture)
                    Next
                End If
            Next
            dtb.AcceptChanges()
        End Sub
    End Module
End Namespace
