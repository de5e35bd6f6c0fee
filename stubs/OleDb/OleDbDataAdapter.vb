' Stand-in for System.Data.OleDb (not implemented under Mono) running the code's Jet SQL on SQLite
' through Mono.Data.Sqlite: the adapter that fills a DataSet with a table named "Table".
Namespace OleDb

    Public Class OleDbDataAdapter
        Private ReadOnly m_cmd As OleDbCommand

        Public Sub New(ByVal selectCommand As OleDbCommand)
            m_cmd = selectCommand
        End Sub

        Public Function Fill(ByVal dataSet As DataSet) As Integer
            Dim dr As OleDbDataReader = m_cmd.ExecuteReader()
            Dim table As DataTable = dataSet.Tables.Add("Table")
            For i As Integer = 0 To dr.Names.Length - 1
                Dim name As String = dr.Names(i)
                Dim n As Integer = 0
                While table.Columns.Contains(If(n = 0, name, name & n))
                    n += 1
                End While
                table.Columns.Add(If(n = 0, name, name & n), ColumnType(dr, i))
            Next
            For Each row As Object() In dr.Rows
                table.Rows.Add(row)
            Next
            dr.Close()
            Return dr.Rows.Count
        End Function

        ' The type all the column's values share, else Object.
        Private Shared Function ColumnType(ByVal dr As OleDbDataReader, ByVal i As Integer) As Type
            Dim found As Type = Nothing
            For Each row As Object() In dr.Rows
                If Not IsDBNull(row(i)) Then
                    If found Is Nothing Then
                        found = row(i).GetType()
                    ElseIf found IsNot row(i).GetType() Then
                        Return GetType(Object)
                    End If
                End If
            Next
            Return If(found, GetType(Object))
        End Function
    End Class

End Namespace
