Imports System.Reflection
Imports Microsoft.Office.Core
Imports OfficeHost
Imports TorteTia_Addin

' The add-in, used as a user uses it: the Office stand-in (stubs/OfficeHost) loads the
' add-in and the add-in's button on its bar is clicked. Needs a display (xvfb-run).
' The send form's web service calls run against the site, started the README way (AddinSite).
Public Class AddinTests
    Implements IDisposable, IClassFixture(Of AddinSite)

    ' For the tests that need no site: an address where nothing listens, so the send form opens and
    ' shows the connection error. A test against the running site writes the site's address here.
    Private Const NoSite As String = "http://127.0.0.1:9/tortetia"

    Private ReadOnly m_dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly m_oldDir As String = Environment.CurrentDirectory
    ''' <summary>The texts of the message boxes the last Click showed.</summary>
    Private m_shown As List(Of String)
    Private ReadOnly site As AddinSite

    Public Sub New(ByVal site As AddinSite)
        Me.site = site
        ' The add-in keeps wsurl.int, intdt1.int and intdt2.int in the current folder.
        Directory.CreateDirectory(m_dir)
        Environment.CurrentDirectory = m_dir
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            f.Close()
        Next
        Environment.CurrentDirectory = m_oldDir
        Directory.Delete(m_dir, True)
    End Sub

    ''' <summary>Runs act, answering each message box it shows; the boxes' texts land in m_shown.</summary>
    Private Sub Click(ByVal act As Action)
        m_shown = New List(Of String)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                                       m_shown.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                                       box.Close()
                                   Next
                               End Sub
        timer.Start()
        Try
            act()
        Finally
            timer.Dispose()
        End Try
    End Sub

    ''' <summary>Starts the host with the add-in, as its start command does.</summary>
    Private Shared Function StartHost(ByVal app As OfficeApplication) As HostForm
        Dim host As New HostForm(app)
        host.Show()
        Return host
    End Function

    ''' <summary>Clicks the add-in's button on the host's bar; returns the send form it opened, if any.</summary>
    Private Function ClickAddin(ByVal host As HostForm) As frmTorteTia
        Dim item As ToolStripItem = host.Controls.OfType(Of ToolStrip)().SelectMany(Function(s) s.Items.Cast(Of ToolStripItem)()).Single(Function(i) i.Text = "TorteTia")
        Click(AddressOf item.PerformClick)
        Return Application.OpenForms.OfType(Of frmTorteTia)().SingleOrDefault()
    End Function

    Private Function OpenSendForm() As frmTorteTia
        Return ClickAddin(StartHost(New OfficeApplication("word", Path.Combine(m_dir, "letter.txt"))))
    End Function

    Private Function OpenSendFormOnSite() As frmTorteTia
        File.WriteAllText("wsurl.int", site.BaseUrl.TrimEnd("/"c))
        Return OpenSendForm()
    End Function

    Private Shared Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return CType(form.Controls.Find(name, True).Single(), T)
    End Function

    <Fact>
    Public Sub CommandBarAndButtonBuiltAtStartReplacingEarlierBar()
        Dim app As New OfficeApplication("excel", "")
        Dim earlier As CommandBar = app.CommandBars.Add("TorteTia", MsoBarPosition.msoBarTop)
        StartHost(app)
        Dim bar As CommandBar = app.CommandBars.Single(Function(b) b.Name = "TorteTia")
        Assert.NotSame(earlier, bar)
        Assert.True(bar.Visible)
        Dim button As CommandBarButton = bar.Controls.Single()
        Assert.Equal("TorteTia", button.Caption)
        Assert.Equal("Send to TorteTia", button.Tag)
        Assert.True(button.Visible)
    End Sub

    <Fact>
    Public Sub ExcelSendsOnlySavedWorkbook()
        Assert.Null(ClickAddin(StartHost(New OfficeApplication("excel", ""))))
        Assert.Equal({"Please save the file and try again"}, m_shown)

        File.WriteAllText("wsurl.int", NoSite)
        File.WriteAllText("book.csv", "1;2")
        Dim form As frmTorteTia = ClickAddin(StartHost(New OfficeApplication("excel", "book.csv")))
        Assert.Equal(m_dir & "\book.csv", Find(Of Label)(form, "lbldoc").Text)
    End Sub

    <Fact>
    Public Sub WordSavesDocumentThenOpensSendForm()
        File.WriteAllText("wsurl.int", NoSite)
        Dim host As HostForm = StartHost(New OfficeApplication("word", Path.Combine(m_dir, "letter.txt")))
        host.App.ActiveDocument.Text = "Dear team"
        Dim form As frmTorteTia = ClickAddin(host)
        Assert.Equal("Dear team", File.ReadAllText("letter.txt"))
        Assert.Equal(m_dir & "\letter.txt", Find(Of Label)(form, "lbldoc").Text)
    End Sub

    <Fact>
    Public Sub SettingsSaveSiteAddressAndShowItAgain()
        Dim form As frmTorteTia = OpenSendForm()
        Assert.Equal({"TorteTia web path not found, Please check the path in Settings"}, m_shown)

        Find(Of Button)(form, "btnSettings").PerformClick()
        Dim settings As frmsett = Application.OpenForms.OfType(Of frmsett)().Single()
        Find(Of TextBox)(settings, "txturl").Text = " http://127.0.0.1:8080/tortetia "
        Find(Of Button)(settings, "btnset").PerformClick()
        settings.Close()
        Assert.Equal("http://127.0.0.1:8080/tortetia", File.ReadAllLines("wsurl.int").Single())

        settings = New frmsett
        settings.Show()
        Assert.Equal("http://127.0.0.1:8080/tortetia", Find(Of TextBox)(settings, "txturl").Text)
    End Sub

    <Fact>
    Public Sub SendFormListsSiteWorkspacesAndRefillsFoldersOnWorkspaceChange()
        site.Sql("INSERT INTO Workspaces (cName) VALUES ('adWs');" &
                 "INSERT INTO Folders (cName, kParent, kWorkspace) VALUES ('adTop', 0, (SELECT max(RID) FROM Workspaces));" &
                 "INSERT INTO Folders (cName, kParent, kWorkspace) VALUES ('adSub', (SELECT max(RID) FROM Folders), (SELECT max(RID) FROM Workspaces));" &
                 "INSERT INTO Folders (cName, kParent, kWorkspace) VALUES ('adGeneral', 0, 1);")
        Dim form As frmTorteTia = OpenSendFormOnSite()
        Assert.Empty(m_shown)
        Dim workspaces As ComboBox = Find(Of ComboBox)(form, "cmbWorkspace"), folders As ComboBox = Find(Of ComboBox)(form, "cmbFolder")
        Assert.Equal("General", workspaces.Text)
        Assert.Contains("adGeneral", folders.Items.Cast(Of Object).Select(AddressOf folders.GetItemText))
        workspaces.SelectedIndex = workspaces.FindStringExact("adWs")
        Assert.Equal({"\", "adTop", "adTop\adSub"}, folders.Items.Cast(Of Object).Select(AddressOf folders.GetItemText))
    End Sub

    <Fact>
    Public Sub SaveCredentialsWritesThemForNextOpenAndUncheckForgetsThem()
        Dim form As frmTorteTia = OpenSendFormOnSite()
        Find(Of TextBox)(form, "txtUser").Text = "ann "
        Dim save As CheckBox = Find(Of CheckBox)(form, "chkSave")
        save.Checked = True
        ' typed after the box was ticked: saved as the form closes
        Find(Of TextBox)(form, "txtPass").Text = "secret"
        form.Close()
        Assert.Equal("ann", File.ReadAllLines("intdt1.int").Single())
        Assert.DoesNotContain("secret", File.ReadAllText("intdt2.int"))

        For opening As Integer = 1 To 2
            form = OpenSendFormOnSite()
            save = Find(Of CheckBox)(form, "chkSave")
            Assert.True(save.Checked)
            Assert.Equal("ann", Find(Of TextBox)(form, "txtUser").Text)
            Assert.Equal("secret", Find(Of TextBox)(form, "txtPass").Text)
            If opening = 1 Then form.Close()
        Next
        save.Checked = False
        Assert.False(File.Exists("intdt1.int") OrElse File.Exists("intdt2.int"))
    End Sub

    ' The upload's login, workspace and name checks lie behind the licence check: with no licence
    ' registered the service's refusal is the answer the form shows.
    <Fact>
    Public Sub SendUploadsThroughServiceAndShowsItsAnswer()
        Dim form As frmTorteTia = OpenSendFormOnSite()
        Find(Of TextBox)(form, "txtUser").Text = "admin"
        Find(Of TextBox)(form, "txtPass").Text = "admin"
        Click(Sub() Find(Of Button)(form, "btnSend").PerformClick())
        Assert.Equal({"Not allowed"}, m_shown)
        Assert.Equal("0", site.Sql("SELECT count(*) FROM Files;"))
    End Sub

    <Fact>
    Public Sub HelpLinkWithoutHelpFileSaysSo()
        Dim help As LinkLabel = Find(Of LinkLabel)(OpenSendForm(), "lnkhelp")
        Dim onClicked As MethodInfo = GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance)
        Click(Sub() onClicked.Invoke(help, {New LinkLabelLinkClickedEventArgs(help.Links(0))}))
        Assert.Equal({"No help file found, contact support team"}, m_shown)
    End Sub

    <Fact>
    Public Sub CancelClosesSendForm()
        Dim form As frmTorteTia = OpenSendForm()
        Find(Of Button)(form, "btnCancel").PerformClick()
        Assert.True(form.IsDisposed)
        Assert.Empty(Application.OpenForms.OfType(Of frmTorteTia)())
    End Sub
End Class

' The site for the add-in's tests, started as the site tests start it, but on port 18090 so that both
' can run at once, and with no SMTP sink (the site tests' sink holds port 25).
Public Class AddinSite
    Inherits SiteFixture

    Public Sub New()
        MyBase.New(18090, Nothing)
    End Sub
End Class
