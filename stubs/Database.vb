' Stand-in for Enterprise Library's Database class, which can't be had here. It takes the place
' of the SQL Server that the pages' T-SQL was written for by handing the SQL on to SQLite through
' Mono.Data.Sqlite. Only the members that the pages call are here.
Namespace Microsoft.Practices.EnterpriseLibrary.Data
    Public Class Database
        Private ReadOnly _connectionString As String

        ' name is a connectionStrings entry, or else a connection string itself.
        Public Sub New(ByVal name As String)
            Dim setting As ConnectionStringSettings = ConfigurationManager.ConnectionStrings(name)
            If setting Is Nothing Then
                _connectionString = name
            Else
                _connectionString = setting.ConnectionString
            End If
        End Sub

        Public Function ExecuteDataSet(ByVal commandType As CommandType, ByVal commandText As String) As DataSet
            Dim result As New DataSet()
            Using connection As New SqliteConnection(_connectionString), adapter As New SqliteDataAdapter(ToSqlite(commandText), connection)
                adapter.Fill(result)
            End Using
            Return result
        End Function

        Public Function ExecuteScalar(ByVal commandType As CommandType, ByVal commandText As String) As Object
            Using connection As New SqliteConnection(_connectionString), command As New SqliteCommand(ToSqlite(commandText), connection)
                connection.Open()
                Return command.ExecuteScalar()
            End Using
        End Function

        ' SQLite has no TOP: "select [distinct] top n rest" runs as "select [distinct] rest limit n".
        Private Shared Function ToSqlite(ByVal commandText As String) As String
            Dim top As Match = Regex.Match(commandText, "^\s*select\s+(distinct\s+)?top\s+(\d+)\s+", RegexOptions.IgnoreCase)
            If Not top.Success Then Return commandText
            Return "select " & top.Groups(1).Value & commandText.Substring(top.Length) & " limit " & top.Groups(2).Value
        End Function
    End Class
End Namespace
