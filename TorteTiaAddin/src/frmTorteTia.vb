Imports System.IO
Imports TorteTia_Addin.localhost

Public Class frmTorteTia
    Inherits System.Windows.Forms.Form

    Dim m_strurl As String
    ''' <summary>
    ''' Path of the document to upload, set only by the second constructor and shown in lbldoc on
    ''' load; btnSend_Click reads the path back from lbldoc.Text, not from this field.
    ''' </summary>
    Dim m_filepath As String
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub
    ''' <summary>
    ''' The parameter has no type, so it is taken as Object and converted when it is stored in
    ''' m_filepath.
    ''' </summary>
    Public Sub New(ByVal strFilePath)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        m_filepath = strFilePath

    End Sub

#End Region

    ''' <summary>
    ''' The URL is read from the settings form once, here; every service call then appends
    ''' "/intelliws.asmx" to it, and the link opens it as it stands.
    ''' </summary>
    Private Sub frmTorteTia_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim objset As frmsett
        Dim objws As localhost.intelliws
        Try
            objset = New frmsett
            m_strurl = objset.getURL

            ' A blank or whitespace-only URL stops loading before any service call, so both combo
            ' boxes stay empty.
            If Trim(m_strurl) = "" Then
                MsgBox("TorteTia web path not found, Please check the path in Settings", MsgBoxStyle.Information, "TorteTia")
                Exit Sub
            End If

            objws = New localhost.intelliws
            objws.Url = m_strurl + "/intelliws.asmx"

            lbldoc.Text = m_filepath

            Dim dtWS As DataTable
            ' Workspaces come from the first table of the returned DataSet, shown by the "cname"
            ' column with "rid" as the value.
            dtWS = objws.getWorkspace.Tables(0)
            cmbWorkspace.DataSource = dtWS
            cmbWorkspace.DisplayMember = "cname"
            cmbWorkspace.ValueMember = "rid"

            FillFolder()
            
            
            ' Nested so that a failure while reading stored credentials, such as missing files,
            ' never reaches the outer message box.
            Try
                ReadCred()
            Catch ex As Exception
                'just to avoid a message popup
            End Try


        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "TorteTia - Error")
        Finally
            objset = Nothing
            objws = Nothing

        End Try
    End Sub
    ''' <summary>
    ''' Reads the first line of each file in the working directory: the user name as plain text, and
    ''' the password as Base64 of data protected for the current Windows user, which only that same
    ''' user can unprotect.
    ''' </summary>
    Private Sub ReadCred()
        Dim t1 As System.IO.StreamReader
        Dim t2 As System.IO.StreamReader

        Dim L1 As String
        Dim L2 As String

        Try
            t1 = New System.IO.StreamReader("intdt1.int")
            t2 = New System.IO.StreamReader("intdt2.int")

            L1 = t1.ReadLine
            L2 = t2.ReadLine

            txtUser.Text = L1
            txtPass.Text = System.Text.Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(L2), Nothing, DataProtectionScope.CurrentUser))

        Catch ex As Exception
        Finally
            t1.Close()
            t2.Close()

        End Try
        ' Setting Checked to True raises chkSave_CheckedChanged, which rewrites both files from
        ' the values just loaded.
        If Len(L1) > 0 Then chkSave.Checked = True

    End Sub
    Private Sub FillFolder()
        Dim dt As DataTable

        Dim objws As New localhost.intelliws
        objws.Url = m_strurl + "/intelliws.asmx"
        ' With no selected workspace, for example an empty list, the folder list is left as it
        ' was.
        If cmbWorkspace.SelectedItem Is Nothing Then Exit Sub
        ' Column 0 of the selected row is passed as the workspace id, by position rather than by
        ' the "rid" name.
        dt = objws.getFolders(CType(cmbWorkspace.SelectedItem, DataRowView)(0)).Tables(0)
        cmbFolder.DataSource = dt
        cmbFolder.DisplayMember = "cname"
        cmbFolder.ValueMember = "rid"

    End Sub
    ''' <summary>
    ''' Shown modeless; a URL changed there is not used by this form until it loads again.
    ''' </summary>
    Private Sub btnSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSettings.Click
        Dim frm As New frmsett
        frm.Show()
    End Sub

    Private Sub cmbWorkspace_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbWorkspace.SelectedIndexChanged
        FillFolder()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
        GC.Collect()
    End Sub

    Private Sub lnklink_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnklink.LinkClicked
        System.Diagnostics.Process.Start(m_strurl)
        lnklink.LinkVisited = True
    End Sub

    Private Sub chkSave_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSave.CheckedChanged
        ' When checked, both files are overwritten with the trimmed user name and the protected,
        ' Base64-encoded trimmed password; when unchecked, both are deleted, and FileInfo.Delete
        ' does not throw if a file is absent.
        If chkSave.Checked = True Then
            Dim t1 As New System.IO.StreamWriter("intdt1.int")
            Dim t2 As New System.IO.StreamWriter("intdt2.int")
            t1.WriteLine(Trim(txtUser.Text))
            t2.WriteLine(Convert.ToBase64String(ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(Trim(txtPass.Text)), Nothing, DataProtectionScope.CurrentUser)))
            t1.Close()
            t2.Close()

        Else
            Dim f1 As New System.IO.FileInfo("intdt1.int")
            Dim f2 As New System.IO.FileInfo("intdt2.int")
            f1.Delete()
            f2.Delete()

        End If
    End Sub

    Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSend.Click
        Dim Reader As BinaryReader
        Dim stream As FileStream
        Dim objws As localhost.intelliws

        Try
            objws = New localhost.intelliws
            objws.Url = m_strurl + "/intelliws.asmx"

            Dim fl As New FileInfo(lbldoc.Text)

            Dim docname As String = fl.Name
            ' The document is copied over any earlier temp file in the working directory, and the
            ' bytes are read from that copy.
            fl.CopyTo("tempTorteTia.int", True)

            stream = New FileStream("tempTorteTia.int", FileMode.Open)
            Reader = New BinaryReader(stream)
            ' The whole file is read into memory, and its length must fit in an Integer for CInt.
            Dim filebytes As Byte() = Reader.ReadBytes(CInt(Reader.BaseStream.Length))

            ' Folder and workspace ids are column 0 of each selected row; the password is sent
            ' untrimmed, while the stored copy is trimmed.
            Dim strReply As String = objws.UploadFile(filebytes, fl.Name, Trim(txtDesc.Text), CType(cmbFolder.SelectedItem, DataRowView)(0), chkAllow.Checked, CType(cmbWorkspace.SelectedItem, DataRowView)(0), txtUser.Text, txtPass.Text)
            MsgBox(strReply, MsgBoxStyle.Information, "TorteTia")
        Catch ex As Exception
            ' Any failure, including a missing folder or workspace selection, ends here with the
            ' same generic message.
            MsgBox("An error occured during the transaction", MsgBoxStyle.Information, "TorteTia - Error")
        Finally
            If Not Reader Is Nothing Then Reader.Close()
            objws = Nothing
            If Not stream Is Nothing Then stream.Close()
        End Try

    End Sub

    Private Sub frmTorteTia_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Calls the handler directly so that the credentials typed at closing time are saved.
        If chkSave.Checked = True Then
            chkSave_CheckedChanged(sender, e)
        End If
    End Sub

    Private Sub lnkhelp_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkhelp.LinkClicked
        ' The help file is looked for in two fixed Windows directories, with "c:\winnt" checked
        ' first.
        Dim fl As New System.IO.FileInfo("c:\winnt\addinhelp.htm")
        Dim fl2 As New System.IO.FileInfo("c:\windows\addinhelp.htm")

        If fl.Exists = True Then
            System.Diagnostics.Process.Start("c:\winnt\addinhelp.htm")
        ElseIf fl2.Exists = True Then
            System.Diagnostics.Process.Start("c:\windows\addinhelp.htm")
        Else
            MsgBox("No help file found, contact support team", MsgBoxStyle.Information, "TorteTia")
        End If

        lnkhelp.LinkVisited = True

    End Sub


End Class
