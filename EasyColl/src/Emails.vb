Imports OleDb
Imports System.Web
Module Emails
    ''' <summary>
    ''' Read once, when the module is first used, from the AdminEmailID key of appSettings.
    ''' AppSettings.Get gives Nothing when that key is absent. Every system mail below uses it as
    ''' sender, except FileForwardEmail, which takes its sender from the caller.
    ''' </summary>
    Public AdminEmailID As String = System.Configuration.ConfigurationSettings.AppSettings.Get("AdminEmailID")
    ''' <summary>
    ''' SMTP host name from the MailServer key. Each method copies it into its EmailCom, and
    ''' SendMail hands it to SmtpMail.SmtpServer.
    ''' </summary>
    Public MailServer As String = System.Configuration.ConfigurationSettings.AppSettings.Get("MailServer")

    'Send email to all users of specific WorkSpace
    Public Sub FileUploadEmail(ByVal intWSID As Integer, ByVal FileName As String, Optional ByVal isVer As Boolean = False)
        Dim objdatareader As OleDbDataReader
        Dim strTo As String
        ' cworkspaces holds workspace ids separated by semicolons. Wrapping it in semicolons lets
        ' one LIKE match an id at the start, middle or end with no partial hits. For intWSID 2 the
        ' pattern is '%;2;%', which matches ';5;2;' but not ';12;'.
        Dim strsql As String = "SELECT rid,cEmail from users where ';' & cworkspaces & ';' like '%;" & intWSID & ";%'"
        Dim objDataAccess As New DataAccess
        Try
            objdatareader = objDataAccess.GetDataReader(strsql)
            Do While objdatareader.Read = True
                ' Builds a comma-separated recipient list with a trailing comma: two users give
                ' 'first,second,' from their cEmail values. strTo starts as Nothing, and String +
                ' treats Nothing as empty. With no matching users it stays Nothing and the mail
                ' below is still attempted.
                strTo = strTo + (objdatareader("cemail") & ",")
            Loop

        Catch ex As Exception
            ' Query errors are logged and swallowed. The method goes on and mails whatever
            ' addresses were read before the failure.
            LogError(ex)
        Finally
            ' objdatareader is still Nothing when GetDataReader itself threw.
            If Not objdatareader Is Nothing Then objdatareader.Close()
            objDataAccess = Nothing
        End Try
        Dim em As EmailCom
        em = New EmailCom
        Dim strMsg As String
        em.MailServer = MailServer
        em.BodyFormat = Web.Mail.MailFormat.Html
        em.MailTo = strTo
        em.MailFrom = AdminEmailID
        ' isVer only selects the body wording; the subject is the same for a first upload and for
        ' a new version.
        If isVer = True Then
            strMsg = "Dear User," & "<br>" & "A <b>new version</b> of file is just uploaded in your workspace.<br>File Name: " & FileName & "<br><br><br><font size=2>Please do not reply on this email as this is automatically generated email by the system</font>"
        Else
            strMsg = "Dear User," & "<br>" & "A file is just uploaded in your workspace.<br>File Name: " & FileName & "<br><br><br><font size=2>Please do not reply on this email as this is automatically generated email by the system</font>"
        End If
        em.MailBody = strMsg
        em.MailSubject = "A new file is uploaded in your workspace"
        ' SendMail sits outside the Try, so SMTP errors reach the caller, unlike the query errors
        ' above.
        em.SendMail()
    End Sub

    'Send email with attachment to the user
    Public Sub FileForwardEmail(ByVal strEmailFrom As String, ByVal strEmailTo As String, ByVal strSub As String, ByVal strMsg As String, ByVal intFileid As Integer, ByVal intVer As Integer, ByVal intWS As Integer)
        Dim strFilePath As String
        Dim strFileActualName As String
        Dim intFolderId As Integer
        Dim objDataAccess As New DataAccess
        Dim strsql As String = "select (kFiles & '_' & iDate & iTime & '\' & (select cName from Files where rid = " & intFileid & ")) as filepath from FileHistory where kFiles = " & intFileid & " and iVer=" & intVer & " order by rid asc"
        strFileActualName = CStr(objDataAccess.ExecuteScaler(strsql))
        intFolderId = objDataAccess.ExecuteScaler("Select kFolder from Files where rid = " & intFileid)
        ' The full location is FilePath \ workspace name \ folder location \ the relative path
        ' above. DeleteFile in ListFiles removes the same '<id>_<iDate><iTime>' directory.
        strFilePath = FilePath & "\" & GetWorkspaceName(intWS) & "\" & GetFileLocation(intFolderId) & "\" & strFileActualName
        Dim em As EmailCom
        em = New EmailCom
        em.MailServer = MailServer
        em.BodyFormat = Web.Mail.MailFormat.Html
        em.MailTo = strEmailTo
        em.MailFrom = strEmailFrom
        em.MailBody = strMsg
        em.MailSubject = strSub
        ' SendMail splits Attachments on commas, so this single path becomes one attachment; a
        ' comma inside the path would make it two names.
        em.Attachments = DiskPath(strFilePath)
        em.SendMail()
    End Sub

    'Send email on forget passwords
    Public Sub ForgetPasswordEmail(ByVal stremail As String, ByVal strpwd As String)
        Dim strMsg As String
        ' The login ID shown is the email address itself. The password goes into the HTML body as
        ' the caller passes it.
        strMsg = "Dear User," & "<br><br>" & "Your account access details:<br>Login ID: " & stremail & "<br>Password: " & strpwd & "<br><br><br><font size=2>Please do not reply on this email as this is automatically generated email by the system</font>"
        Dim em As EmailCom
        em = New EmailCom
        em.MailServer = MailServer
        em.BodyFormat = Web.Mail.MailFormat.Html
        em.MailTo = stremail
        em.MailFrom = AdminEmailID
        em.MailBody = strMsg
        em.MailSubject = "Your account access details"
        ' There is no Try here, so a send failure reaches the caller, unlike in
        ' AccountActiveEmail.
        em.SendMail()
    End Sub

    'Send email on account activation
    Public Sub AccountActiveEmail(ByVal stremail As String, ByVal strpwd As String)
        Dim strMsg As String
        strMsg = "Dear User," & "<br><br>" & "Your account is just activeted by TorteTia Administrator." & "<br><br>Please use following details for login:<br>Login ID: " & stremail & "<br>Password: " & strpwd & "<br><br><br><font size=2>Please do not reply on this email as this is automatically generated email by the system</font>"
        Dim em As EmailCom
        em = New EmailCom
        ' Send failures are logged and swallowed here, so the caller cannot tell whether the
        ' activation mail went out.
        Try
            em.MailServer = MailServer
            em.BodyFormat = Web.Mail.MailFormat.Html
            em.MailTo = stremail
            em.MailFrom = AdminEmailID
            em.MailBody = strMsg
            em.MailSubject = "Account activation"
            em.SendMail()
        Catch ex As Exception
            LogError(ex)
        Finally
            em = Nothing
        End Try
    End Sub

    'Send email to all assignees
    Public Sub CreateWorkpathEmail(ByVal strRIDs As String)
        ' strRIDs is pasted into IN (...), so it must be user ids separated by commas: '4,9' gives
        ' 'rid in (4,9)'. An empty string leaves 'in ()', the query fails and the error is logged
        ' below.
        Dim strsql As String = "Select cEmail from users where rid in (" & strRIDs & ")"
        Dim strEmailStr As String
        Dim objDataAccess As New DataAccess
        Dim objdatareader As OleDbDataReader
        Try
            objdatareader = objDataAccess.GetDataReader(strsql)
            Do While objdatareader.Read = True
                ' Same trailing-comma list as in FileUploadEmail. Rows read before an error are
                ' still mailed.
                strEmailStr = strEmailStr + (objdatareader("cEmail") & ",")
            Loop
        Catch ex As Exception
            LogError(ex)
        Finally
            If Not objdatareader Is Nothing Then objdatareader.Close()
            objDataAccess = Nothing
        End Try
        Dim strMsg As String
        strMsg = "Dear User," & "<br><br>" & "A new task is created in your workspace.<br>You are one of the assignees in this task." & "<br><br><br><font size=2>Please do not reply on this email as this is automatically generated email by the TorteTia.</font>"
        Dim em As EmailCom
        em = New EmailCom
        em.MailServer = MailServer
        em.BodyFormat = Web.Mail.MailFormat.Html
        em.MailTo = strEmailStr
        em.MailFrom = AdminEmailID
        em.MailBody = strMsg
        em.MailSubject = "A new task is created in your workspace"
        em.SendMail()
    End Sub


    ''' <summary>
    ''' Collects the parts of one message through write-only setters; SendMail then copies them into
    ''' a System.Web.Mail.MailMessage. Fields default to empty strings, HTML format and normal
    ''' priority. The methods above never set CC, BCC or Priority, so those defaults go out.
    ''' </summary>
    Public Class EmailCom
        Private m_mailto As String = ""
        Private m_from As String = ""
        Private m_subject As String = ""
        Private m_body As String = ""
        Private m_smtpServer As String = ""
        Private m_Attachments As String = ""
        Private m_CC As String = ""
        Private m_BCC As String = ""
        Private m_MailFormat As Web.Mail.MailFormat = Web.Mail.MailFormat.Html
        Private m_Priority As Web.Mail.MailPriority = Web.Mail.MailPriority.Normal

        Public Sub SendMail()
            Try
                Try
                    Dim oMessage As New System.Web.Mail.MailMessage
                    oMessage.To = m_mailto
                    oMessage.From = m_from
                    oMessage.Subject = m_subject
                    oMessage.Body = m_body
                    oMessage.Cc = m_CC
                    oMessage.Bcc = m_BCC
                    oMessage.BodyFormat = m_MailFormat
                    oMessage.Priority = m_Priority
                    ' Length is an Integer used as a condition: any non-zero length after trimming
                    ' counts as true. An empty or blank Attachments adds nothing.
                    If Trim(m_Attachments).Length Then
                        Dim strAttachments() As String = m_Attachments.Split(",")
                        Dim intAttachCount As Integer
                        ' Each comma-separated piece becomes one MailAttachment, so 'a.txt,b.pdf'
                        ' gives two. A trailing comma would leave an empty name as the last piece.
                        For intAttachCount = 0 To UBound(strAttachments)
                            oMessage.Attachments.Add(New System.Web.Mail.MailAttachment(strAttachments(intAttachCount)))
                        Next
                    End If

                    'SEND MESSAGE
                    Web.Mail.SmtpMail.SmtpServer = m_smtpServer
                    ' SmtpMail.SmtpServer is Shared, so the assignment just above applies
                    ' process-wide and must come before Send.
                    Web.Mail.SmtpMail.Send(oMessage) 'send mail
                Catch ex As HttpException
                    ' Both handlers rethrow unchanged, so every exception from building or sending
                    ' reaches the caller of SendMail.
                    Throw
                End Try
            Catch ex As Exception
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' All setters are write-only: no value can be read back, and only SendMail reads the
        ''' fields.
        ''' </summary>
        Public WriteOnly Property MailTo() As String
            Set(ByVal Value As String)
                m_mailto = Value
            End Set
        End Property

        Public WriteOnly Property MailFrom() As String
            Set(ByVal Value As String)
                m_from = Value
            End Set
        End Property

        Public WriteOnly Property MailSubject() As String
            Set(ByVal Value As String)
                m_subject = Value
            End Set
        End Property

        Public WriteOnly Property MailBody() As String
            Set(ByVal Value As String)
                m_body = Value
            End Set
        End Property

        Public WriteOnly Property MailServer() As String
            Set(ByVal Value As String)
                m_smtpServer = Value
            End Set
        End Property

        Public WriteOnly Property Attachments() As String
            Set(ByVal Value As String)
                m_Attachments = Value
            End Set
        End Property

        Public WriteOnly Property MailCC() As String
            Set(ByVal CCValue As String)
                m_CC = CCValue
            End Set
        End Property

        Public WriteOnly Property MailBCC() As String
            Set(ByVal BCCValue As String)
                m_BCC = BCCValue
            End Set
        End Property

        Public WriteOnly Property BodyFormat() As Web.Mail.MailFormat
            Set(ByVal MailFormatValue As Web.Mail.MailFormat)
                m_MailFormat = MailFormatValue
            End Set
        End Property

        Public WriteOnly Property Priority() As Web.Mail.MailPriority
            Set(ByVal PriorityValue As Web.Mail.MailPriority)
                m_Priority = PriorityValue
            End Set
        End Property

    End Class

End Module
