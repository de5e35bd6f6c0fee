' A small SMTP server for the tests: accepts every mail and keeps its raw text.
Imports System.Net.Sockets

''' <summary>
''' Listens on loopback port 25, bound in the constructor, so only one sink can hold the port per
''' machine at a time; a second listener.Start would throw.
''' </summary>
Public Class SmtpSink
    Implements IDisposable

    ''' <summary>
    ''' Holds each mail's DATA section, one string per mail in arrival order; the background thread
    ''' fills it while WaitFor reads it, hence the concurrent queue.
    ''' </summary>
    Public ReadOnly Messages As New Concurrent.ConcurrentQueue(Of String)
    Private ReadOnly listener As New TcpListener(IPAddress.Loopback, 25)

    Public Sub New()
        listener.Start()
        ' A background thread never keeps the test process alive; it serves one client at a time.
        Dim t As New Threading.Thread(AddressOf Serve)
        t.IsBackground = True
        t.Start()
    End Sub

    ''' <summary>
    ''' Once Dispose stops the listener, AcceptTcpClient throws and the empty Catch ends the thread;
    ''' an I/O error on any connection ends serving the same way.
    ''' </summary>
    Private Sub Serve()
        Try
            Do
                Using client As TcpClient = listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream()
                    Dim reader As New StreamReader(stream), writer As New StreamWriter(stream)
                    writer.AutoFlush = True
                    writer.Write("220 sink" & vbCrLf)
                    Dim line As String = reader.ReadLine()
                    Do While line IsNot Nothing
                        If line.ToUpper().StartsWith("DATA") Then
                            writer.Write("354 go" & vbCrLf)
                            Dim body As New Text.StringBuilder
                            line = reader.ReadLine()
                            ' A connection dropped mid-body ends this loop with line Nothing, and
                            ' the partial body is still queued.
                            Do While line IsNot Nothing AndAlso line <> "."
                                body.AppendLine(line)
                                line = reader.ReadLine()
                            Loop
                            Messages.Enqueue(body.ToString())
                            writer.Write("250 ok" & vbCrLf)
                        ElseIf line.ToUpper().StartsWith("QUIT") Then
                            writer.Write("221 bye" & vbCrLf)
                            ' Exit Do leaves only the command loop: Using closes this client and
                            ' the outer loop accepts the next one.
                            Exit Do
                        ElseIf line.ToUpper().StartsWith("EHLO") Then
                            writer.Write("250 sink" & vbCrLf)
                        Else
                            writer.Write("250 ok" & vbCrLf)
                        End If
                        line = reader.ReadLine()
                    Loop
                End Using
            Loop
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Waits up to ten seconds for a mail that contains the text.</summary>
    Public Function WaitFor(ByVal text As String) As String
        Dim deadline As Date = Now.AddSeconds(10)
        Do
            ' Messages are never removed, so every pass rescans them all, and a mail already
            ' returned can match again.
            For Each message As String In Messages
                If message.Contains(text) Then Return message
            Next
            Threading.Thread.Sleep(200)
        Loop Until Now > deadline
        Return Nothing
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Stop()
    End Sub
End Class
