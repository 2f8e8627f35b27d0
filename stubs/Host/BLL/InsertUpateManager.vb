' Stand-in for the host's insert/update helper (TORTERIO.BLL.InsertUpateManager): collects column values and
' runs one parametrised INSERT or UPDATE ... WHERE on a table of the data source.
Imports System.Data.Common
Imports TORTERIO.XMLStructure

Namespace TORTERIO.BLL

    Public Class InsertUpateManager

        Private ReadOnly m_ds As TORTERIODataSource
        Private ReadOnly m_Table As String
        Private ReadOnly m_Data As New List(Of KeyValuePair(Of String, Object))
        Private ReadOnly m_Where As New List(Of KeyValuePair(Of String, Object))

        Public Sub New(ByVal ds As TORTERIODataSource, ByVal table As String)
            m_ds = ds
            m_Table = table
        End Sub

        Public Sub AddDataParameter(ByVal column As String, ByVal value As Object)
            m_Data.Add(New KeyValuePair(Of String, Object)(column, value))
        End Sub

        Public Sub AddWhereParameter(ByVal column As String, ByVal value As Object)
            m_Where.Add(New KeyValuePair(Of String, Object)(column, value))
        End Sub

        ''' <summary>INSERT INTO table (columns) VALUES (parameters); returns the number of rows.</summary>
        Public Function PerformInsert() As Integer
            Dim params As New List(Of DbParameter)
            Dim columns As New List(Of String)
            Dim values As New List(Of String)
            For Each kv As KeyValuePair(Of String, Object) In m_Data
                columns.Add(kv.Key)
                values.Add(AddParameter(params, "d", kv))
            Next
            Return m_ds.ExcecuteNonQuery("INSERT INTO " & m_Table & " (" & String.Join(",", columns) & ") VALUES (" &
                                         String.Join(",", values) & ")", params.ToArray())
        End Function

        ''' <summary>UPDATE table SET column=parameter, ... WHERE column=parameter AND ...; returns the number of rows.</summary>
        Public Function PerformUpdate() As Integer
            Dim params As New List(Of DbParameter)
            Dim sets As New List(Of String)
            Dim conditions As New List(Of String)
            For Each kv As KeyValuePair(Of String, Object) In m_Data
                sets.Add(kv.Key & "=" & AddParameter(params, "d", kv))
            Next
            For Each kv As KeyValuePair(Of String, Object) In m_Where
                conditions.Add(kv.Key & "=" & AddParameter(params, "w", kv))
            Next
            Dim sql As String = "UPDATE " & m_Table & " SET " & String.Join(",", sets)
            If conditions.Count > 0 Then sql &= " WHERE " & String.Join(" AND ", conditions)
            Return m_ds.ExcecuteNonQuery(sql, params.ToArray())
        End Function

        ' A number given for a boolean (bit) column is written as True/False, as SQL Server converts it.
        Private Function AddParameter(ByVal params As List(Of DbParameter), ByVal prefix As String, ByVal kv As KeyValuePair(Of String, Object)) As String
            Dim name As String = "@" & prefix & params.Count
            Dim value As Object = kv.Value
            If value IsNot Nothing AndAlso Not IsDBNull(value) AndAlso Not TypeOf value Is Boolean AndAlso IsNumeric(value) AndAlso
               m_ds.IsBooleanColumn(kv.Key) Then
                value = CDbl(value) <> 0
            End If
            params.Add(m_ds.GetNewParameter(name, value))
            Return name
        End Function

    End Class

End Namespace
