Imports System.Web.Services
Imports System.ComponentModel
Imports System.IO
Imports OleDb

''' <summary>
''' Exposes web methods that let a client list workspaces, list folders as flat paths, and upload a
''' file as a new first version. UploadFile copies its arguments into instance fields.
''' AuthenticateUser then checks the credentials against Users and sets m_User. SaveData reads those
''' fields to insert the Files and FileHistory rows and to write the bytes under a directory named
''' from the new file id and the current date and time. The fields hold per-call state, so SaveData
''' and FileUpload only make sense after UploadFile has filled them in that order.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/EasyColl/intelliws")> _
Public Class intelliws
    Inherits System.Web.Services.WebService

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    Private m_date As String
    Private m_time As String
    Private m_desc As String
    Private m_Folder As Integer
    Private m_User As Integer
    Private m_Allow As Boolean
    Private m_WS As Integer
    Private m_name As String
    Private strWS As String
    Private m_ofile() As Byte

    <WebMethod()> Function getWorkspace() As DataSet
        Dim dbAccess As New DataAccess
        Dim dsWorkspaces As DataSet

        Try
            ' Returns the rid and cname of every workspace. On error the exception is logged and
            ' the function returns Nothing.
            dsWorkspaces = dbAccess.GetDataSet("Select rid,cname from workspaces")
            Return dsWorkspaces
        Catch ex As Exception
            LogError(ex)
        Finally
            dbAccess = Nothing
        End Try
    End Function
    <WebMethod()> Function UploadFile(ByVal ofile() As Byte, _
                        ByVal strName As String, _
                        ByVal strDesc As String, _
                        ByVal intFolder As Integer, _
                        ByVal bAllow As Boolean, _
                        ByVal intWS As Integer, _
                        ByVal strUsername As String, _
                        ByVal strPassword As String) As String

        ' vals() is checked first, so a rejected call sets no fields and reaches no database.
        If Not vals() Then Return "Not allowed"
        m_name = strName
        m_desc = strDesc
        m_Folder = intFolder
        m_Allow = bAllow
        m_WS = intWS
        m_ofile = ofile
        ' m_WS must be set before AuthenticateUser, which compares it with the user's workspace
        ' list. m_User is set only by that check, and SaveData later writes it into FileHistory.
        strWS = GetWorkspaceName(intWS)
        If AuthenticateUser(strUsername, strPassword) = False Then Return "Login Failed"

        Try
            ' Any result other than exists or done, including an exception, is reported as a
            ' failed upload.
            Select Case SaveData()
                Case "error"
                    Return "Failed to upload file"
                Case "exists"
                    Return "A file is already exists with the same name at selected location, try uploading as a new version"
                Case "done"
                    Return "File uploaded successfully"
                Case Else
                    Return "Failed to upload file"
            End Select
        Catch ex As Exception
            Return "Failed to upload file"
        Finally
            ofile = Nothing
        End Try
    End Function
    Private Function CheckName(ByVal strName) As Boolean
        Dim dbaccess As New DataAccess
        Dim intRID As Integer

        ' A returned id greater than zero means the name is already taken in this folder and
        ' workspace, so the function returns False.
        intRID = dbaccess.ExecuteScaler("select rid from Files where cName = '" & Replace(CStr(strName), "'", "''") & "' and kfolder = " & m_Folder & " and kworkspace = " & m_WS)
        If intRID > 0 Then Return False
        Return True
    End Function

    Private Function CheckRights(ByVal strName) As Boolean
        Dim dbaccess As New DataAccess
        Dim intStatus As Integer

        intStatus = dbaccess.ExecuteScaler("select kstatus from Files where cName = '" & Replace(CStr(strName), "'", "''") & "' and kfolder = " & m_Folder & " and kworkspace = " & m_WS)
        If intStatus = 7 Then Return False
        Return True
    End Function

    Private Function SaveData() As String
        Try
            Dim intVer As Integer = 1
            Dim strName As String = m_name
            ' A blank name, a name with path characters or a name of only dots returns error. A
            ' duplicate returns exists. Rows are inserted only after both checks pass.
            If Not IsPlainFileName(strName) Then Return "error"
            If Not CheckName(strName) Then Return "exists"

            ' Single quotes are doubled in the name and description. kStatus is 8 when bAllow is
            ' True and 7 otherwise.
            Dim strSQL As String = "Insert into Files(cName,cDesc,kFolder,kStatus,kWorkspace) values('" & Replace(strName, "'", "''") & "','" & Replace(m_desc, "'", "''") & "'," & m_Folder & "," & IIf(m_Allow, 8, 7) & "," & m_WS & ")"
            Dim dbAccess As DataAccess
            Try
                dbAccess = New DataAccess
                dbAccess.ExecuteQuery(strSQL)
            Catch ex As OleDbException
                LogError(ex)
                ' A failed insert is logged, and Exit Function returns Nothing, which UploadFile's
                ' Case Else reports as a failure.
                Exit Function
            End Try
            Dim intUID As Integer
            Dim sqlstr As String
            Dim strFullPath As String
            ' The new id is read back as the highest rid with the same name, folder and workspace,
            ' which are passed as parameters.
            intUID = CInt(dbAccess.ExecuteScaler("Select max(rid) from Files where cName = ? and kFolder = ? and kWorkspace = ?", strName, m_Folder, m_WS))
            Me.m_date = GetNumDate()
            Me.m_time = GetNumTime()
            ' Every upload records version 1, user m_User and the upload action. m_date is
            ' unquoted and m_time is quoted.
            sqlstr = "Insert into FileHistory(kFiles,iVer,kUsers,kAction,iDate,iTime) values(" & intUID & "," & intVer & "," & m_User & "," & AppActions.UploadFile & "," & m_date & ",'" & m_time & "')"
            dbAccess.ExecuteQuery(sqlstr)
            dbAccess = Nothing
            ' Folder 0 is the workspace root, so no folder location is added to the path. For
            ' example, id 12 in folder 0 gives FilePath\workspace name\12_ followed by the date
            ' and time digits.
            If m_Folder = 0 Then
                strFullPath = FilePath & "\" & strWS & "\" & intUID & "_" & m_date & m_time
            Else
                strFullPath = FilePath & "\" & strWS & "\" & GetFileLocation(m_Folder) & "\" & intUID & "_" & m_date & m_time
            End If
            ' strFullPath names a directory, and FileUpload writes the file inside it under its
            ' own name.
            FileUpload(strFullPath, strName)
            Return "done"
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rejects Nothing, blank names, any character that is invalid in a file name such as \ or /,
    ''' and names made only of dots and spaces such as "..". The name therefore stays a single path
    ''' segment inside the new directory.
    ''' </summary>
    Private Function IsPlainFileName(ByVal strName As String) As Boolean
        If strName Is Nothing OrElse strName.Trim() = "" Then Return False
        If strName.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 Then Return False
        Return strName.Trim().Trim("."c) <> ""
    End Function

    Private Sub FileUpload(ByVal strPath As String, ByVal strFileName As String)
        Dim osfile As FileStream
        Dim myBinaryWriter As BinaryWriter

        Try
            ' CreateDirectory does nothing if the directory already exists. FileMode.Create
            ' overwrites a file of the same name.
            Directory.CreateDirectory(DiskPath(strPath))
            osfile = New FileStream(strPath & "\" & strFileName, FileMode.Create)
            myBinaryWriter = New BinaryWriter(osfile)
            myBinaryWriter.Write(m_ofile)
        Catch ex As Exception
            LogError(ex)
            ' The exception is rethrown after logging, so SaveData's catch turns it into a failed
            ' upload. Finally closes the writer before the stream.
            Throw
        Finally
            If Not myBinaryWriter Is Nothing Then myBinaryWriter.Close()
            If Not osfile Is Nothing Then osfile.Close()
        End Try
    End Sub

    Private Function AuthenticateUser(ByVal strUsername As String, ByVal strPassword As String) As Boolean
        Dim dbaccess As New DataAccess
        ' Reads at most one Users row whose email and password equal the arguments.
        Dim strQuery As String = "select top 1 rid,cemail,kroles,cpwd,cworkspaces,kstatus,cpermissions from Users where cemail = '" & Replace(strUsername, "'", "''") & "' and cpwd = '" & Replace(strPassword, "'", "''") & "'"
        Dim dr As OleDbDataReader = dbaccess.GetDataReader(strQuery)
        Dim strEmail, strPwd, strPer, strWorkSpace As String
        Dim intStatus As Integer
        While dr.Read
            m_User = dr("rid")
            strEmail = dr("cemail")
            strPwd = dr("cpwd")
            strPer = CFN(dr("cpermissions"), 0)
            strWorkSpace = dr("cworkspaces")
            intStatus = dr("kstatus")
        End While
        dr.Close()

        ' Login fails when no row was read, because strEmail stays empty, or when kstatus is 1.
        If strEmail = "" Or intStatus = 1 Then
            Return False
        Else
            ' cworkspaces is split on semicolons, and the user passes only if one entry equals
            ' m_WS. For example, "2;5;9" passes for m_WS 5. If nothing matches, the function ends
            ' without a Return and yields the Boolean default False.
            Dim arrSplit As Array = strWorkSpace.Split(";"c)
            Dim i As Integer
            For i = 0 To UBound(arrSplit)
                If arrSplit(i) = m_WS Then
                    Return True
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Returns one table of rid and cname for workspace intrid. It holds a root row with rid 0 and
    ''' name \, then each top folder, its children and its grandchildren in depth-first order, each
    ''' named by its backslash-joined path such as Docs\Specs\Old. Deeper folders are not listed. On
    ''' any exception the empty Catch lets the function end and return Nothing.
    ''' </summary>
    <WebMethod()> Function getFolders(ByVal intrid As Integer) As DataSet
        Dim dbAccess As New DataAccess
        Dim mdt As New DataTable
        Dim drr, dr, dt As OleDbDataReader
        mdt.Columns.Add("rid", GetType(Integer))
        mdt.Columns.Add("cname", GetType(String))
        Try
            Dim ds As DataSet
            Dim dRow As DataRow = mdt.NewRow()
            dRow.Item("rid") = "0"
            dRow.Item("cname") = "\"
            mdt.Rows.Add(dRow)
            drr = dbAccess.GetDataReader("select rid,cname from folders where kparent = 0" & " and kworkspace = " & intrid)
            While drr.Read
                dRow = mdt.NewRow()
                dRow.Item("rid") = drr(0)
                dRow.Item("cname") = drr(1)
                mdt.Rows.Add(dRow)
                dr = dbAccess.GetDataReader("select rid,cname from folders where kparent = " & drr(0) & " and kworkspace = " & intrid)
                While dr.Read
                    dRow = mdt.NewRow()
                    dRow.Item("rid") = dr(0)
                    dRow.Item("cname") = drr(1) & "\" & dr(1)
                    mdt.Rows.Add(dRow)
                    dt = dbAccess.GetDataReader("select rid,cname from folders where kparent = " & dr(0) & " and kworkspace = " & intrid)
                    While dt.Read
                        dRow = mdt.NewRow()
                        dRow.Item("rid") = dt(0)
                        dRow.Item("cname") = drr(1) & "\" & dr(1) & "\" & dt(1)
                        mdt.Rows.Add(dRow)
                    End While
                    dt.Close()
                End While
                dr.Close()
            End While
            drr.Close()
            ds = New DataSet
            ds.Tables.Add(mdt)
            Return ds
        Catch ex As Exception
        Finally
            dbAccess = Nothing
        End Try
    End Function

End Class
