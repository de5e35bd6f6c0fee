' Stand-in for System.Data.OleDb (not implemented under Mono) running the code's Jet SQL on SQLite
' through Mono.Data.Sqlite: the connection. The connection string's "Data Source" names the SQLite
' file (relative to the current directory); Provider and the other keys are ignored.
Namespace OleDb

    Public Class OleDbConnection
        Friend ReadOnly Sqlite As SqliteConnection
        Private ReadOnly m_file As String

        Public Sub New(ByVal connectionString As String)
            Dim keys As New DbConnectionStringBuilder()
            keys.ConnectionString = connectionString
            Dim file As Object = Nothing
            keys.TryGetValue("Data Source", file)
            m_file = CStr(file)
            Dim target As New SqliteConnectionStringBuilder()
            target.DataSource = m_file
            target.FailIfMissing = True
            Sqlite = New SqliteConnection(target.ConnectionString)
        End Sub

        Public Sub Open()
            Try
                Sqlite.Open()
                Using pragma As New SqliteCommand("PRAGMA busy_timeout = 30000", Sqlite)
                    pragma.ExecuteNonQuery()
                End Using
            Catch ex As DbException
                Throw New OleDbException(ex.Message & " (Data Source: " & m_file & ")", ex)
            End Try
        End Sub

        Public Sub Close()
            Sqlite.Close()
        End Sub
    End Class

End Namespace
