Imports System.Configuration
Imports Mono.Data.Sqlite

''' <summary>Runs parameterised SQL against the site's SQLite database (connection string "Database" in web.config).</summary>
Friend Module Database

    ''' <summary>Parameters come as pairs: name, value.</summary>
    Private Function Command(connection As SqliteConnection, sql As String, parameters As Object()) As SqliteCommand
        ' Parameters hold name/value pairs, so the count must be even, with each name at an even
        ' index: ("@ID", 5, "@Name", "x") adds @ID = 5 and @Name = "x", and an odd count makes
        ' parameters(i + 1) run past the end.
        Dim result As New SqliteCommand(sql, connection)
        For i As Integer = 0 To parameters.Length - 1 Step 2
            result.Parameters.AddWithValue(CStr(parameters(i)), parameters(i + 1))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Each call opens its own connection, which the caller must dispose, as Query and Execute do
    ''' with Using.
    ''' </summary>
    Private Function Open() As SqliteConnection
        Dim connection As New SqliteConnection(ConfigurationManager.ConnectionStrings("Database").ConnectionString)
        connection.Open()
        Return connection
    End Function

    ''' <summary>
    ''' Fill reads every row into memory before Using closes the connection, so the table stays
    ''' usable afterwards, and a query with no rows gives an empty table rather than Nothing.
    ''' </summary>
    Public Function Query(sql As String, ParamArray parameters As Object()) As DataTable
        Dim table As New DataTable
        Using connection As SqliteConnection = Open(), adapter As New SqliteDataAdapter(Command(connection, sql, parameters))
            adapter.Fill(table)
        End Using
        Return table
    End Function

    ''' <summary>
    ''' Each statement runs on its own connection, opened and closed inside this call, so two calls
    ''' never share a transaction.
    ''' </summary>
    Public Sub Execute(sql As String, ParamArray parameters As Object())
        Using connection As SqliteConnection = Open()
            Command(connection, sql, parameters).ExecuteNonQuery()
        End Using
    End Sub

End Module
