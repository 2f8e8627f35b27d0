' Stand-in for the host's data source (TORTERIO.XMLStructure.TORTERIODataSource, also named ISHDataSource):
' one connection to the database, here PostgreSQL through Npgsql in place of SQL Server. T-SQL sent through it
' is rewritten where PostgreSQL cannot parse it (SqlServerCompat.vb); stubs/sqlserver/compat.sql does the rest.
Imports System.Data.Common
Imports Npgsql
Imports NpgsqlTypes

Namespace TORTERIO.XMLStructure

    Public Class TORTERIODataSource

        Private ReadOnly m_Connection As CompatConnection
        Private m_OpenCount As Integer
        Private m_BooleanColumns As HashSet(Of String)

        Public Sub New(ByVal connectionString As String)
            m_Connection = New CompatConnection(Me, connectionString)
        End Sub

        ''' <summary>The connection; commands from its CreateCommand rewrite their T-SQL when they run.</summary>
        Public ReadOnly Property Connection As DbConnection
            Get
                Return m_Connection
            End Get
        End Property

        ''' <summary>Opens the connection; calls nest, so only the matching CloseConnection closes it.</summary>
        Public Sub OpenConnection()
            If m_Connection.State <> ConnectionState.Open Then
                If m_Connection.State <> ConnectionState.Closed Then m_Connection.Close()
                m_Connection.Open()
                m_OpenCount = 0
            End If
            m_OpenCount += 1
        End Sub

        ''' <summary>Closes the connection when the outermost OpenConnection is matched; extra calls close it.</summary>
        Public Sub CloseConnection()
            If m_OpenCount > 1 Then
                m_OpenCount -= 1
                Return
            End If
            m_OpenCount = 0
            If m_Connection.State <> ConnectionState.Closed Then m_Connection.Close()
        End Sub

        Public Function RunQuery(ByVal sql As String, ByVal ParamArray params() As DbParameter) As DataTable
            Return Execute(sql, params, Function(cmd)
                                            Dim table As New DataTable
                                            Dim da As New CompatDataAdapter
                                            da.SelectCommand = cmd
                                            da.Fill(table)
                                            Return table
                                        End Function)
        End Function

        ''' <summary>
        ''' The first column of the first row, or of the column named by a String argument (GetValue(sql, "ID"));
        ''' the other arguments are parameters. Nothing when there is no row or the value is NULL.
        ''' </summary>
        Public Function GetValue(ByVal sql As String, ByVal ParamArray params() As Object) As Object
            Dim column As String = Nothing
            Dim dbParams As New List(Of DbParameter)
            If params IsNot Nothing Then
                For Each p As Object In params
                    If TypeOf p Is String Then
                        column = CStr(p)
                    ElseIf TypeOf p Is DbParameter Then
                        dbParams.Add(CType(p, DbParameter))
                    End If
                Next
            End If
            Dim table As DataTable = RunQuery(sql, dbParams.ToArray())
            If table.Rows.Count = 0 Then Return Nothing
            Dim value As Object = If(column Is Nothing, table.Rows(0)(0), table.Rows(0)(column))
            Return If(IsDBNull(value), Nothing, value)
        End Function

        Public Function ExcecuteNonQuery(ByVal sql As String, ByVal ParamArray params() As DbParameter) As Integer
            Return Execute(sql, params, Function(cmd) cmd.ExecuteNonQuery())
        End Function

        ''' <summary>
        ''' A parameter for commands of this data source; the name may start with "@". Strings go untyped, so the
        ''' database reads them as the column needs (e.g. "12" into an integer column, as SQL Server converts).
        ''' </summary>
        Public Function GetNewParameter(ByVal name As String, ByVal value As Object) As DbParameter
            Dim p As New NpgsqlParameter()
            p.ParameterName = name
            If TypeOf value Is String OrElse TypeOf value Is Char Then
                p.NpgsqlDbType = NpgsqlDbType.Unknown
                p.Value = value.ToString()
            Else
                p.Value = If(value, DBNull.Value)
            End If
            Return p
        End Function

        Public Function GetDataAdapter() As DbDataAdapter
            Return New CompatDataAdapter()
        End Function

        ''' <summary>Runs one command of sql with params on the opened connection.</summary>
        Private Function Execute(Of T)(ByVal sql As String, ByVal params() As DbParameter, ByVal run As Func(Of DbCommand, T)) As T
            OpenConnection()
            Try
                Using cmd As DbCommand = m_Connection.CreateCommand()
                    cmd.CommandText = sql
                    If params IsNot Nothing Then
                        For Each p As DbParameter In params
                            If p IsNot Nothing Then cmd.Parameters.Add(p)
                        Next
                    End If
                    Try
                        Return run(cmd)
                    Finally
                        ' The caller's parameters may be used again in another command.
                        cmd.Parameters.Clear()
                    End Try
                End Using
            Finally
                CloseConnection()
            End Try
        End Function

        ''' <summary>Names (lower case) of the boolean columns of the database, read once; used by the rewrite.</summary>
        Friend Function BooleanColumns(ByVal connection As NpgsqlConnection) As ICollection(Of String)
            If m_BooleanColumns Is Nothing AndAlso connection.State = ConnectionState.Open Then
                Dim names As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                Using cmd As New NpgsqlCommand("SELECT DISTINCT column_name::text FROM information_schema.columns " &
                                               "WHERE data_type = 'boolean' AND table_schema IN ('dbo', 'rkv', 'public')", connection)
                    Using r As NpgsqlDataReader = cmd.ExecuteReader()
                        While r.Read()
                            names.Add(r.GetString(0))
                        End While
                    End Using
                End Using
                m_BooleanColumns = names
            End If
            Return m_BooleanColumns
        End Function

        Friend Function IsBooleanColumn(ByVal column As String) As Boolean
            If m_BooleanColumns Is Nothing Then
                OpenConnection()
                Try
                    BooleanColumns(m_Connection.Inner)
                Finally
                    CloseConnection()
                End Try
            End If
            Return m_BooleanColumns.Contains(column)
        End Function

    End Class

End Namespace
