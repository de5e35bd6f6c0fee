' Stand-in for System.Data.OleDb (not implemented under Mono) running the code's Jet SQL on SQLite
' through Mono.Data.Sqlite: the command. Its text is turned from Jet into SQLite (JetSql.vb) and
' SQLite's errors come out as OleDbException naming the statement.
Namespace OleDb

    Public Class OleDbCommand
        Private ReadOnly m_text As String
        Private ReadOnly m_conn As OleDbConnection
        Private m_type As CommandType = CommandType.Text
        Private ReadOnly m_params As New OleDbParameterCollection

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            m_text = cmdText
            m_conn = connection
        End Sub

        Public Property CommandType() As CommandType
            Get
                Return m_type
            End Get
            Set(ByVal value As CommandType)
                m_type = value
            End Set
        End Property

        ' Values for the ? (or @name) placeholders, bound by position as OleDb does.
        Public ReadOnly Property Parameters() As OleDbParameterCollection
            Get
                Return m_params
            End Get
        End Property

        Public Function ExecuteNonQuery() As Integer
            Return CInt(Run(Function(cmd) cmd.ExecuteNonQuery()))
        End Function

        ' Nothing when there is no row, DBNull for a NULL value.
        Public Function ExecuteScalar() As Object
            Return Run(Function(cmd) JetValue(cmd.ExecuteScalar()))
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function

        Public Function ExecuteReader(ByVal behavior As CommandBehavior) As OleDbDataReader
            Dim dr As OleDbDataReader = CType(Run(Function(cmd)
                                                      Using source As SqliteDataReader = cmd.ExecuteReader()
                                                          Return New OleDbDataReader(source)
                                                      End Using
                                                  End Function), OleDbDataReader)
            If (behavior And CommandBehavior.CloseConnection) <> 0 Then m_conn.Close()
            Return dr
        End Function

        Private Function Run(ByVal work As Func(Of SqliteCommand, Object)) As Object
            Dim sql As String = JetSql.ToSqlite(m_text)
            Using cmd As New SqliteCommand(sql, m_conn.Sqlite)
                For Each value As Object In m_params.Values
                    Dim p As New SqliteParameter()
                    p.Value = value
                    cmd.Parameters.Add(p)
                Next
                Try
                    Return work(cmd)
                Catch ex As DbException
                    Throw New OleDbException(ex.Message & " in SQL: " & sql, ex)
                End Try
            End Using
        End Function
    End Class

    Public Class OleDbParameterCollection
        Friend ReadOnly Values As New List(Of Object)

        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            Values.Add(If(value, DBNull.Value))
        End Sub
    End Class

End Namespace
