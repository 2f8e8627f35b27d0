' Stand-in for the host's search provider base class (TORTERIO.Search.SearchProviderBase). A plug-in derives from
' it, fills m_Id, m_Name, m_DisplayName, m_Description and m_Parameters and answers the host's search.
' GetSQLWhere builds the WHERE part from the parameters that have a value: "<column> LIKE @<name>" joined with AND,
' '*' typed by the user becomes the SQL wildcard '%'. Every parameter is treated alike, so for the person search's
' AUSTRITT column "Ja" lists only departed persons, "Nein" only the others and "*" all of them; an empty value adds
' nothing here (the provider itself then hides departed persons).
Imports System.Data.Common

Namespace TORTERIO.Search
    ''' <summary>Makes a database parameter (the data source's GetNewParameter).</summary>
    Public Delegate Function SearchParameterFactory(ByVal name As String, ByVal value As Object) As DbParameter

    Public MustInherit Class SearchProviderBase

        Protected m_Id As Guid
        Protected m_Name As String
        Protected m_DisplayName As String
        Protected m_Description As String
        Protected m_Parameters As List(Of ISearchParameter)

        Public ReadOnly Property Id As Guid
            Get
                Return m_Id
            End Get
        End Property

        Public ReadOnly Property Parameters As List(Of ISearchParameter)
            Get
                Return m_Parameters
            End Get
        End Property

        ''' <summary>Runs the search with the given parameter values.</summary>
        Public MustOverride Function Search(ByVal Parameter As List(Of ISearchParameter)) As ISearchResultList

        ''' <summary>
        ''' The host's quick search from one text: every parameter value is cleared, the provider names the field the
        ''' text belongs to (SearchStringMatchesSearchPattern), the text goes into that parameter and the search runs
        ''' with the provider's parameters. A key that is not a parameter name (e.g. "FULLNAME") means the provider set
        ''' the values itself. No field -> empty result.
        ''' </summary>
        Public Overridable Function Search(ByVal searchString As String) As ISearchResultList
            For Each param As ISearchParameter In Parameters
                param.Value = String.Empty
            Next
            Dim match As KeyValuePair(Of String, String()) = SearchStringMatchesSearchPattern(searchString)
            If match.Key Is Nothing Then Return New SearchResult
            For Each param As ISearchParameter In Parameters
                If param.Name = match.Key Then param.Value = searchString
            Next
            Return Search(Parameters)
        End Function

        ''' <summary>The field (parameter name and its patterns) a quick-search text belongs to; Nothing = none.</summary>
        Public Overridable Function SearchStringMatchesSearchPattern(ByVal searchString As String) As KeyValuePair(Of String, String())
            Return Nothing
        End Function

        ''' <summary>How many rows the value would find in the named parameter's field.</summary>
        Public Overridable Function GetValueCount(ByVal paramName As String, ByVal value As String, ByVal Parameter As List(Of ISearchParameter)) As Integer
            Return 0
        End Function

        ''' <summary>
        ''' WHERE part (without "WHERE") for the parameters that have a value and a column, joined with AND, and its
        ''' database parameters (made by parameterFactory, named "@" + parameter name). Item2 is a List(Of DbParameter).
        ''' exactMatch False: "column LIKE @name" with '*' turned into '%'; True: "column = @name".
        ''' </summary>
        Public Function GetSQLWhere(ByVal Parameter As List(Of ISearchParameter), ByVal exactMatch As Boolean, ByVal parameterFactory As SearchParameterFactory) As Tuple(Of String, IEnumerable(Of IDbDataParameter))
            Dim conditions As New List(Of String)
            Dim dbParams As New List(Of DbParameter)
            If Parameter IsNot Nothing Then
                For Each param As ISearchParameter In Parameter
                    If String.IsNullOrEmpty(param.Value) OrElse String.IsNullOrEmpty(param.Column) Then Continue For
                    Dim paramName As String = "@" & param.Name
                    If exactMatch Then
                        conditions.Add(param.Column & " = " & paramName)
                        dbParams.Add(parameterFactory(paramName, param.Value))
                    Else
                        conditions.Add(param.Column & " LIKE " & paramName)
                        dbParams.Add(parameterFactory(paramName, param.Value.Replace("*", "%")))
                    End If
                Next
            End If
            Return New Tuple(Of String, IEnumerable(Of IDbDataParameter))(String.Join(" AND ", conditions), dbParams)
        End Function

    End Class
End Namespace
