' Stand-in for the host's SQL Server connection (System.Data.SqlClient under TORTERIODataSource): a thin
' DbConnection/DbCommand over Npgsql. Every command text passes through SqlServerCompat.Rewrite, which turns
' the T-SQL that PostgreSQL cannot parse into PostgreSQL; the rest is taken by stubs/sqlserver/compat.sql.
Imports System.Data.Common
Imports System.Text
Imports System.Text.RegularExpressions
Imports Npgsql

Namespace TORTERIO.XMLStructure

    ''' <summary>
    ''' The one rewrite of T-SQL for PostgreSQL: CONVERT(type, x[, style]), [brackets], an integer assigned
    ''' to (or compared with) a boolean column, UPDATE t SET t.c=.. FROM t INNER JOIN s ON .. [WHERE ..].
    ''' String literals and comments stay untouched.
    ''' </summary>
    Friend NotInheritable Class SqlServerCompat

        Private Const Mark As Char = ChrW(1)
        Private Shared ReadOnly s_Literal As New Regex("'(?:[^']|'')*'|--[^\r\n]*|/\*.*?\*/", RegexOptions.Singleline)
        Private Shared ReadOnly s_Masked As New Regex(Mark & "(\d+)" & Mark)
        Private Shared ReadOnly s_Convert As New Regex("\bconvert\s*\(", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
        Private Shared ReadOnly s_Bracket As New Regex("\[([^\[\]\r\n]+)\]")
        Private Shared ReadOnly s_UpdateJoin As New Regex(
            "^\s*UPDATE\s+(?<t>[\w.]+)\s+SET\s+(?<set>.+?)\s+FROM\s+(?<from>[\w.]+)(?:\s+(?:AS\s+)?(?!INNER\b|JOIN\b)(?<alias>\w+))?" &
            "\s+(?:INNER\s+)?JOIN\s+(?<join>.+?)\s+ON\s+(?<on>.+?)(?:\s+WHERE\s+(?<where>.+?))?\s*(?<end>;?\s*)$",
            RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Private Shared s_BooleanColumns As ICollection(Of String)
        Private Shared s_BooleanAssignment As Regex

        Public Shared Function Rewrite(ByVal sql As String, ByVal booleanColumns As ICollection(Of String)) As String
            If String.IsNullOrEmpty(sql) Then Return sql
            ' Literals and comments are replaced by markers while rewriting.
            Dim literals As New List(Of String)
            Dim text As String = s_Literal.Replace(sql, Function(m)
                                                             literals.Add(m.Value)
                                                             Return Mark & (literals.Count - 1) & Mark
                                                         End Function)

            text = s_Bracket.Replace(text, "$1")
            text = RewriteConvert(text)
            If booleanColumns IsNot Nothing AndAlso booleanColumns.Count > 0 Then
                text = BooleanAssignment(booleanColumns).Replace(text, Function(m) m.Groups(1).Value & m.Groups(2).Value &
                                                                                 If(CLng(m.Groups(3).Value) <> 0, "true", "false"))
            End If
            text = RewriteUpdateJoin(text)

            Return s_Masked.Replace(text, Function(m) literals(CInt(m.Groups(1).Value)))
        End Function

        ''' <summary>"column = integer" for the boolean columns; built once per column set (the data source keeps one).</summary>
        Private Shared Function BooleanAssignment(ByVal booleanColumns As ICollection(Of String)) As Regex
            If booleanColumns IsNot s_BooleanColumns Then
                Dim names As String = String.Join("|", booleanColumns.Select(Function(c) Regex.Escape(c)))
                s_BooleanAssignment = New Regex("(?<![@\w])(" & names & ")(\s*=\s*)([-+]?\d+)\b", RegexOptions.IgnoreCase)
                s_BooleanColumns = booleanColumns
            End If
            Return s_BooleanAssignment
        End Function

        ''' <summary>CONVERT(type, x[, style]) -> CAST(x AS type); to a date with dbo.convert_datetime (NULL for blank text).</summary>
        Private Shared Function RewriteConvert(ByVal text As String) As String
            Dim m As Match = s_Convert.Match(text)
            While m.Success
                ' Arguments up to the closing parenthesis, split at top-level commas.
                Dim args As New List(Of String)
                Dim depth As Integer = 0
                Dim start As Integer = m.Index + m.Length
                Dim pos As Integer = start
                While pos < text.Length
                    Dim c As Char = text(pos)
                    If c = "("c Then
                        depth += 1
                    ElseIf c = ")"c Then
                        If depth = 0 Then Exit While
                        depth -= 1
                    ElseIf c = ","c AndAlso depth = 0 Then
                        args.Add(text.Substring(start, pos - start))
                        start = pos + 1
                    End If
                    pos += 1
                End While
                If pos >= text.Length Then Exit While
                args.Add(text.Substring(start, pos - start))

                Dim replacement As String = Nothing
                If args.Count >= 2 Then
                    Dim type As String = args(0).Trim().ToLowerInvariant()
                    Dim baseType As String = Regex.Replace(type, "\s*\(.*\)$", "")
                    Dim value As String = args(1).Trim()
                    Select Case baseType
                        Case "varchar", "nvarchar", "char", "nchar", "text", "ntext", "sysname"
                            replacement = "CAST(" & value & " AS text)"
                        Case "datetime", "datetime2", "smalldatetime"
                            replacement = "dbo.convert_datetime(" & value & If(args.Count > 2, ", " & args(2).Trim(), "") & ")"
                        Case "bit"
                            replacement = "CAST(" & value & " AS boolean)"
                        Case "uniqueidentifier"
                            replacement = "CAST(" & value & " AS uuid)"
                        Case "float"
                            replacement = "CAST(" & value & " AS double precision)"
                        Case "tinyint"
                            replacement = "CAST(" & value & " AS smallint)"
                        Case Else
                            replacement = "CAST(" & value & " AS " & type & ")"
                    End Select
                End If
                If replacement IsNot Nothing Then
                    text = text.Substring(0, m.Index) & replacement & text.Substring(pos + 1)
                End If
                m = s_Convert.Match(text, m.Index)
            End While
            Return text
        End Function

        ''' <summary>UPDATE t SET t.c=.. FROM t [a] INNER JOIN s ON cond [WHERE w] -> UPDATE t [AS a] SET c=.. FROM s WHERE (cond) [AND (w)].</summary>
        Private Shared Function RewriteUpdateJoin(ByVal text As String) As String
            Dim m As Match = s_UpdateJoin.Match(text)
            If Not m.Success Then Return text
            Dim target As String = m.Groups("t").Value
            Dim aliasName As String = m.Groups("alias").Value
            If Not target.Equals(m.Groups("from").Value, StringComparison.OrdinalIgnoreCase) AndAlso
               Not target.Equals(aliasName, StringComparison.OrdinalIgnoreCase) Then Return text

            Dim qualifiers As String = Regex.Escape(m.Groups("from").Value) & If(aliasName <> "", "|" & Regex.Escape(aliasName), "")
            Dim setList As String = Regex.Replace(m.Groups("set").Value, "(^|,)(\s*)(?:" & qualifiers & ")\.(\w+\s*=)", "$1$2$3", RegexOptions.IgnoreCase)

            Dim sb As New StringBuilder
            sb.Append("UPDATE ").Append(m.Groups("from").Value)
            If aliasName <> "" Then sb.Append(" AS ").Append(aliasName)
            sb.Append(" SET ").Append(setList)
            sb.Append(" FROM ").Append(m.Groups("join").Value)
            sb.Append(" WHERE (").Append(m.Groups("on").Value).Append(")")
            If m.Groups("where").Success Then sb.Append(" AND (").Append(m.Groups("where").Value).Append(")")
            sb.Append(m.Groups("end").Value)
            Return sb.ToString()
        End Function

    End Class

    ''' <summary>The connection handed out by TORTERIODataSource.Connection; its commands rewrite their text.</summary>
    Friend NotInheritable Class CompatConnection
        Inherits DbConnection

        Friend ReadOnly Inner As NpgsqlConnection
        Private ReadOnly m_Owner As TORTERIODataSource

        Friend Sub New(ByVal owner As TORTERIODataSource, ByVal connectionString As String)
            m_Owner = owner
            Inner = New NpgsqlConnection(connectionString)
        End Sub

        Friend ReadOnly Property Owner As TORTERIODataSource
            Get
                Return m_Owner
            End Get
        End Property

        Public Overrides Property ConnectionString As String
            Get
                Return Inner.ConnectionString
            End Get
            Set(value As String)
                Inner.ConnectionString = value
            End Set
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return Inner.Database
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return Inner.DataSource
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return Inner.ServerVersion
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Overrides Sub ChangeDatabase(databaseName As String)
            Inner.ChangeDatabase(databaseName)
        End Sub

        Public Overrides Sub Open()
            Inner.Open()
        End Sub

        Public Overrides Sub Close()
            Inner.Close()
        End Sub

        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            Return Inner.BeginTransaction(isolationLevel)
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New CompatCommand(Me)
        End Function

    End Class

    ''' <summary>A command whose CommandText is rewritten (SqlServerCompat.Rewrite) when it runs.</summary>
    Friend NotInheritable Class CompatCommand
        Inherits DbCommand

        Private ReadOnly m_Inner As New NpgsqlCommand()
        Private m_Connection As CompatConnection
        Private m_Text As String = String.Empty

        Friend Sub New(ByVal connection As CompatConnection)
            Me.DbConnection = connection
        End Sub

        Public Overrides Property CommandText As String
            Get
                Return m_Text
            End Get
            Set(value As String)
                m_Text = If(value, String.Empty)
            End Set
        End Property

        Public Overrides Property CommandTimeout As Integer
            Get
                Return m_Inner.CommandTimeout
            End Get
            Set(value As Integer)
                m_Inner.CommandTimeout = value
            End Set
        End Property

        Public Overrides Property CommandType As CommandType
            Get
                Return m_Inner.CommandType
            End Get
            Set(value As CommandType)
                m_Inner.CommandType = value
            End Set
        End Property

        Public Overrides Property DesignTimeVisible As Boolean
            Get
                Return m_Inner.DesignTimeVisible
            End Get
            Set(value As Boolean)
                m_Inner.DesignTimeVisible = value
            End Set
        End Property

        Public Overrides Property UpdatedRowSource As UpdateRowSource
            Get
                Return m_Inner.UpdatedRowSource
            End Get
            Set(value As UpdateRowSource)
                m_Inner.UpdatedRowSource = value
            End Set
        End Property

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return m_Connection
            End Get
            Set(value As DbConnection)
                m_Connection = TryCast(value, CompatConnection)
                ' A connection of any other type silently leaves the command without a connection,
                ' and a bare NpgsqlConnection reads back as Nothing from DbConnection.
                ' SqlCommand's setter casts to SqlConnection and throws InvalidCastException for
                ' another type.
                m_Inner.Connection = If(m_Connection IsNot Nothing, m_Connection.Inner, TryCast(value, NpgsqlConnection))
            End Set
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return m_Inner.Parameters
            End Get
        End Property

        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return m_Inner.Transaction
            End Get
            Set(value As DbTransaction)
                m_Inner.Transaction = CType(value, NpgsqlTransaction)
            End Set
        End Property

        Public Overrides Sub Cancel()
            m_Inner.Cancel()
        End Sub

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return m_Inner.CreateParameter()
        End Function

        Public Overrides Sub Prepare()
            PrepareText()
            m_Inner.Prepare()
        End Sub

        Private Sub PrepareText()
            Dim booleans As ICollection(Of String) = Nothing
            If m_Connection IsNot Nothing Then booleans = m_Connection.Owner.BooleanColumns(m_Connection.Inner)
            ' The text that runs is SqlServerCompat.Rewrite of CommandText, while CommandText
            ' itself still reads back as set; SqlCommand sends CommandText to the server
            ' unchanged.
            m_Inner.CommandText = SqlServerCompat.Rewrite(m_Text, booleans)
        End Sub

        ' A command on a closed connection opens it for the time it runs.
        Public Overrides Function ExecuteNonQuery() As Integer
            ' This differs from SqlCommand, whose ExecuteNonQuery and ExecuteScalar throw
            ' InvalidOperationException when the connection is not open. Here a connection opened
            ' by the command is closed again in Finally, even when the command fails.
            Dim opened As Boolean = OpenIfClosed()
            Try
                PrepareText()
                Return m_Inner.ExecuteNonQuery()
            Finally
                If opened Then m_Inner.Connection.Close()
            End Try
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Dim opened As Boolean = OpenIfClosed()
            Try
                PrepareText()
                Return m_Inner.ExecuteScalar()
            Finally
                If opened Then m_Inner.Connection.Close()
            End Try
        End Function

        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            Dim opened As Boolean = OpenIfClosed()
            Try
                PrepareText()
                ' When the command opened the connection itself, it adds
                ' CommandBehavior.CloseConnection, so closing the reader closes that connection.
                ' SqlCommand.ExecuteReader instead throws InvalidOperationException on a closed
                ' connection.
                Return m_Inner.ExecuteReader(If(opened, behavior Or CommandBehavior.CloseConnection, behavior))
            Catch
                If opened Then m_Inner.Connection.Close()
                Throw
            End Try
        End Function

        Private Function OpenIfClosed() As Boolean
            If m_Inner.Connection IsNot Nothing AndAlso m_Inner.Connection.State = ConnectionState.Closed Then
                m_Inner.Connection.Open()
                Return True
            End If
            Return False
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then m_Inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub

    End Class

    ''' <summary>The data adapter of GetDataAdapter: fills from any command, e.g. one of Connection.CreateCommand.</summary>
    Friend NotInheritable Class CompatDataAdapter
        Inherits DbDataAdapter
    End Class

End Namespace
