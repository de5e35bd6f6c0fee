' Stand-in for System.Data.OleDb (not implemented under Mono) running the code's Jet SQL on SQLite
' through Mono.Data.Sqlite: a forward-only reader over the result, which is loaded into memory at
' once so that no SQLite statement stays open for readers the code never closes.
Namespace OleDb

    Public Class OleDbDataReader
        Friend ReadOnly Names As String()
        Friend ReadOnly Rows As New List(Of Object())
        Private m_pos As Integer = -1
        Private m_closed As Boolean

        Friend Sub New(ByVal source As SqliteDataReader)
            ReDim Names(source.FieldCount - 1)
            For i As Integer = 0 To Names.Length - 1
                Names(i) = source.GetName(i)
            Next
            While source.Read()
                Dim values(Names.Length - 1) As Object
                For i As Integer = 0 To Names.Length - 1
                    values(i) = JetValue(source.GetValue(i))
                Next
                Rows.Add(values)
            End While
        End Sub

        Public Function Read() As Boolean
            If m_closed Then Throw New InvalidOperationException("Invalid attempt to call Read when reader is closed.")
            If m_pos < Rows.Count Then m_pos += 1
            Return m_pos < Rows.Count
        End Function

        Public Sub Close()
            m_closed = True
        End Sub

        Public ReadOnly Property IsClosed() As Boolean
            Get
                Return m_closed
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                If m_closed OrElse m_pos < 0 OrElse m_pos >= Rows.Count Then
                    Throw New InvalidOperationException("No data exists for the row/column.")
                End If
                Return Rows(m_pos)(ordinal)
            End Get
        End Property

        ' Column names are matched regardless of case, as Jet does.
        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                For i As Integer = 0 To Names.Length - 1
                    If String.Equals(Names(i), name, StringComparison.OrdinalIgnoreCase) Then Return Item(i)
                Next
                Throw New IndexOutOfRangeException(name)
            End Get
        End Property
    End Class

End Namespace
