' Reads a single pending SQL timeout alert row, logs its text and, when the row is flagged as an
' alert, emails it to the configured alert addresses. Execute drives the whole flow: it loads the
' alert row, then the config row. On Azure it reads the current service level, may elevate it, and
' builds the level status line. SendEmail and SendSMSEmail only read the private fields that
' Execute fills, so they rely on Execute having set them first.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Reports
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Reports.SQLTimeoutAlert.Template
Imports System.Drawing
Imports System.Text

Namespace Jobs
Public Class SQLTimeoutAlert
	Inherits BaseJob

	''' <summary>
	''' Shared state written by Execute and read by both send methods to build subjects, bodies and
	''' the PDF report.
	''' </summary>
	Private _timeoutAlertFullText As String
	''' <summary>
	''' Stays Nothing off Azure, so both send methods then leave out the level line.
	''' </summary>
	Private _azureLevelText As String = Nothing
	''' <summary>
	''' Left unset off Azure; a default Color has R, G and B of zero, so the hex in SendEmail
	''' becomes "#000000".
	''' </summary>
	Private _azureLevelTextColour As Color
	Private _alertEmailAddress As String
	Private _smsAlertEmailAddress As String

	Public Sub New(jobExecution As Models.JobExecution)
		MyBase.New(jobExecution)
	End Sub

	Public Overrides Function Execute() As Models.JobExecutionResult
		Dim jobHelper As New JobHelper(_jobExecution.DBScheduleJobDataRow, _toAppDbService, _fromAppDBCredentials, _toAppDBCredentials)
		Dim defaultAzureLevelName As String = Nothing
		Dim elevatedAzureLevelName As String = Nothing
		Dim jobHelperResult As JobHelperResult

		' An empty result means there is nothing to report and the job completes normally. More
		' than one row is treated as a failure, and the row fields are only read once exactly one
		' row is present.
		Dim errorLog_SQLTimeoutAlertTextResult As CacheItem = RENNONOR.DataLayer.ErrorLog_SQLTimeoutAlertText.Get()
		If Not errorLog_SQLTimeoutAlertTextResult.Success Then
			Return Failure(errorLog_SQLTimeoutAlertTextResult, False, False, Nothing)
		ElseIf errorLog_SQLTimeoutAlertTextResult.IsEmpty Then
			Return JobCompletionResult
		ElseIf Not errorLog_SQLTimeoutAlertTextResult.IsSingleRow Then
			Return Failure(errorLog_SQLTimeoutAlertTextResult, True, False, Nothing)
		Else
			Dim timeoutAlertText As String = errorLog_SQLTimeoutAlertTextResult.Data.Rows(0).Field(Of String)(DAL.Silos.ErrorLog_SQLTimeoutAlertText.Fields.TIMEOUTALERTTEXT)
			Dim fromDateTime As DateTime = errorLog_SQLTimeoutAlertTextResult.Data.Rows(0).Field(Of DateTime)(DAL.Silos.ErrorLog_SQLTimeoutAlertText.Fields.FROMDATETIME)
			Dim toDateTime As DateTime = errorLog_SQLTimeoutAlertTextResult.Data.Rows(0).Field(Of DateTime)(DAL.Silos.ErrorLog_SQLTimeoutAlertText.Fields.TODATETIME)
			Dim isAlert As Boolean = errorLog_SQLTimeoutAlertTextResult.Data.Rows(0).Field(Of Boolean)(DAL.Silos.ErrorLog_SQLTimeoutAlertText.Fields.ISALERT)
			Dim isElevate As Boolean = errorLog_SQLTimeoutAlertTextResult.Data.Rows(0).Field(Of Boolean)(DAL.Silos.ErrorLog_SQLTimeoutAlertText.Fields.ISELEVATE)
			' Remains False off Azure, so the "(Elevated)" tag then depends only on isElevate.
			Dim isAlreadyElevated As Boolean
			Dim azureLevelElevatedDateTime As DateTime?

			AddInfo(timeoutAlertText, True, False)

			Dim configResult As CacheItem = RENNONOR.DataLayer.Config.Get(Nothing)
			If Not configResult.Success Then
				Return Failure(configResult.ExtendedErrorMessage, Nothing)
			ElseIf Not configResult.IsSingleRow Then
				Return Failure(configResult.SingleRowDataErrorMessage, Nothing)
			Else
				' Nullable, because no elevation time may be recorded.
				azureLevelElevatedDateTime = configResult.Data.Rows(0).Field(Of DateTime?)(DAL.Silos.Config.Fields.AZURELEVELELEVATEDDATETIME)
				_alertEmailAddress = configResult.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.ALERTEMAILADDRESS)
				_smsAlertEmailAddress = configResult.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.SMSALERTEMAILADDRESS)

				If RENNONOR.DataLayer.IsAzure Then
					defaultAzureLevelName = configResult.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.DEFAULTAZURELEVELNAME)
					If defaultAzureLevelName Is Nothing Then
						Return Failure("Default Azure Level has not been specified", Nothing)
					Else
						elevatedAzureLevelName = configResult.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.ELEVATEDAZURELEVELNAME)
						If elevatedAzureLevelName Is Nothing Then
							Return Failure("Elevated Azure Level has not been specified", Nothing)
						Else
							jobHelperResult = jobHelper.GetCurrentAzureLevel()
							If jobHelperResult.IsCriticalError Then
								Return Failure(jobHelperResult, Nothing)
							Else
								Dim azureLevel As String = jobHelperResult.Information
								' The database counts as already elevated only when the live level
								' name equals the configured elevated name.
								isAlreadyElevated = azureLevel = elevatedAzureLevelName

								' A recorded elevation time while the live level is not elevated
								' means the record and the database disagree. The config procedure
								' is run with False in that case, and any failure there ends the
								' job.
								If azureLevelElevatedDateTime.HasValue AndAlso Not isAlreadyElevated Then
									Dim azureLevelElevatedDateTimeResult As ProcResult = _toAppDbService.Config_AzureLevelElevatedDateTime.Execute(False)
									If Not azureLevelElevatedDateTimeResult.Success Then
										Return Failure(azureLevelElevatedDateTimeResult, Nothing)
									End If
								End If
							End If
						End If
					End If
				End If

				If isAlert Then
					' For example, database "Sales" with elevation gives the subject "Sales
					' (Elevated): " followed by the alert text.
					_timeoutAlertFullText = String.Format("{0}{1}: {2}", _toAppDBCredentials.Database, If(isElevate OrElse isAlreadyElevated, " (Elevated)", ""), timeoutAlertText)
					If RENNONOR.DataLayer.IsAzure Then
						If isElevate AndAlso Not isAlreadyElevated Then
							' A failed elevation is only logged as an error, so the alert emails
							' are still sent. Progress messages from the helper are passed through
							' to AddInfo.
							jobHelperResult = jobHelper.SetAzureLevel(elevatedAzureLevelName, Sub(s, d) AddInfo(s, d, False), True, True)
							If jobHelperResult.IsCriticalError Then
								AddError(jobHelperResult.CriticalErrorMessage)
							End If

							' Config is read again so the status line below shows the elevation
							' time as stored after SetAzureLevel ran.
							configResult = RENNONOR.DataLayer.Config.Get(Nothing)
							If Not configResult.Success Then
								Return Failure(configResult.ExtendedErrorMessage, Nothing)
							ElseIf Not configResult.IsSingleRow Then
								Return Failure(configResult.SingleRowDataErrorMessage, Nothing)
							Else
								azureLevelElevatedDateTime = configResult.Data.Rows(0).Field(Of DateTime?)(DAL.Silos.Config.Fields.AZURELEVELELEVATEDDATETIME)
							End If
						End If

						' isElevate takes precedence, so the "now elevated" wording is used even
						' when the level was already elevated before this run.
						If isElevate Then
							_azureLevelText = String.Format("Azure Level is now elevated to {0} @ {1:ddd dd MMM yyyy HH:mm}", elevatedAzureLevelName, azureLevelElevatedDateTime)
							_azureLevelTextColour = Color.Red
						ElseIf isAlreadyElevated Then
							_azureLevelText = String.Format("Azure level was previously elevated to {0} @ {1:ddd dd MMM yyyy HH:mm}", elevatedAzureLevelName, azureLevelElevatedDateTime)
							_azureLevelTextColour = Color.Red
						Else
							_azureLevelText = String.Format("Azure level is currently at the default level {0}", defaultAzureLevelName)
							_azureLevelTextColour = Color.Black
						End If
					End If

					' If the main email fails, the job ends before the SMS email is attempted.
					jobHelperResult = SendEmail()
					If jobHelperResult.IsCriticalError Then
						Return Failure(jobHelperResult, Nothing)
					End If

					' The SMS email is optional and is sent only when an SMS alert address is
					' configured.
					If _smsAlertEmailAddress IsNot Nothing Then
						jobHelperResult = SendSMSEmail()
						If jobHelperResult.IsCriticalError Then
							Return Failure(jobHelperResult, Nothing)
						End If
					End If
				End If

				Return JobCompletionResult
			End If
		End If
	End Function

	''' <summary>
	''' Builds a plain-text message from the alert text and, when present, the level line, with no
	''' markup and no attachment.
	''' </summary>
	Private Function SendSMSEmail() As JobHelperResult
		Dim bodyText As New StringBuilder
		bodyText.AppendLine(_timeoutAlertFullText)
		If _azureLevelText IsNot Nothing Then
			bodyText.AppendLine(_azureLevelText)
		End If

		Dim email As New EmailHelper(DAL.Constants.Enums.RemoteServer.MainEmail, Nothing) With {
			.Subject = _timeoutAlertFullText,
			.Body = bodyText.ToString
		}

		email.AddRecipient(_smsAlertEmailAddress, Nothing)
		Return email.Send(True, Nothing, 2)
	End Function

	Private Function SendEmail() As JobHelperResult
		' Converts the colour to an HTML hex code, for example Color.Red gives "#FF0000" and
		' Color.Black gives "#000000".
		Dim colourHashCode As String = $"#{_azureLevelTextColour.R:X2}{_azureLevelTextColour.G:X2}{_azureLevelTextColour.B:X2}"
		Dim bodyText As New StringBuilder
		bodyText.AppendLine(_timeoutAlertFullText)
		If _azureLevelText IsNot Nothing Then
			' Only the level line is wrapped in HTML, shown bold in its colour; the alert text is
			' appended as it stands.
			bodyText.AppendLine($"<p><b><font size=""3"" color=""{colourHashCode}"">{_azureLevelText}</font></b></p>")
		End If

		Dim email As New EmailHelper(DAL.Constants.Enums.RemoteServer.MainEmail, Nothing) With {
			.Subject = _timeoutAlertFullText,
			.Body = bodyText.ToString()
		}

		' The PDF report is built from the same three fields. If attaching it fails, that result
		' is returned and no email is sent.
		Dim result As JobHelperResult = email.AttachPDFReport(New Reports.SQLTimeoutAlert.Template.Report(_timeoutAlertFullText, _azureLevelText, _azureLevelTextColour))
		If result.IsCriticalError Then
			Return result
		Else
			email.AddRecipient(_alertEmailAddress, Nothing)
			Return email.Send(True, Nothing, 2)
		End If
	End Function
End Class
End Namespace
