Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Helpers

Namespace ClientStatement_Process.Editor
  Public Class CustomMethods
    Inherits CloudStreet.WinForms.Base.CustomMethods

    ''' <summary>
    ''' Set once by the constructor; Main_Save reads the screen's filter values and notes text from
    ''' its Fields member.
    ''' </summary>
    Private _cfg As Configuration

    Friend Sub New(config As Configuration)
      _cfg = config
    End Sub

    ' main save method
    Friend Function Main_Save() As Common.Structures.ICustomMethodResult

      ' Inside this block, dotted names such as .FromDate, .ClientID and .NotesTextBox read from
      ' _cfg.Fields.
      With _cfg.Fields

        'get config data
        Dim config As Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.Config.Get(Nothing)
        ' Config must return exactly one row; the company name is read from that row.
        If Not config.Success Then
          Return New Common.Structures.CustomMethodError(config)
        ElseIf Not config.IsSingleRow Then
          Return New Common.Structures.CustomMethodSingleRowDataError(config)
        Else
          ' Collects one line per client that fails, so a single failure does not stop the
          ' remaining statements from being processed.
          Dim errorList As New List(Of String)
          ' Read from the single config row and passed to every email, where it fills both the
          ' subject and the sign-off.
          Dim companyName As String = config.Data.Rows(0).Field(Of String)(Common.DAL.Silos.Config.Fields.COMPANYNAME)
          ' Answering No returns a cancel result with nothing saved or sent.
          If (CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowYesNo("This action will run the Client Statement Emailer Process for all Clients with a Statement Contact and Positive Balance. Are you sure you want to continue?") = Windows.Forms.DialogResult.Yes) Then
            'get data
            Dim list As Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.ClientStatement_List.Get(.DBSearchText, .FromDate, .ToDate, .ClientID, .ClientTypeID, True, .DirectDebitScheduleTypeID, .IsNotWWAgency.Value, .IsWWAgency.Value, .AccountManagerUID, .LastSaleLocationID, True, True)
            ' If the list call fails, the method returns before any notes are saved or any email
            ' is sent.
            If Not list.Success Then
              Return New Common.Structures.CustomMethodError(list)
            ElseIf list.IsEmpty Then
              Return New Common.Structures.CustomMethodValidation("There are no Client Statements to send")
            Else
              ' Each statement goes through three steps in order: save notes, send email, mark as
              ' sent. A failed step skips the rest for that row only. For example, with three rows
              ' where the second email fails, rows one and three are sent and marked, while row
              ' two stays unmarked and its message is added to errorList.
              For Each row As DataRow In list.Data.Rows
                Dim clientStatementID As Integer = row.Field(Of Integer)(Common.DAL.Silos.ClientStatement_List.Fields.CLIENTSTATEMENTID)
                Dim clientName As String = row.Field(Of String)(Common.DAL.Silos.ClientStatement_List.Fields.CLIENTNAME)
                ' The same notes text from the screen is written to every statement in the list.
                Dim result As Common.DAL.Framework.ProcResult = RENNONOR.DataLayer.ClientStatement_Notes.Execute(clientStatementID, .NotesTextBox.Value)
                If Not result.Success Then
                  errorList.Add("* Failed to save Notes for " & clientName & ": " & result.ErrorMessage)
                  Continue For
                End If
                Dim result_email As Common.Structures.ICustomMethodResult = SendEmail_ClientStatementAll(clientStatementID, clientName, companyName)
                If Not result_email.Success Then
                  ' The message from SendEmail_ClientStatementAll already describes the error, so
                  ' it only gets the same "* " prefix as the other entries.
                  errorList.Add(String.Format("* {0}", result_email.Message))
                  Continue For
                End If
                result = RENNONOR.DataLayer.ClientStatement_MarkAsSent.Execute(clientStatementID)
                ' The email has already gone out at this point, so a failure here leaves a
                ' statement that was sent but is not marked as sent.
                If Not result.Success Then
                  errorList.Add("* Failed to mark Client Statement for " & clientName & " as Sent: " & result.ErrorMessage)
                End If
              Next
              ' One message box covers the whole run: either the collected errors or a success
              ' notice.
              If errorList.Count > 0 Then
                MessageBoxHelper.ShowOK("Error details:" & vbCrLf & String.Join(vbCrLf, errorList))
              Else
                MessageBoxHelper.ShowOK("Client Statement(s) have been sent successfully")
              End If
              ' Success is returned even when errorList has entries; per-client failures are
              ' reported only through the message box above.
              Return New Common.Structures.CustomMethodSuccess()
            End If
          Else
            Return New Common.Structures.CustomMethodCancel()
          End If
        End If


      End With

    End Function

    ''' <summary>
    ''' The PDF is attached first, then recipients from the statement's email list are added, then
    ''' the email is sent. Only critical errors stop it, and the returned error's Message goes into
    ''' the caller's error list.
    ''' </summary>
    Private Function SendEmail_ClientStatementAll(clientStatementID As Integer?, clientName As String, companyName As String) As Common.Structures.ICustomMethodResult
      ' The same variable holds the result of each of the three email steps. Only IsCriticalError
      ' is checked, so a non-critical result lets the email continue to the next step.
      Dim result As Common.Structures.JobHelperResult

      Dim email As New Common.Helpers.EmailHelper()
      email.Subject = String.Format("Your Current Statement from {0}", companyName)
      email.Body = String.Format("<p style= ""font-size : 10pt; font-family : Arial"">Please see the attached Statement relating to your Account.<br><br><br>Kind regards,<br><br>The {0} Team</p>", companyName)
      ' The PDF is built from the custom Client Statement report for this statement ID.
      result = email.AttachPDFReport(New Common.Reports.ClientStatement.Custom.Report(clientStatementID))
      If result.IsCriticalError Then
        Return New Common.Structures.CustomMethodError(result)
      End If

      ' The recipients are looked up separately for each statement.
      Dim list_clientStatementEmailList As Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.ClientStatement_EmailList.Get(clientStatementID)
      If Not list_clientStatementEmailList.Success Then
        Return New Common.Structures.CustomMethodError(list_clientStatementEmailList)
      End If
      ' Recipient addresses come from the EMAILADDRESS column and display names from
      ' CONTACTSHORTNAME.
      result = email.AddRecipientData(list_clientStatementEmailList, Common.DAL.Silos.ClientStatement_EmailList.Fields.EMAILADDRESS, Common.DAL.Silos.ClientStatement_EmailList.Fields.CONTACTSHORTNAME)
      If (result.IsCriticalError) Then
        Return New Common.Structures.CustomMethodError(result)
      End If

      result = email.Send()
      If (result.IsCriticalError) Then
        Return New Common.Structures.CustomMethodError(result)
      End If

      ' Reached only when none of the attach, recipient or send steps returned a critical error.
      Return New Common.Structures.CustomMethodSuccess()
    End Function
  End Class
End Namespace
