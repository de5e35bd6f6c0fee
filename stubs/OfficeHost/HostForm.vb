' Stand-in for the Office host window (Excel or Word), where no Office is installed: loads the
' add-in's Connect as Office does and shows the command bars it makes; a button's click calls
' its Execute. Start: OfficeHost.exe excel [workbook] | word document
Imports Extensibility
Imports Microsoft.Office.Core

Public Class HostForm
    Inherits Form

    Public ReadOnly Property App As OfficeApplication
    Private m_addIn As IDTExtensibility2
    Private ReadOnly m_text As New TextBox

    Public Sub New(ByVal app As OfficeApplication)
        Me.App = app
        Dim file As Workbook = If(app.ActiveWorkbook, app.ActiveDocument)
        Text = app.Name & " - " & file.Name
        ClientSize = New Size(600, 300)
        m_text.Multiline = True
        m_text.Dock = DockStyle.Fill
        If app.ActiveDocument IsNot Nothing Then
            m_text.Text = app.ActiveDocument.Text
            AddHandler m_text.TextChanged, Sub() app.ActiveDocument.Text = m_text.Text
        Else
            m_text.ReadOnly = True
            m_text.Text = If(file.Path = "", "(workbook not saved)", System.IO.Path.Combine(file.Path, file.Name))
        End If
        Controls.Add(m_text)
    End Sub

    ''' <summary>Loads the add-in as Office does at its start, then shows the bars it made.</summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Dim custom As Array = New Object() {}
        m_addIn = New TorteTia_Addin.Connect
        ' Office hands over its COMAddIn object here; the stand-in has none.
        m_addIn.OnConnection(App, ext_ConnectMode.ext_cm_Startup, Nothing, custom)
        m_addIn.OnStartupComplete(custom)
        For Each bar As CommandBar In App.CommandBars
            If bar.Visible Then
                Dim strip As New ToolStrip
                For Each button As CommandBarButton In bar.Controls
                    If button.Visible Then
                        Dim item As New ToolStripButton(button.Caption, button.Picture)
                        item.Name = bar.Name & "." & button.Caption
                        Dim target As CommandBarButton = button
                        AddHandler item.Click, Sub() target.Execute()
                        strip.Items.Add(item)
                    End If
                Next
                Controls.Add(strip)
            End If
        Next
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        Dim custom As Array = New Object() {}
        If m_addIn IsNot Nothing Then
            m_addIn.OnBeginShutdown(custom)
            m_addIn.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, custom)
        End If
        MyBase.OnFormClosed(e)
    End Sub
End Class

Public Module Program
    Public Sub Main(ByVal args() As String)
        Application.EnableVisualStyles()
        ' As in Office, an error in the add-in's own window is shown, and the host goes on.
        AddHandler Application.ThreadException, Sub(sender, e) MessageBox.Show(e.Exception.Message, "Add-in error")
        Application.Run(New HostForm(New OfficeApplication(If(args.Length > 0, args(0), ""), If(args.Length > 1, args(1), ""))))
    End Sub
End Module
