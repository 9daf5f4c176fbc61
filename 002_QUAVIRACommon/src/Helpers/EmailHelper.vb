' Builds an email and delivers it in one of two ways: over SMTP using a remote-server record, or
' by starting the local Outlook executable with command-line arguments that open a prefilled
' compose window. Callers first fill the To, CC, BCC and reply-to lists (one address at a time or
' from a data table), the subject, the body and any file or report attachments, and then call Send
' or OpenOutlookMessage. Send loads the server record once into a field and calls TrySend up to a
' set number of times. Both delivery paths read the Config record and refuse a non-live database
' or build that has no test address. When a test address is set, both paths append a warning
' listing the intended recipients, and every email except a single-recipient alert goes only to
' the test address.
Namespace Helpers

  Public Class EmailHelper
    ''' <summary>
    ''' Server record ID that Send uses to load the record when no cache item was passed in; the
    ''' constructor turns Nothing into MainEmail.
    ''' </summary>
    Private ReadOnly _emailRemoteServerID As Integer?
    ''' <summary>
    ''' To, CC and BCC feed both delivery paths, while the reply-to list is read only by TrySend.
    ''' </summary>
    Private ReadOnly _recipientList As New List(Of Net.Mail.MailAddress)
    Private ReadOnly _ccList As New List(Of Net.Mail.MailAddress)
    Private ReadOnly _bccList As New List(Of Net.Mail.MailAddress)
    Private ReadOnly _replyToList As New List(Of Net.Mail.MailAddress)
    ''' <summary>
    ''' Reports are rendered when they are attached; TrySend attaches their MemoryStream and
    ''' OpenOutlookMessage writes their ByteData to temp files.
    ''' </summary>
    Private ReadOnly _reportAttachments As New List(Of EmailReportAttachment)

    ''' <summary>
    ''' Loaded lazily by Send and then reused by every retry and later send. TrySend reads row 0
    ''' without checking it, so it relies on Send having validated the record first.
    ''' </summary>
    Private _emailRemoteServerCacheItem As DAL.Framework.CacheItem
    Private _errorPrefix As String

    Public Property Subject As String
    Public Property Body As String
    ''' <summary>
    ''' An entry with Content Nothing holds a path that is read from disk at send time, and the
    ''' bytes are then stored back into the entry.
    ''' </summary>
    Public Property Attachments As New List(Of EmailAttachment)
    Public Property IsHighPriority As Boolean
    ''' <summary>
    ''' Read only by OpenOutlookMessage, where it lets the compose window open with an empty To
    ''' list.
    ''' </summary>
    Public Property IsAllowBlankRecipient As Boolean
    ''' <summary>
    ''' Suppresses the remote-server signature that TrySend otherwise appends to the body.
    ''' </summary>
    Public Property IsHideFooter As Boolean

    Public ReadOnly Property HasRecipient As Boolean
      Get
        Return _recipientList.Count > 0
      End Get
    End Property

    Public ReadOnly Property HasCCRecipient As Boolean
      Get
        Return _ccList.Count > 0
      End Get
    End Property

    Public ReadOnly Property HasBCCRecipient As Boolean
      Get
        Return _bccList.Count > 0
      End Get
    End Property

    ''' <summary>
    ''' True only when the To list holds exactly one address equal to RENNONOR.AlertEmailAddress.
    ''' Such an email skips test redirection in both paths, and TrySend still delivers it to the
    ''' real lists on a non-live build.
    ''' </summary>
    Private ReadOnly Property IsAlertEmail As Boolean
      Get
        If _recipientList.Count = 1 Then
          Return _recipientList(0).Address = RENNONOR.AlertEmailAddress
        End If

        Return False
      End Get
    End Property

    ''' <summary>
    ''' Heading for SMTP failure messages; while nothing has been set, it falls back to a default
    ''' that quotes the current Subject.
    ''' </summary>
    Public Property ErrorPrefix As String
      Get
        Return If(_errorPrefix, $"An error occurred while sending the email '{Subject}'")
      End Get
      Set(value As String)
        _errorPrefix = value
      End Set
    End Property

    ''' <summary>
    ''' A caller may pass an already-loaded server record so that Send skips the lookup; Send does
    ''' not validate a record supplied this way.
    ''' </summary>
    Public Sub New(Optional remoteServerID As Integer? = Nothing, Optional remoteServerCacheItem As DAL.Framework.CacheItem = Nothing)
      _emailRemoteServerID = If(remoteServerID, DAL.Constants.Enums.RemoteServer.MainEmail)
      _emailRemoteServerCacheItem = remoteServerCacheItem
    End Sub

    Public Function Send(Optional isBodyHtml As Boolean = True, Optional timeout As Integer? = Nothing, Optional attempts As Integer = 2) As EmailHelperResult
      ' The record is looked up only on the first call. A failed lookup, or a result that is not
      ' exactly one row, returns before the recipient check.
      If _emailRemoteServerCacheItem Is Nothing Then
        _emailRemoteServerCacheItem = RENNONOR.DataLayer.RemoteServer.Get(_emailRemoteServerID)

        If Not _emailRemoteServerCacheItem.Success Then
          Return New EmailHelperResult(_emailRemoteServerCacheItem.ExtendedErrorMessage)
        ElseIf Not _emailRemoteServerCacheItem.IsSingleRow Then
          Return New EmailHelperResult("The Email Remote Server record could not be found.")
        End If
      End If

      ' Any one of the three lists is enough to send; reply-to addresses alone do not count.
      If Not HasRecipient AndAlso Not HasCCRecipient AndAlso Not HasBCCRecipient Then
        Return New EmailHelperResult($"The email could not be sent because there are no email recipients")
      End If

      Dim result As New EmailHelperResult

      ' The first attempt whose result is not flagged critical ends the loop with a new default
      ' result. Otherwise the loop sleeps one second and tries again, and after the last attempt
      ' it returns that attempt's result. With the default of 2, there are at most two tries and
      ' two sleeps; with 0 the loop never runs and the default result is returned.
      For i As Integer = 1 To attempts
        result = TrySend(isBodyHtml, timeout)

        If Not result.IsCriticalError Then
          Return New EmailHelperResult
        End If

        Threading.Thread.Sleep(1000)
      Next

      Return result
    End Function

    ''' <summary>
    ''' The display name defaults to the address. A Nothing address is ignored without any error,
    ''' but a malformed one throws from the MailAddress constructor instead of being returned as a
    ''' result. The next three methods follow the same rules.
    ''' </summary>
    Public Sub AddRecipient(emailAddress As String, Optional displayName As String = Nothing)
      displayName = If(displayName, emailAddress)

      If emailAddress IsNot Nothing Then
        _recipientList.Add(New System.Net.Mail.MailAddress(emailAddress, displayName))
      End If
    End Sub

    Public Sub AddCCRecipient(emailAddress As String, Optional displayName As String = Nothing)
      displayName = If(displayName, emailAddress)

      If emailAddress IsNot Nothing Then
        _ccList.Add(New System.Net.Mail.MailAddress(emailAddress, displayName))
      End If
    End Sub

    Public Sub AddBCCRecipient(emailAddress As String, Optional displayName As String = Nothing)
      displayName = If(displayName, emailAddress)

      If emailAddress IsNot Nothing Then
        _bccList.Add(New System.Net.Mail.MailAddress(emailAddress, displayName))
      End If
    End Sub

    Public Sub AddReplyToRecipient(emailAddress As String, Optional displayName As String = Nothing)
      displayName = If(displayName, emailAddress)

      If emailAddress IsNot Nothing Then
        _replyToList.Add(New System.Net.Mail.MailAddress(emailAddress, displayName))
      End If
    End Sub

    ''' <summary>
    ''' Rendering happens inside the EmailReportAttachment constructor, so data and render errors
    ''' show up here. A CacheItemException reports its user message, any other exception reports its
    ''' Message, and on failure nothing is added to the list.
    ''' </summary>
    Public Function AttachPDFReport(report As CloudStreet.Reporting.Interfaces.IReport) As EmailHelperResult
      Try
        _reportAttachments.Add(New EmailReportAttachment(report, EmailReportAttachment.FileTypeOption.PDF))
      Catch ex As Structures.CacheItemException
        Return New EmailHelperResult($"An error occurred while generating report data: {ex.UserErrorMessage}")
      Catch ex As Exception
        Return New EmailHelperResult($"An error occurred while attaching the report: {ex.Message}")
      End Try

      Return New EmailHelperResult
    End Function

    ''' <summary>
    ''' Same as the PDF variant except for the output type and the wording of the error text.
    ''' </summary>
    Public Function AttachExcelReport(report As CloudStreet.Reporting.Interfaces.IReport) As EmailHelperResult
      Try
        _reportAttachments.Add(New EmailReportAttachment(report, EmailReportAttachment.FileTypeOption.XLSX))
      Catch ex As Structures.CacheItemException
        Return New EmailHelperResult($"An error occurred while getting report data: {ex.UserErrorMessage}")
      Catch ex As Exception
        Return New EmailHelperResult($"An error occurred while generating the report: {ex.Message}")
      End Try

      Return New EmailHelperResult
    End Function

    ''' <summary>
    ''' Content is left as Nothing to mark a path that is read later, so a missing or locked file
    ''' only fails when the email is sent.
    ''' </summary>
    Public Sub AddAttachment(filePath As String)
      Dim attachment As New EmailAttachment With {.FileName = filePath, .Content = Nothing}
      Attachments.Add(attachment)
    End Sub

    ''' <summary>
    ''' The bytes are held in memory; TrySend names the attachment using only the file-name part of
    ''' fileName.
    ''' </summary>
    Public Sub AddAttachment(fileName As String, content As Byte())
      Dim attachment As New EmailAttachment With {.FileName = fileName, .Content = content}
      Attachments.Add(attachment)
    End Sub


    ''' <summary>
    ''' Each row is handled on its own. Rows whose address is null are skipped, and the display name
    ''' comes from the address column unless a separate column is given. The first flag column that
    ''' is set and true decides the list, in the order CC, BCC, reply-to; a row with none goes to
    ''' To. For example, a row with isCC False and isBCC True lands in BCC only. Any exception, such
    ''' as a null in a Boolean flag column, is returned as an error, and rows added before it stay
    ''' in the lists.
    ''' </summary>
    Public Function AddRecipientData(cacheItem As DAL.Framework.CacheItem, emailAddressColumn As String, Optional displayNameColumn As String = Nothing, Optional isCCColumn As String = Nothing, Optional isBCCColumn As String = Nothing, Optional isReplyToColumn As String = Nothing) As EmailHelperResult
      If Not cacheItem.Success Then
        Return New EmailHelperResult(cacheItem.ExtendedErrorMessage)
      End If

      displayNameColumn = If(displayNameColumn, emailAddressColumn)

      Try
        For Each dr As DataRow In cacheItem.Data.Rows
          If dr.Field(Of String)(emailAddressColumn) Is Nothing Then
            Continue For
          End If

          Dim recipient As New Net.Mail.MailAddress(dr.Field(Of String)(emailAddressColumn), dr.Field(Of String)(displayNameColumn))

          If isCCColumn IsNot Nothing AndAlso dr.Field(Of Boolean)(isCCColumn) Then
            _ccList.Add(recipient)
          ElseIf isBCCColumn IsNot Nothing AndAlso dr.Field(Of Boolean)(isBCCColumn) Then
            _bccList.Add(recipient)
          ElseIf isReplyToColumn IsNot Nothing AndAlso dr.Field(Of Boolean)(isReplyToColumn) Then
            _replyToList.Add(recipient)
          Else
            _recipientList.Add(recipient)
          End If
        Next
      Catch ex As Exception
        Return New EmailHelperResult($"An error occurred while generating the recipient list:{vbCrLf}{vbCrLf}{ex.Message}")
      End Try

      Return New EmailHelperResult
    End Function

    ''' <summary>
    ''' Opens a new compose window in the current user's Outlook rather than sending anything. The
    ''' recipients, subject and body are encoded into a mailto-style string and passed with "/m",
    ''' and at most one file is passed with "/a". Failures come back as results instead of
    ''' exceptions.
    ''' </summary>
    Public Function OpenOutlookMessage() As EmailHelperResult
      Dim dataCacheItem As DAL.Silos.Config.CacheItem = RENNONOR.DataLayer.Config.Get

      If Not dataCacheItem.Success Then
        Return New EmailHelperResult(dataCacheItem.ExtendedErrorMessage)
      ElseIf Not dataCacheItem.IsSingleRow Then
        Return New EmailHelperResult("The Config record could not be found.")
      End If

      Dim attachmentList As New List(Of String)

      Dim testEmail As Net.Mail.MailAddress = Nothing

      ' A null or empty TESTEMAILADDRESS means no test address is configured.
      If Not String.IsNullOrEmpty(dataCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.TESTEMAILADDRESS)) Then
        testEmail = New Net.Mail.MailAddress(dataCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.TESTEMAILADDRESS))
      End If

      'Add File Attachments first
      For Each fi As EmailAttachment In Attachments
        ' Path entries are read, their bytes are cached in Content, and a copy is written to the
        ' temp folder. Entries that already have Content are not written out and so are not
        ' included here.
        If fi.Content Is Nothing Then

          Dim b As Byte()
          Dim inStream As IO.BinaryReader = New IO.BinaryReader(IO.File.OpenRead(fi.FileName))
          b = inStream.ReadBytes(CInt(inStream.BaseStream.Length))
          fi.Content = b
          inStream.Close()
          inStream.Dispose()
          Dim tempPath As String = IO.Path.Combine(IO.Path.GetTempPath(), fi.FileName)
          IO.File.WriteAllBytes(tempPath, b)
          attachmentList.Add(tempPath)
        End If
      Next

      'Create the PDF and Excel attachements
      For Each rep As EmailReportAttachment In _reportAttachments
        ' Each report's bytes are written to the temp folder under the report's own file name.
        Dim attachmentName As String = IO.Path.Combine(IO.Path.GetTempPath(), rep.FileName)
        IO.File.WriteAllBytes(IO.Path.Combine(IO.Path.GetTempPath(), attachmentName), rep.ByteData)
        attachmentList.Add(attachmentName)
      Next

      ' Only one file can be passed with "/a", so more than one entry in total, files and reports
      ' together, is refused. The check runs after the temp files have already been written.
      If attachmentList.Count > 1 Then
        Return New EmailHelperResult("Only one Attachment is supported")
      End If

      Try

        ' Same rule as in TrySend: a non-live database, or a non-live build, must have a test
        ' address.
        If Not dataCacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.Config.Fields.ISLIVEDATABASE) AndAlso testEmail Is Nothing Then
          Return New EmailHelperResult("A Test Email Address must be configured for a non-Live database")
        ElseIf Not RENNONOR.IsLiveBuild AndAlso testEmail Is Nothing Then
          Return New EmailHelperResult("A Test Email Address must be configured for a non-Live build")
        End If

        ' Looks for an Outlook process in this user's session only. If none is found, it starts
        ' outlook.exe and searches once more straight away, with no wait in between.
        Dim sessionId As Integer = Diagnostics.Process.GetCurrentProcess.SessionId
        Dim outlookApp As Diagnostics.Process = GetOutlookProcess(sessionId)

        If outlookApp Is Nothing Then
          Diagnostics.Process.Start("outlook.exe")
          outlookApp = GetOutlookProcess(sessionId)
        End If

        If outlookApp Is Nothing Then
          Return New EmailHelperResult("Unable to connect to Outlook for the current User")
        End If

        ' "&" separates the mailto parameters, so a literal "&" in the subject is sent as %26. The
        ' encoded value is written back into Subject, so a later call on the same instance sees
        ' %26; the body below is handled the same way.
        Dim sSubject As String = ""
        If Not String.IsNullOrEmpty(Subject) Then
          Subject = Subject.Replace("&", "%26")
          sSubject = "&subject=" & Subject
        End If

        Dim sBody As String = ""
        If Not String.IsNullOrEmpty(Body) Then
          Body = Body.Replace("&", "%26")
          sBody = "&body=" & Body
        End If

        ' Addresses are joined with ";" and followed by "?", which begins the parameter part: a@x
        ' and b@y give "a@x;b@y?". An empty list leaves sTo empty, which is only allowed when
        ' IsAllowBlankRecipient is set.
        Dim sTo As String = ""
        Dim sCC, sBCC As String
        If _recipientList.Count > 0 Then
          For Each ea As Net.Mail.MailAddress In _recipientList
            If sTo <> "" Then
              sTo += ";"
            End If
            sTo += ea.Address.ToString
          Next

          If sTo <> "" Then
            sTo += "?"
          End If
        ElseIf Not IsAllowBlankRecipient Then
          Return New EmailHelperResult("You must enter at least one recipient")
        End If

        ' The cc parameter is always present, since it is the first parameter after "?". Each
        ' address is followed by ";", so one CC of c@z gives "cc=c@z;", and an empty list gives
        ' "cc=;".
        sCC = "cc="
        If _ccList.Count > 0 Then
          For Each ea As Net.Mail.MailAddress In _ccList
            sCC += ea.Address.ToString + ";"
          Next
        Else
          sCC += ";"
        End If

        ' The "&bcc=" prefix appears only when there is at least one BCC address, and the
        ' addresses are joined with ";".
        sBCC = ""
        For Each ea As Net.Mail.MailAddress In _bccList
          If sBCC = "" Then
            sBCC = "&bcc="
          Else
            sBCC += ";"
          End If
          sBCC += ea.Address.ToString
        Next

        ' Because sCC is never empty, the cc line always appears in the warning. The warning
        ' itself is built from the same encoded fragments as the message string.
        If testEmail IsNot Nothing Then
          Dim TestWarningText As String = ""
          TestWarningText += $"{vbCrLf}A TEST EMAIL ADDRESS HAS BEEN CONFIGURED."
          TestWarningText += $"{vbCrLf}{vbCrLf}This email is addressed to: {sTo}"
          If sCC <> "" Then
            TestWarningText += $"{vbCrLf}This email is addressed in cc to: {sCC}"
          End If
          If sBCC <> "" Then
            TestWarningText += $"{vbCrLf}This email is addressed in bcc to: {sBCC}"
          End If
          TestWarningText += $"{vbCrLf}This email has only been sent to: " & testEmail.Address

          ' Turns the built fragments into a readable list for the body. "?", "&bcc=" and "cc="
          ' are removed, and a space is added after each ";".
          TestWarningText = TestWarningText.Replace(";", ";%20")
          TestWarningText = TestWarningText.Replace("?", "")
          TestWarningText = TestWarningText.Replace("&bcc=", "")
          TestWarningText = TestWarningText.Replace("cc=", "")
          sBody += TestWarningText
        End If

        ' Delivery is redirected by replacing To with the test address, emptying CC back to "cc=;"
        ' and dropping BCC. A single alert address keeps its real recipients but still carries the
        ' warning.
        If testEmail IsNot Nothing AndAlso Not IsAlertEmail Then
          sTo = $"{testEmail.Address}?"
          sCC = "cc=;"
          sBCC = ""
        End If

        Const attachmentOptionText As String = " /a "

        'Creating the body with out attachment
        Dim message As String = sTo & sCC & sBCC & sSubject & sBody
        ' These characters are percent-encoded so that the whole mailto string stays one
        ' command-line argument: "Hello World" becomes "Hello%20World", and a CRLF becomes %0D.
        ' The "&subject=" and "&body=" separators stay literal because "&" inside the values was
        ' already turned into %26.
        message = message.Replace(" ", "%20")
        message = message.Replace(vbCrLf, "%0D")
        message = message.Replace(",", "%2C")
        message = message.Replace("""", "%22")

        ' "/c ipm.note" asks for a new mail item and "/m" supplies the mailto string built above.
        message = " /c ipm.note /m " & message

        ' The path is quoted so that spaces survive. Only the first entry is used, which the
        ' earlier count check guarantees is the only one.
        If attachmentList.Count > 0 Then
          message += attachmentOptionText
          message += """" & attachmentList(0) & """"
        End If

        Dim outlookEmail As New Diagnostics.Process()

        ' Runs the same executable as the Outlook process that was found, by taking the path of
        ' its first module. The new process is disposed straight away without waiting for it to
        ' exit.
        outlookEmail.StartInfo.FileName = $"""{outlookApp.Modules(0).FileName}"""
        outlookEmail.StartInfo.Arguments = message
        outlookEmail.Start()
        outlookEmail.Dispose()

        Return New EmailHelperResult

      Catch ex As Exception
        Return New EmailHelperResult("Unable to connect to Outlook for the current User: " & ex.Message)
      End Try
    End Function

    ''' <summary>
    ''' Makes one SMTP delivery attempt using the cached server record. Every exception, including a
    ''' failure to reach the server, is returned as a result headed by ErrorPrefix.
    ''' </summary>
    Private Function TrySend(Optional ByRef isBodyHtml As Boolean = True, Optional timeout As Integer? = Nothing) As EmailHelperResult
      Dim server As String = _emailRemoteServerCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.RemoteServer.Fields.SERVERNAME)
      Dim isSecure As Boolean = _emailRemoteServerCacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.RemoteServer.Fields.ISSECURE)
      Dim port As Integer? = _emailRemoteServerCacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.RemoteServer.Fields.PORT)
      Dim loginPassword As String = _emailRemoteServerCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.RemoteServer.Fields.LOGINPASSWORD)
      Dim emailSignature As String = _emailRemoteServerCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.RemoteServer.Fields.EMAILSIGNATURE)
      Dim displayName As String = _emailRemoteServerCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.RemoteServer.Fields.DISPLAYNAME)

      ' The Config record is read again on every attempt, so one retry can see a value that
      ' changed during the previous one.
      Dim config As DAL.Silos.Config.CacheItem = RENNONOR.DataLayer.Config.Get

      If Not config.Success Then
        Return New EmailHelperResult(config.ExtendedErrorMessage)
      ElseIf Not config.IsSingleRow Then
        Return New EmailHelperResult("The Config record could not be found.")
      End If

      Dim testEmail As Net.Mail.MailAddress = Nothing
      ' The server USERNAME is both the From address and the SMTP credential user name, paired
      ' below with LOGINPASSWORD.
      Dim from As New Net.Mail.MailAddress(_emailRemoteServerCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.RemoteServer.Fields.USERNAME), _emailRemoteServerCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.RemoteServer.Fields.DISPLAYNAME))

      If Not String.IsNullOrEmpty(config.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.TESTEMAILADDRESS)) Then
        testEmail = New Net.Mail.MailAddress(config.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.TESTEMAILADDRESS))
      End If

      Dim hasException As Boolean = False
      ' These are created before the Try block so that the Finally block can dispose them on every
      ' exit, including the early returns inside Try.
      Dim smtpClient As New Net.Mail.SmtpClient(server)
      Dim email As New Net.Mail.MailMessage

      Try
        Dim testWarningText As String = ""

        If Not config.Data.Rows(0).Field(Of Boolean)(DAL.Silos.Config.Fields.ISLIVEDATABASE) AndAlso testEmail Is Nothing Then
          Return New EmailHelperResult("A Test Email Address must be configured for a non-Live database")
        ElseIf Not RENNONOR.IsLiveBuild AndAlso testEmail Is Nothing Then
          Return New EmailHelperResult("A Test Email Address must be configured for a non-Live build")
        End If

        email.Subject = Subject
        email.IsBodyHtml = isBodyHtml
        email.From = New Net.Mail.MailAddress(from.Address, from.DisplayName) 'shows the actual displayName
        email.BodyEncoding = System.Text.Encoding.UTF8
        email.SubjectEncoding = System.Text.Encoding.UTF8

        For Each ea As Net.Mail.MailAddress In _replyToList
          email.ReplyToList.Add(ea)
        Next

        ' In HTML mode the warning is wrapped in paragraph and red-font tags; in plain mode the
        ' same text is built without the tags. The intended CC and BCC lines appear only when
        ' those lists are not empty.
        If testEmail IsNot Nothing Then
          'EMAIL IS ONLY GOING TO BE SENT TO TEST ADDRESS

          Dim sTo As String = ""
          For Each ea As Net.Mail.MailAddress In _recipientList
            If sTo <> "" Then
              sTo += ";"
            End If
            sTo += ea.Address
          Next

          Dim sCC As String = ""
          For Each ea As Net.Mail.MailAddress In _ccList
            If sCC <> "" Then
              sCC += ";"
            End If
            sCC += ea.Address
          Next


          Dim sBCC As String = ""
          For Each ea As Net.Mail.MailAddress In _bccList
            If sBCC <> "" Then
              sBCC += ";"
            End If
            sBCC += ea.Address
          Next

          If isBodyHtml Then
            testWarningText += "<br><br><br>"
            testWarningText += "<p font-size: 8pt; font-family: Arial><font color=red>"
          End If

          testWarningText += "A TEST EMAIL ADDRESS HAS BEEN CONFIGURED."

          If isBodyHtml Then
            testWarningText += "</font></p>"
            testWarningText += "<p>"
          End If

          testWarningText += $"Remote Server: {displayName}"

          If isBodyHtml Then
            testWarningText += "</p>"
            testWarningText += "<p>"
          End If

          testWarningText += $"This email is addressed to: {sTo}"

          If sCC <> "" Then
            testWarningText += $"<br/>This email is addressed in cc to: {sCC}"
          End If

          If sBCC <> "" Then
            testWarningText += $"<br/>This email is addressed in bcc to: {sBCC}"
          End If

          If isBodyHtml Then
            testWarningText += "<p>"
          End If

          testWarningText += $"This email has only been sent to: {testEmail.Address}"

          If isBodyHtml Then
            testWarningText += "</p>"
          End If
        End If

        ' The guard above means that a non-live build always reaches this point with a test
        ' address. That makes one branch always apply: a non-alert email goes only to the test
        ' address, with no CC or BCC, while a live build or an alert gets the real lists.
        If testEmail IsNot Nothing AndAlso Not IsAlertEmail Then
          email.To.Add(testEmail)
        ElseIf RENNONOR.IsLiveBuild OrElse IsAlertEmail Then
          For Each ea As Net.Mail.MailAddress In _recipientList
            email.To.Add(ea)
          Next

          For Each ea As Net.Mail.MailAddress In _ccList
            email.CC.Add(ea)
          Next

          For Each ea As Net.Mail.MailAddress In _bccList
            email.Bcc.Add(ea)
          Next
        End If

        ' The body is built in this order: font open tag (HTML only), Body, signature unless
        ' IsHideFooter is set, warning, font close tag. In HTML mode, CRLF is turned into <br/>
        ' and written back into the Body property.
        email.Body = ""
        If isBodyHtml Then
          email.Body += "<font face='Arial' size='2'>"
          If Body IsNot Nothing Then Body = Body.Replace(vbCrLf, "<br/>")
        End If
        email.Body += Body
        If emailSignature IsNot Nothing And IsHideFooter = False Then
          email.Body += emailSignature
        End If
        email.Body += testWarningText
        If isBodyHtml Then
          email.Body += "</font>"
        End If

        If IsHighPriority Then
          email.Priority = Net.Mail.MailPriority.High
        Else
          'Priority defaults to Normal
        End If

        ' Path entries are read from disk once and cached in Content, so later attempts reuse
        ' those bytes. The attachment is named by the file-name part of the path only.
        For Each ea As EmailAttachment In Attachments
          If ea.Content Is Nothing Then
            Dim bytData As Byte()
            Dim inStream As New IO.BinaryReader(IO.File.OpenRead(ea.FileName))
            bytData = inStream.ReadBytes(CInt(inStream.BaseStream.Length))
            ea.Content = bytData
            inStream.Close()
            inStream.Dispose()
            inStream = Nothing
          End If

          email.Attachments.Add(New Net.Mail.Attachment(New IO.MemoryStream(ea.Content), IO.Path.GetFileName(ea.FileName)))
        Next

        For Each ea As EmailReportAttachment In _reportAttachments
          email.Attachments.Add(New Net.Mail.Attachment(ea.MemoryStream, ea.FileName))
        Next

        smtpClient.EnableSsl = isSecure
        ' Mono has no SmtpClient.ServicePoint (it throws), and its SmtpClient opens a new connection for every message anyway.
        If Type.GetType("Mono.Runtime") Is Nothing Then smtpClient.ServicePoint.MaxIdleTime = 1 'the server failed to mail the second email after a sleep of 60s if allowed to reuse an open connection
        ' A null PORT falls back to 25.
        smtpClient.Port = If(port, 25)
        smtpClient.Credentials = New Net.NetworkCredential(from.Address, loginPassword)

        ' SmtpClient.Timeout is in milliseconds; without a value the client keeps its own default.
        If timeout.HasValue Then
          smtpClient.Timeout = timeout.Value
        End If

        ' These are optional UI callbacks. The matching hide call sits in Finally, so the
        ' hourglass is cleared on success, on failure and on every early return.
        RENNONOR.ShowEmailHourGlass?.Invoke()
        smtpClient.Send(email)

        Return New EmailHelperResult

      Catch ex As Exception
        ' For example, a failure with an inner exception gives the prefix, a colon, a blank line,
        ' the outer message, then a line beginning "Inner Exception:".
        Dim errorMessage = $"{ErrorPrefix}:{vbCrLf}{vbCrLf}{ex.Message}{If(ex.InnerException Is Nothing, "", $"{vbCrLf}Inner Exception: {ex.InnerException.Message}")}"
        Return New EmailHelperResult(errorMessage)

      Finally
        RENNONOR.HideEmailHourGlass?.Invoke()
        ' Each pass disposes and removes the attachment at index 0, so Count passes empty the
        ' collection from the front. The attachment streams are released before the message and
        ' client are disposed.
        If email IsNot Nothing Then
          If email.Attachments IsNot Nothing Then
            For i As Integer = 0 To email.Attachments.Count - 1
              email.Attachments(0).Dispose()
              email.Attachments.RemoveAt(0)
            Next
          End If

          email.Attachments.Dispose()
          email.Dispose()
        End If

        smtpClient.Dispose()

      End Try
    End Function

    ''' <summary>
    ''' Compares process names after ToUpper, so the match ignores case, and keeps only processes in
    ''' the given session so that another user's Outlook on the same machine is not picked. Returns
    ''' the first match, or Nothing if there is none.
    ''' </summary>
    Private Function GetOutlookProcess(sessionId As Integer) As Process
      Const OUTLOOK_APPLICATION_NAME = "OUTLOOK"
      Return Process.GetProcesses.FirstOrDefault(Function(pp As Process) pp.ProcessName.ToUpper = OUTLOOK_APPLICATION_NAME AndAlso pp.SessionId = sessionId)
    End Function

  End Class

End Namespace
