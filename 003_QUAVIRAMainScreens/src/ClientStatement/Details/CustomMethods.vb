' Runs two toolbar actions on a client statement details screen, and both take the statement ID
' from the shared configuration fields. The update action regenerates the statement and reads it
' again. It then either closes the screen when nothing remains or refreshes it. The email action
' loads the company name, asks the user to confirm, checks for statement contacts, and sends a PDF
' email before marking the statement as sent. Each step returns early with an error, cancel or
' validation result, so a step runs only after the steps before it have succeeded.
Option Explicit On
Option Infer On
Option Strict On

Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Reports.ClientStatement.Custom
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace ClientStatement.Details

	Public Class CustomMethods
		Inherits CloudStreet.WinForms.Base.CustomMethods

		''' <summary>
		''' Shared screen configuration that supplies the statement fields, the refresh call and the
		''' screen that gets closed; it is set once in the constructor.
		''' </summary>
		Private _cfg As Configuration

		Friend Sub New(config As Configuration)
			_cfg = config
		End Sub

#Region " Toolbar Button Click Methods "

		Friend Function UpdateClientStatementButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult

			With _cfg.Fields

				Dim procResult =
						QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement_Generate.Execute(Nothing, .ClientStatementID)

				' A failed generation stops here, before the statement is read again.
				If Not procResult.Success Then
					Return New CustomMethodError(procResult)
				End If

				Dim cachItem =
						QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement.Get(.ClientStatementID)

				If Not cachItem.Success Then
					Return New CustomMethodError(cachItem)
				End If

				' An empty read after regeneration means no current statement remains, so the
				' screen is closed rather than refreshed; returning here also skips the completion
				' message.
				If cachItem.IsEmpty Then
					MessageBoxHelper.ShowOK("This Client now has a zero balance. There will be no current Statement", False)
					My.Forms.MainForm.CloseScreen(_cfg)
					Return New CustomMethodSuccess()
				End If

			End With

			MessageBoxHelper.ShowOK("Update Statement complete", False)

			_cfg.Refresh()

			Return New CustomMethodSuccess()

		End Function

		Friend Function EmailClientStatementButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult

			With _cfg.Fields

				Dim companyConfigData =
					QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Config.Get(Nothing)

				If Not companyConfigData.Success Then
					Return New CustomMethodError(companyConfigData)
				End If

				' The company name is read from the first row, so the config query must return
				' exactly one row.
				If Not companyConfigData.IsSingleRow Then
					Return New CustomMethodSingleRowDataError(companyConfigData)
				End If

				Dim companyName =
						companyConfigData.Data.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Config.Fields.COMPANYNAME)

				If MessageBoxHelper.ShowYesNo("Are you sure you want to email this Statement?", False) <> DialogResult.Yes Then
					Return New CustomMethodCancel()
				End If

				' This check runs after the confirmation prompt, so the user confirms before
				' learning that no contacts exist.
				If Not .HasStatementContact Then
					Return New CustomMethodValidation("This Client does not have any Statement Contacts. The Client Statement cannot be sent.")
				End If

				Dim cachItem =
					QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement.Get(.ClientStatementID)

				If Not cachItem.Success Then
					Return New CustomMethodError(cachItem)
				End If

				' The client name comes from the first row of the statement that was just read.
				Dim emailResult =
					SendEmail_ClientStatement(.ClientStatementID, cachItem.Data.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.CLIENTNAME), companyName)

				' Any result that is not a success, such as an error, is passed back unchanged, so
				' the statement is not marked as sent.
				If Not TypeOf emailResult Is CustomMethodSuccess Then
					Return emailResult
				End If

				Dim procResult =
					QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement_MarkAsSent.Execute(.ClientStatementID)

				If Not procResult.Success Then
					Return New CustomMethodError("Failed to mark as Sent: " & procResult.ErrorMessage)
				End If

			End With

			MessageBoxHelper.ShowOK("The Client Statement has been sent successfully", False)
			_cfg.Refresh()

			Return New CustomMethodSuccess()

		End Function


		''' <summary>
		''' Builds the email in order: the subject and HTML body use the company name, then the
		''' statement PDF is attached, recipients are added from the statement's email list, and the
		''' email is sent. Only critical errors from the helper abort; other results continue to the
		''' next step.
		''' </summary>
		Private Function SendEmail_ClientStatement(clientStatementID As Integer?, clientName As String, companyName As String) As ICustomMethodResult

			Dim jobResult As JobHelperResult

			Dim statementEmail As New EmailHelper(Nothing, Nothing)

			statementEmail.Subject = $"Your Current Statement from {companyName}"

			statementEmail.Body = $"<p style=""font-size : 10pt; font-family : Arial"">Please see the attached Statement relating to your Account.<br><br><br>Kind regards,<br><br>The {companyName} Team</p>"

			jobResult =
				statementEmail.AttachPDFReport(New Report(clientStatementID))

			If jobResult.IsCriticalError Then
				Return New CustomMethodError(jobResult)
			End If

			Dim contacts =
					QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement_EmailList.Get(clientStatementID)

			If Not contacts.Success Then
				Return New CustomMethodError(contacts)
			End If

			jobResult =
				statementEmail.AddRecipientData(contacts, ClientStatement_EmailList.Fields.EMAILADDRESS, ClientStatement_EmailList.Fields.CONTACTSHORTNAME, Nothing, Nothing, Nothing)

			If jobResult.IsCriticalError Then
				Return New CustomMethodError(jobResult)
			End If

			jobResult =
				statementEmail.Send(True, Nothing, 2)

			If jobResult.IsCriticalError Then
				Return New CustomMethodError(jobResult)
			End If

			Return New CustomMethodSuccess()

		End Function

#End Region

	End Class

End Namespace
