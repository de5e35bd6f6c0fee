' Shared helpers for the site's pages. They cover status, action and permission codes, text and
' date formatting, and user-facing messages. They also look up file, folder, user, workspace and
' task names by record id, check the stored licence key, test permission lists, and log errors to
' XML. The lookup functions each create their own DataAccess object for one query and drop it
' afterwards. LogError is the shared sink: getTaskOwner sends its failures there instead of
' throwing.
Imports System.Web.Security
Imports System.Text
Imports System.Xml
Imports System.IO
Imports System.Configuration
Module General

    ''' <summary>
    ''' Numbering starts at 3, so a status stored as 1 or 2 matches none of these members.
    ''' </summary>
    Public Enum WorkFlowStatus
        Created = 3
        InProcess = 4
        Completed = 5
        Cancelled = 6
    End Enum

    ''' <summary>
    ''' Only the first member is explicit; the rest follow on, so UploadFile is 1 and EmailFile is
    ''' 7.
    ''' </summary>
    Public Enum AppActions
        UploadFile = 1
        DeleteFile
        CreateFolder
        RenameFolder
        DeleteFolder
        DownloadFile
        EmailFile
    End Enum

    ''' <summary>
    ''' Codes run from 1 (ViewOnly) to 8 (OverrideWorkflow), each one more than the last.
    ''' </summary>
    Public Enum UserPerm
        ViewOnly = 1
        CreateFolder
        EmailFile
        DeleteFolder
        UploadFile
        DeleteFile
        CreateWorkflow
        OverrideWorkflow
    End Enum

    ''' <summary>
    ''' Longer text is cut to intLimit - 2 characters plus three dots. With a limit of 10, a
    ''' 12-character text gives 8 characters plus "...", 11 in all.
    ''' </summary>
    Function LimitChars(ByVal strText As String, ByVal intLimit As Integer) As String
        If Len(strText) > intLimit Then
            Return Mid(strText, 1, intLimit - 2) & "..."
        Else
            Return strText
        End If
    End Function

    ''' <summary>
    ''' Builds a sortable yyyyMMdd string, padding one-digit parts: month 7 becomes "07".
    ''' </summary>
    Function GetNumDate() As String
        Return Now.Year & IIf(Len(Now.Month.ToString) > 1, Now.Month, "0" & Now.Month) & _
        IIf(Len(Now.Day.ToString) > 1, Now.Day, "0" & Now.Day)
    End Function

    ''' <summary>
    ''' Builds HHmmss on the 24-hour clock, padding each part to two digits as GetNumDate does.
    ''' </summary>
    Function GetNumTime() As String
        Return IIf(Len(Now.Hour.ToString) > 1, Now.Hour, "0" & Now.Hour) & _
               IIf(Len(Now.Minute.ToString) > 1, Now.Minute, "0" & Now.Minute) & _
               IIf(Len(Now.Second.ToString) > 1, Now.Second, "0" & Now.Second)
    End Function

    ''' <summary>
    ''' Reverses GetNumDate and GetNumTime into dd/MM/yyyy and HH:mm:ss. A non-empty date shorter
    ''' than 8 characters, or a time shorter than 6, makes Substring throw. An empty part stays
    ''' empty, but the joining space is still added.
    ''' </summary>
    Function GetDateTime(ByVal iDate As String, ByVal iTime As String) As String
        If iDate <> "" Then iDate = iDate.Substring(6, 2) & "/" & iDate.Substring(4, 2) & "/" & iDate.Substring(0, 4)
        If iTime <> "" Then iTime = iTime.Substring(0, 2) & ":" & iTime.Substring(2, 2) & ":" & iTime.Substring(4, 2)
        Return iDate & " " & iTime
    End Function

    ''' <summary>
    ''' Turns a database field into a string, giving DefaultVal (an empty string unless passed) for
    ''' DBNull; other values are converted by late binding.
    ''' </summary>
    Function CFN(ByVal objVal As Object, Optional ByVal DefaultVal As Object = "") As String

        If IsDBNull(objVal) Then
            Return DefaultVal
        Else
            Return objVal
        End If
    End Function

#Region " Messages "
    ''' <summary>
    ''' Message texts shown to users; msgAccountCreated holds a &lt;br&gt;, so these are written out
    ''' as HTML.
    ''' </summary>
    Public Const msgFileUploadSuccess As String = "File uploaded successfully."

    Public Const msgWorkspaceCreated As String = "A new workspace created successfully."
    Public Const msgCommentPosted As String = "Comment Posted successfully."
    Public Const msgFolderCreated As String = "Folder Created successfully."
    Public Const msgAccountCreated As String = "Account Created Successfully,<br>Please try login when you receive activation email from system administrator."
    Public Const msgUserExists As String = "A User with same Email ID already exists."
    Public Const msgItemsMoved As String = "Items Moved Successfully"
    Public Const msgWorkPathCreated As String = "Task Created Successfully"
    Public Const msgInvalidCr As String = "Invalid Credentials!"
    Public Const msgPasswordBlank As String = "Password fields can not be left blank."
    Public Const msgOldPwdIncor As String = "Your old password is incorrect."
    Public Const msgPasswordMismatch As String = "Your new password does not match with confirm password."
    Public Const msgFnameBlank As String = "First Name or Last Name can not be left blank."
    Public Const msgProfileUpdate As String = "Profile updated successfully"
    Public Const msgTaskApproved As String = "Task Forwarded"
    Public Const msgTaskRevert As String = "Task Reverted"
    Public Const msgNoMoreFolder As String = "No more folder levels allowed."
    Public Const msgFolderExists As String = "Folder with the same name already exists."
    Public Const msgPerDen As String = "Permission Denied"
    Public Const msgFileNameSame As String = "File name must be same as original file name."
    Public Const msgNoMatchingEmail As String = "No matching email address found, please try again!"
    Public Const msgPasswordSent As String = "Password is sent to your email account successfully"
    Public Const msgNoFilesFound As String = "No files found under the folder"
    Public Const msgAtleastOneItem As String = "Atleast one item must be selected"
    Public Const msgEmailSent As String = "Email sent successfully"
    Public Const msgSameFileName As String = "A file already exist with the same name"
    Public Const msgSameWorkspace As String = "A workspace already exist with same name"
#End Region


#Region " New stuff "

    ''' <summary>
    ''' These four values are joined in the order firstTake, takeTwo, threesum, falert by vals to
    ''' form the expected licence key.
    ''' </summary>
    ReadOnly Property takeTwo() As String
        Get
            Return "HG876"
        End Get
    End Property
    ReadOnly Property firstTake() As String
        Get
            Return "TU235"
        End Get
    End Property
    ReadOnly Property threesum() As String
        Get
            Return "IK019"
        End Get
    End Property
    ReadOnly Property falert() As String
        Get
            Return "ZX019"
        End Get
    End Property

    ''' <summary>
    ''' Read once from the FilesPath app setting when the module is first used, not on each request.
    ''' </summary>
    Public FilePath As String = ConfigurationSettings.AppSettings.Get("FilesPath")

    ''' <summary>
    ''' The code builds its paths on disk with "\", and the relative ones (FilesPath, ErrorLogPath,
    ''' DataExportPath) lie under the data folder. This gives the full path in the system's form ("/"
    ''' where that is its separator), as the directory calls and Response.WriteFile (which takes a
    ''' relative path as one under the site) want it.
    ''' </summary>
    Function DiskPath(ByVal strPath As String) As String
        Return Path.GetFullPath(strPath.Replace("\", Path.DirectorySeparatorChar))
    End Function

    ''' <summary>
    ''' The extension is upper-cased, so ".doc" and ".DOC" give the same icon. Unlisted or missing
    ''' extensions get iconnone.gif, and an empty name gives an empty string.
    ''' </summary>
    Function GetFileIcon(ByVal strFileName As String) As String

        If strFileName <> "" Then
            Dim strExt As String
            Dim objFile As New System.IO.FileInfo(strFileName)
            strExt = UCase(objFile.Extension)
            Select Case strExt
                Case ".XLS"
                    Return "images\iconxls.gif"
                Case ".DOC"
                    Return "images\icondoc.gif"
                Case ".PPT"
                    Return "images\iconppt.gif"
                Case ".TXT"
                    Return "images\icontxt.gif"
                Case ".JPG"
                    Return "images\iconimg.gif"
                Case ".GIF"
                    Return "images\iconimg.gif"
                Case ".PNG"
                    Return "images\iconimg.gif"
                Case ".HTM"
                    Return "images\iconhtm.gif"
                Case ".HTML"
                    Return "images\iconhtm.gif"
                Case Else
                    Return "images\iconnone.gif"
            End Select
        End If
        Return ""
    End Function


    ''' <summary>
    ''' Builds the folder path by following kParent up to two levels above the given folder. For
    ''' folder C under B under A, the result is "A\B\C"; ancestors above that are left out. If the
    ''' id has no row, the result is Nothing, and id 0 returns an empty string.
    ''' </summary>
    Function GetFileLocation(ByVal intFolderID As Integer) As String

        If intFolderID <> 0 Then
            Dim dt1, dt2, dt3 As OleDb.OleDbDataReader
            Dim objData As New DataAccess
            Dim strFolderName As String

            dt1 = objData.GetDataReader("select cName,kParent from Folders where rid = " & intFolderID)
            While dt1.Read = True
                strFolderName = dt1("cName")
                ' Each nested reader is opened for the parent of the current row, so the name is
                ' prefixed with one more ancestor per level.
                dt2 = objData.GetDataReader("select cName,kParent from Folders where rid = " & dt1("kParent"))
                While dt2.Read = True
                    strFolderName = dt2("cName") & "\" & strFolderName
                    dt3 = objData.GetDataReader("select cName,kParent from Folders where rid = " & dt2("kParent"))
                    While dt3.Read = True
                        strFolderName = dt3("cName") & "\" & strFolderName
                    End While
                    dt3.Close()
                End While
                dt2.Close()
            End While
            If Not dt1.IsClosed Then
                dt1.Close()
            ElseIf Not dt2.IsClosed Then
                dt2.Close()
            ElseIf Not dt3.IsClosed Then
                dt3.Close()
            End If

            Return strFolderName
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Callers see the inner exception from the data layer rather than the exception caught here.
    ''' </summary>
    Function GetFileName(ByVal intFileID As Integer) As String
        Dim objData As New DataAccess
        Try
            Return objData.ExecuteScaler("select cname from Files where rid = " & intFileID)
        Catch e As Exception
            Throw e.InnerException
        Finally
            objData = Nothing
        End Try
    End Function

    Function GetFolderName(ByVal intFolderID As Integer) As String
        Dim objData As New DataAccess
        Try
            Return objData.ExecuteScaler("select cname from folders where rid = " & intFolderID)
        Catch e As Exception
            Throw e.InnerException
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns first and last name joined by a space for the user with the given id; errors pass to
    ''' the caller unchanged.
    ''' </summary>
    Function GetUserName(ByVal intuserid As Integer) As String
        Dim objData As New DataAccess
        Try
            Return objData.ExecuteScaler("SELECT cfirstname + ' ' + cLastname from users where rid = " & intuserid)
        Catch e As Exception
            Throw e
        Finally
            objData = Nothing
        End Try
    End Function

    Function GetWorkspaceName(ByVal intRID As Integer) As String
        Dim objData As New DataAccess
        Try
            Return objData.ExecuteScaler("Select cName from Workspaces where rid = " & intRID)
        Catch e As Exception
            Throw e
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same as the id overload, but matches on email; single quotes are doubled so a name like
    ''' O'Neil stays inside the SQL string literal.
    ''' </summary>
    Function GetUserName(ByVal strEmail As String) As String
        Dim objData As New DataAccess
        Try
            Return objData.ExecuteScaler("SELECT cfirstname + ' ' + cLastname from users where cemail = '" & Replace(strEmail, "'", "''") & "'")
        Catch e As Exception
            Throw e
        Finally
            objData = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns the full name of the user on the workflow history row whose kaction is 10 for this
    ''' workflow. Failures are logged and give Nothing. With no declared type, the result is an
    ''' Object.
    ''' </summary>
    Function getTaskOwner(ByVal intTaskID As Integer)
        Dim sResult As String
        Dim objData As New DataAccess
        Try
            sResult = objData.ExecuteScaler("SELECT (select users.cfirstname + ' ' + users.cLastname from users where users.rid = workflowhistory.kusers) from workflowhistory where kworkflow = " & intTaskID & "  and kaction=10;")
        Catch e As Exception
            LogError(e)
        Finally
            objData = Nothing
        End Try
        Return sResult
    End Function

    ''' <summary>
    ''' True only when the Licence table's serial key equals the joined four properties. Any
    ''' exception is swallowed, and the function then ends without a Return, which gives Boolean's
    ''' default False.
    ''' </summary>
    Function vals() As Boolean

        Dim _data As New DataAccess
        Try
            Dim strKey As String = _data.ExecuteScaler("select serialkey from Licence")
            If IsDBNull(strKey) Then
                Return False
            End If
            If strKey = firstTake() & takeTwo() & threesum() & falert() Then
                Return True
            Else
                Return False
            End If
        Catch

        Finally
            _data = Nothing
        End Try

    End Function

    ''' <summary>
    ''' cPerm is a semicolon-separated list of codes: with "1;3;5" and intPer 3, one piece matches
    ''' and the result is True. Each piece is compared with intPer by late-bound conversion.
    ''' </summary>
    Function CheckPermissions(ByVal cPerm As String, ByVal intPer As Integer) As Boolean

        Dim ValidatePerm As Integer
        Dim cArrperm As Array
        Dim i As Integer
        cArrperm = cPerm.Split(";")

        For i = 0 To UBound(cArrperm)

            If cArrperm(i) = intPer Then
                ValidatePerm = 1
            End If

        Next

        If ValidatePerm = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

#End Region


#Region " Error handling "

    ''' <summary>
    ''' Writes one XML file per day, named without zero padding (month 7 day 3 gives "-7-3"). Any
    ''' failure inside the Try is swallowed, so logging never throws back into the caller.
    ''' </summary>
    Sub LogError(ByVal ex As Exception)
        Dim doc As New XmlDocument
        Dim root As XmlElement
        Dim strPath As String = ConfigurationSettings.AppSettings("ErrorLogPath")

        ' The directory is checked and created with the configured path as written, before
        ' DiskPath converts it.
        If Not Directory.Exists(strPath) Then Directory.CreateDirectory(strPath)

        Dim xml As XmlTextWriter
        Try
            strPath = DiskPath(strPath & "\ErrorLog_" & Now.Year & "-" & Now.Month & "-" & Now.Day & ".xml")
            If File.Exists(strPath) Then

                ' An existing log is loaded and a new "Error" element is appended under the root.
                ' The first entry in a new file is written instead as "exception" under
                ' "errorlog".
                doc.Load(strPath)
                root = doc.CreateElement("Error")
                doc.DocumentElement.AppendChild(root)

                ' InnerXml parses its text as markup, so message, source and trace are escaped to
                ' keep characters such as < and & from breaking the document.
                root.InnerXml = "<time>" & Now() & "</time>" & _
                                "<message>" & Security.SecurityElement.Escape(ex.Message) & "</message>" & _
                                "<source>" & Security.SecurityElement.Escape(ex.Source) & "</source>" & _
                                "<trace>" & Security.SecurityElement.Escape(ex.StackTrace) & "</trace>"

                ' The old file is removed before saving the whole updated document back under the
                ' same name.
                File.Delete(strPath)
                doc.Save(strPath)
            Else

                ' A new file starts as a standalone UTF-8 document whose root holds this first
                ' entry.
                xml = New XmlTextWriter(strPath, Encoding.UTF8)

                xml.WriteStartDocument(True)
                xml.WriteStartElement("errorlog")

                xml.WriteStartElement("exception")
                xml.WriteElementString("time", Now())
                xml.WriteElementString("message", ex.Message)
                xml.WriteElementString("source", ex.Source)
                xml.WriteElementString("trace", ex.StackTrace)
                xml.WriteEndElement()

                xml.WriteFullEndElement()
                xml.WriteEndDocument()
                xml.Close()
            End If
        Catch
        Finally
            doc = Nothing
            xml = Nothing
        End Try
    End Sub

#End Region

End Module
