Namespace Pelravia.UserControls
    ''' <summary>Checks and filters the SELECT queries that the record selector is given.</summary>
    Public Class GlobalControlFunctions

        ' Returns the query, trimmed, when it is a SELECT with a FROM, else String.Empty. The clause
        ' "where" also refuses a query that has its own WHERE, and "and" one that has none.
        Public Function CheckQuery(ByVal query As String, ByVal clause As String) As String
            Dim trimmed As String = query.Trim()
            If Not Regex.IsMatch(trimmed, "^select\b.*\bfrom\b", RegexOptions.IgnoreCase Or RegexOptions.Singleline) Then Return String.Empty
            Dim hasWhere As Boolean = Regex.IsMatch(trimmed, "\bwhere\b", RegexOptions.IgnoreCase)
            If (clause = "where" AndAlso hasWhere) OrElse (clause = "and" AndAlso Not hasWhere) Then Return String.Empty
            Return trimmed
        End Function

        ' With a filter on the columns of the query's result (through the alias a), returns the query
        ' as a derived table a with that filter, ordered by orderBy or else by the query's own ORDER BY.
        Public Function ReturnValidQuery(ByVal query As String, ByVal clause As String, ByVal filter As String, ByVal orderBy As String) As String
            Dim validQuery As String = CheckQuery(query, clause)
            If validQuery = String.Empty OrElse filter.Trim() = String.Empty Then Return validQuery
            Dim orderAt As Integer = validQuery.ToLower().LastIndexOf("order by")
            If orderAt >= 0 Then
                If orderBy.Trim() = String.Empty Then orderBy = validQuery.Substring(orderAt)
                validQuery = validQuery.Remove(orderAt)
            End If
            Return String.Format("select * from ( {0} ) a where {1} {2}", validQuery, filter, orderBy).Trim()
        End Function

        ' True when caption is one of the comma-separated names in visibleColumns.
        Public Function IsColumnconsidered(ByVal caption As String, ByVal visibleColumns As String) As Boolean
            For Each name As String In visibleColumns.Split(","c)
                If String.Equals(name.Trim(), caption.Trim(), StringComparison.OrdinalIgnoreCase) Then Return True
            Next
            Return False
        End Function

    End Class
End Namespace
