' Starts the site the README way (start-site.sh) on its own port and data folder, with an SMTP sink on
' 127.0.0.1:25 (the MailServer of Web.config), for every test of the "site" collection.
Public Class SiteFixture
    Implements IDisposable

    Public ReadOnly Port As Integer
    Public ReadOnly BaseUrl As String
    Public ReadOnly DataDir As String = Path.Combine(Path.GetTempPath(), "easycoll-tests-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Mail As SmtpSink
    Private ReadOnly site As Process

    Public Sub New()
        Me.New(18080, New SmtpSink())
    End Sub

    ''' <summary>Starts the site on the given port; with mail Nothing no SMTP sink runs (for tests run beside these).</summary>
    Protected Sub New(ByVal port As Integer, ByVal mail As SmtpSink)
        Me.Port = port
        BaseUrl = "http://127.0.0.1:" & port & "/"
        Me.Mail = mail
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(root, "start-site.sh"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        Loop
        Dim start As New ProcessStartInfo("bash", Path.Combine(root, "start-site.sh"))
        start.UseShellExecute = False
        start.EnvironmentVariables("EASYCOLL_PORT") = Port.ToString()
        start.EnvironmentVariables("EASYCOLL_DATA") = DataDir
        site = Process.Start(start)
        Dim deadline As Date = Now.AddSeconds(120)
        Do
            Try
                If New Browser(BaseUrl).GetPage("login.aspx").Contains("usrname") Then Exit Do
            Catch ex As Exception
                If Now > deadline Then
                    Dispose()
                    Throw New Exception("The site did not start: " & ex.Message)
                End If
            End Try
            Threading.Thread.Sleep(1000)
        Loop
    End Sub

    ''' <summary>Runs SQL on the test site's database, as the tests' own setup (sqlite3).</summary>
    Public Function Sql(ByVal statement As String) As String
        Dim run As New ProcessStartInfo("sqlite3", "-batch """ & Path.Combine(DataDir, "easycoll.db") & """")
        run.UseShellExecute = False
        run.RedirectStandardInput = True
        run.RedirectStandardOutput = True
        Using p As Process = Process.Start(run)
            p.StandardInput.WriteLine(".timeout 5000")
            p.StandardInput.WriteLine(statement)
            p.StandardInput.Close()
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Process.Start("kill", "-TERM " & site.Id).WaitForExit()
        site.WaitForExit(20000)
        If Mail IsNot Nothing Then Mail.Dispose()
    End Sub
End Class

<CollectionDefinition("site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of SiteFixture)
End Class
