' An Office add-in that runs inside Excel or Word and adds a top command bar named TorteTia with a
' single button. The button's icon is loaded by copying a bitmap file to the clipboard and pasting
' it onto the button face. OnConnection stores the host application before anything else reads it.
' It then runs OnStartupComplete itself whenever the host is not starting up, so the bar is built
' either way. A click builds the full path of the active workbook or document and hands it to a
' new frmTorteTia form.
Imports System
Imports Extensibility
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core

Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

''' <summary>
'''   The object for implementing an Add-in.
''' </summary>
<GuidAttribute("2507BC22-3017-4153-9D22-5BF397F11A39"), ProgIdAttribute("TorteTia_Addin.Connect")> _
Public Class Connect

    Implements Extensibility.IDTExtensibility2

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on btnTorteTia_Click follows whatever button is
    ''' assigned here; assigning a different button moves the handler to it.
    ''' </summary>
    Private WithEvents btnTorteTia As Microsoft.Office.Core.CommandBarButton


    ''' <summary>
    ''' The host is held late-bound, so every member used through it is resolved at run time; Excel-
    ''' or Word-only members are reached only after the host name is checked.
    ''' </summary>
    Private applicationObject As Object
    Private addInInstance As Object
    Private oCommandBars As Microsoft.Office.Core.CommandBars
    Private oStandardBar As Microsoft.Office.Core.CommandBar
    ''' <summary>
    ''' Rebuilt on every click from the active file's folder and name.
    ''' </summary>
    Private m_filepath As String

    '''<summary>Implements the constructor for the Add-in object.
    '''   Place your initialization code within this method.</summary>
    Public Sub New()

    End Sub

    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown

    End Sub

    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate

    End Sub

    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
        ' The bar is created only in Excel or Word; in any other host btnTorteTia stays Nothing
        ' and no click can occur.
        If (applicationObject.Application.name = "Microsoft Excel" Or applicationObject.Application.name = "Microsoft Word") Then
            Try
                oCommandBars = applicationObject.CommandBars

                ' A bar named "TorteTia" left over from an earlier session is deleted
                ' first, so the Add below does not create a second bar with the same name.
                ' Only the first match is removed.
                For Each oStandardBar In applicationObject.CommandBars
                    If oStandardBar.Name = "TorteTia" Then
                        oStandardBar.Delete()
                        Exit For
                    End If
                Next

                oStandardBar = oCommandBars.Add("TorteTia", Microsoft.Office.Core.MsoBarPosition.msoBarTop)
                oStandardBar.Visible = True

                ' Storing the new button in the WithEvents field is what connects its Click
                ' event to btnTorteTia_Click.
                btnTorteTia = oStandardBar.Controls.Add(Microsoft.Office.Core.MsoControlType.msoControlButton)
                With btnTorteTia
                    .Caption = "TorteTia"
                    .Style = Microsoft.Office.Core.MsoButtonStyle.msoButtonIconAndCaption
                    .Tag = "Send to TorteTia"
                    .Visible = True
                End With

                ' The bitmap under c:\winnt is used when that file exists; otherwise the
                ' c:\windows copy is tried. If neither is found, the button keeps its caption with
                ' no picture.
                Dim myfiles As New System.IO.FileInfo("c:\winnt\picture.bmp")
                'Windows XP
                Dim myfiles2 As New System.IO.FileInfo("c:\windows\picture.bmp")
                If myfiles.Exists Then
                    If S_CopyBmpToClipboard("c:\winnt\picture.bmp") = True Then
                        ' PasteFace reads the icon from the clipboard, which is why the bitmap was
                        ' copied there first; the clipboard is then set to an empty string so the
                        ' picture does not stay behind.
                        btnTorteTia.PasteFace()
                        System.Windows.Forms.Clipboard.SetDataObject("")
                    End If
                Else
                    If S_CopyBmpToClipboard("c:\windows\picture.bmp") = True Then
                        btnTorteTia.PasteFace()
                        System.Windows.Forms.Clipboard.SetDataObject("")

                    End If
                End If

            Catch ex As Exception
                ' Any failure during setup, including an unreadable bitmap, is shown in a message
                ' box rather than raised back into the host.
                MsgBox(ex.Message, MsgBoxStyle.Information, "TorteTia - Error")
            Finally
                ' The bar and collection references are released whether setup succeeds or
                ' fails. The button itself stays referenced in btnTorteTia so its events
                ' keep firing.
                oStandardBar = Nothing
                oCommandBars = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns False without touching the clipboard when Dir finds no file; errors while reading
    ''' the image are not caught here and reach the caller's Catch.
    ''' </summary>
    Private Function S_CopyBmpToClipboard(ByVal BmpFileName As String) As Boolean

        Dim MyDataObject As New DataObject()
        Dim Dummy As String

        ' Does File exist?
        Dummy = Dir(BmpFileName)

        ' if 0 then Not found
        If Len(Dummy) = 0 Then
            S_CopyBmpToClipboard = False
        Else
            Using bmp As System.Drawing.Image = System.Drawing.Image.FromFile(BmpFileName)
                MyDataObject.SetData(DataFormats.Bitmap, bmp)
                Clipboard.SetDataObject(MyDataObject, True)
            End Using
            S_CopyBmpToClipboard = True
        End If

    End Function

    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection

    End Sub

    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        ' These references must be stored first, because OnStartupComplete and the click handler
        ' both read applicationObject.
        applicationObject = application
        addInInstance = addInInst
        ' For any connect mode other than startup, OnStartupComplete is invoked here directly, so
        ' the toolbar is built whether the add-in loads with the host or later.
        If connectMode <> Extensibility.ext_ConnectMode.ext_cm_Startup Then
            OnStartupComplete(custom)
        End If
    End Sub
    Private Sub btnTorteTia_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles btnTorteTia.Click
        If (applicationObject.Application.name = "Microsoft Excel") Then
            ' An unsaved workbook has an empty Path, so the user is asked to save instead of the
            ' form being opened.
            If (Not (applicationObject.Application.ActiveWorkbook.path = "")) Then
                ' Example: Path C:\Docs and Name Book1.xls give C:\Docs\Book1.xls, which is passed
                ' to the form's constructor.
                m_filepath = applicationObject.Application.ActiveWorkbook.path & "\" & applicationObject.Application.ActiveWorkbook.Name
                Dim frm_tortetia As New frmTorteTia(m_filepath)
                frm_tortetia.Show()
            Else
                MsgBox("Please save the file and try again", MsgBoxStyle.Information, "TorteTia")
            End If
        ElseIf (applicationObject.Application.name = "Microsoft Word") Then
            ' The Word document is saved before its path is checked, so the form receives the file
            ' as it is stored on disk; a document that still has no path gets the same prompt as
            ' in Excel.
            applicationObject.Application.ActiveDocument.save()
            If (Not (applicationObject.Application.ActiveDocument.path = "")) Then
                m_filepath = applicationObject.Application.ActiveDocument.path & "\" & applicationObject.Application.ActiveDocument.Name
                Dim frm_tortetia As New frmTorteTia(m_filepath)
                frm_tortetia.Show()
            Else
                MsgBox("Please save the file and try again", MsgBoxStyle.Information, "TorteTia")
            End If
        Else

        End If
    End Sub
End Class
