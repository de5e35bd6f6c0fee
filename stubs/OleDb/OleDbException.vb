' Stand-in for System.Data.OleDb (not implemented under Mono) running the code's Jet SQL on SQLite
' through Mono.Data.Sqlite: the error raised for a failed statement, with SQLite's exception inside.
Namespace OleDb

    Public Class OleDbException
        Inherits Exception

        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

End Namespace
