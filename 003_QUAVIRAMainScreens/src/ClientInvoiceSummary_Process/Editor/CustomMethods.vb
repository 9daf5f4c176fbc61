' Processes a client invoice summary from its editor screen: it marks the summary as sent, prints
' reports, and emails reports according to the ticked boxes and the chosen communication type.
' PostInitialise sets the starting checkbox and combo values from the loaded fields. Main_Save
' checks its inputs, works out how many reports it will build, and then builds one summary report
' plus one report per linked sales order. Fax-type reports go to the printer and email-type
' reports go to SendEmail_ClientInvoiceSummary. UpdateScreen shows an "n of m" progress count as
' each report is built.
Imports CloudStreet.WinForms.Controls.Extensions
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.Reporting.Interfaces
Imports QUAVIRA.Common.Reports
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Silos

Namespace ClientInvoiceSummary_Process.Editor
Public Class CustomMethods
    Inherits CloudStreet.WinForms.Base.CustomMethods

    ''' <summary>
    ''' Holds the screen configuration whose Fields every method reads and writes; it is set once by
    ''' the constructor.
    ''' </summary>
    Private _cfg As Configuration

    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Ticks Mark As Sent when a sent time already exists. It selects comm type 1 when the contact
    ''' email field has any non-Nothing value, and comm type 2 otherwise.
    ''' </summary>
    Friend Function PostInitialise() As ICustomMethodResult

        With _cfg.Fields
            If .SentDateTime.HasValue Then
                .IsMarkAsSentCheckBox.IsChecked = True
            End If
            If .InvoiceContactEmailAddressTextBox.Value IsNot Nothing Then
                .CommTypeIDComboBox.SelectedValue = 1
            Else
                .CommTypeIDComboBox.SelectedValue = 2
            End If

            Return New CustomMethodSuccess()
        End With

    End Function

    Friend Function Main_Save() As ICustomMethodResult

        With _cfg.Fields

            ' Comm type 1 enables email only, 2 enables fax only, and 3 enables both. Any other
            ' value enables neither, so both report branches below are skipped.
            Dim _emailCI As Boolean = .CommTypeIDComboBox.SelectedValue = 1 OrElse .CommTypeIDComboBox.SelectedValue = 3
            Dim _faxCI As Boolean = .CommTypeIDComboBox.SelectedValue = 2 OrElse .CommTypeIDComboBox.SelectedValue = 3

            ' Reports in the first list are printed when fax is selected, and reports in the
            ' second list are emailed, whatever the list names suggest.
            Dim _summaryReportList As List(Of IReport) = New List(Of IReport)
            Dim _individualReportList As List(Of IReport) = New List(Of IReport)

            Dim _completed As Integer = 0
            Dim _outOf As Integer = 0

            Dim _myOrders As CacheItem = Nothing

            ' The location row supplies the remote server ID, so this must be exactly one row;
            ' otherwise the save stops before anything changes.
            Dim _location As CacheItem = RENNONOR.DataLayer.Location.Get(False, False, 3, False)
            If Not _location.Success Then
                Return New CustomMethodError(_location, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\ClientInvoiceSummary_Process.Editor\CustomMethods.vb", "Main_Save")

            ElseIf Not _location.IsSingleRow Then
                Return New CustomMethodSingleRowDataError(_location, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\ClientInvoiceSummary_Process.Editor\CustomMethods.vb", "Main_Save")

            End If

            Dim _remoteServerID As Integer? = _location.Data.Rows(0).Field(Of Int32?)(Common.DAL.Silos.Location.Fields.REMOTESERVERID)
            ' This check runs before any other action, but only when an email is to be sent.
            ' Marking as sent or printing alone does not need a remote server.
            If Not _remoteServerID.HasValue AndAlso _emailCI AndAlso ((.IsPrintEmailInvoiceSummaryCheckBox.IsChecked AndAlso .IsPrintEmailInvoiceSummaryCheckBox.ControlPermissions.CurrentPermissionType = PermissionType.Edit) OrElse (.IsPrintEmailIndividualInvoicesCheckBox.IsChecked AndAlso .IsPrintEmailIndividualInvoicesCheckBox.ControlPermissions.CurrentPermissionType = PermissionType.Edit)) Then
                Return New CustomMethodValidation("An Email Remote Server is required to send an email")

            End If

            ' This only requires a box to be ticked, not editable, so a ticked read-only box
            ' passes this check and then does nothing.
            If Not .IsMarkAsSentCheckBox.IsChecked AndAlso Not .IsPrintEmailInvoiceSummaryCheckBox.IsChecked AndAlso Not .IsPrintEmailIndividualInvoicesCheckBox.IsChecked Then
                Return New CustomMethodValidation("Please select at least one of ""Mark As Sent"", ""Print/Email Individual Invoices"" or ""Print/Email Invoice Summary""")

            End If

            ' Marking as sent runs before any report is built. If emailing fails later, the method
            ' returns with the summary already marked.
            If .IsMarkAsSentCheckBox.IsChecked AndAlso .IsMarkAsSentCheckBox.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
                Dim _markAsSent As ProcResult = RENNONOR.DataLayer.ClientInvoiceSummary_MarkAsSent.Execute(.ClientInvoiceSummaryID)
                If Not _markAsSent.Success Then
                    Return New CustomMethodError(_markAsSent, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\ClientInvoiceSummary_Process.Editor\CustomMethods.vb", "Main_Save")

                End If

            End If

            ' The total is counted before any work starts so that progress reads "0 of N" from the
            ' first update. The summary report adds one to that total.
            If .IsPrintEmailInvoiceSummaryCheckBox.IsChecked AndAlso .IsPrintEmailInvoiceSummaryCheckBox.ControlPermissions.CurrentPermissionType = PermissionType.Edit AndAlso (_emailCI Or _faxCI) Then
                _outOf += 1

            End If

            If .IsPrintEmailIndividualInvoicesCheckBox.IsChecked AndAlso .IsPrintEmailIndividualInvoicesCheckBox.ControlPermissions.CurrentPermissionType = PermissionType.Edit AndAlso (_emailCI Or _faxCI) Then
                _myOrders = RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.Get(Nothing, .ClientInvoiceSummaryID, True, Nothing, Nothing)
                If (Not _myOrders.Success) Then
                    Return New CustomMethodError(_myOrders, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\ClientInvoiceSummary_Process.Editor\CustomMethods.vb", "Main_Save")

                ElseIf Not _myOrders.IsEmpty Then
                    ' Each linked sales order adds one report. For example, the summary plus three
                    ' orders gives a total of 4.
                    _outOf += _myOrders.Data.Rows.Count

                End If

            End If

            ' The count is not incremented here, so the display starts at "0 of 4" in the example;
            ' each later call then moves it up by one.
            UpdateScreen(_completed, _outOf, suppressCompletedIncrement:=True)

            If .IsPrintEmailInvoiceSummaryCheckBox.IsChecked AndAlso .IsPrintEmailInvoiceSummaryCheckBox.ControlPermissions.CurrentPermissionType = PermissionType.Edit AndAlso (_emailCI Or _faxCI) Then
                ' The same report object is added to both lists when comm type 3 is chosen, so it
                ' is printed and also emailed.
                Dim _report As QUAVIRA.Common.Reports.ClientInvoiceSummary.Custom.Report = New QUAVIRA.Common.Reports.ClientInvoiceSummary.Custom.Report(.ClientInvoiceSummaryID)
                If _faxCI Then
                    _summaryReportList.Add(_report)

                End If

                If _emailCI Then
                    _individualReportList.Add(_report)

                End If

                UpdateScreen(_completed, _outOf, suppressCompletedIncrement:=False)

            End If

            If .IsPrintEmailIndividualInvoicesCheckBox.IsChecked AndAlso .IsPrintEmailIndividualInvoicesCheckBox.ControlPermissions.CurrentPermissionType = PermissionType.Edit AndAlso (_emailCI Or _faxCI) Then
                ' _myOrders was loaded under the same condition that guards this loop, so it is
                ' always set whenever the loop runs.
                For Each _dataRow As DataRow In _myOrders.Data.Rows
                    Dim _report As QUAVIRA.Common.Reports.SalesOrder.Custom.Report = New QUAVIRA.Common.Reports.SalesOrder.Custom.Report(_dataRow.Field(Of Int32?)(SalesOrder_ClientInvoiceSummaryList.Fields.SALESORDERID))
                    If _faxCI Then
                        _summaryReportList.Add(_report)

                    End If

                    If _emailCI Then
                        _individualReportList.Add(_report)

                    End If

                    UpdateScreen(_completed, _outOf, suppressCompletedIncrement:=False)

                Next

            End If

            ' Printing runs before emailing, so an email failure below happens after the reports
            ' have already been printed.
            If _summaryReportList.Count > 0 Then
                PrintHelper.PrintReportList(_summaryReportList, Nothing)

            End If


            If _individualReportList.Count > 0 Then
                ' This list only has items when email was chosen with an editable report box, and
                ' the earlier server check returned in that case if no ID was present. So
                ' _remoteServerID has a value when it is passed as an Integer.
                Dim _sendEmailResult As ICustomMethodResult = SendEmail_ClientInvoiceSummary(_remoteServerID, _individualReportList)
                If Not _sendEmailResult.Success Then
                    Return _sendEmailResult

                End If

            End If

            Return New CustomMethodSuccess()


        End With

    End Function

    ''' <summary>
    ''' Builds one email with a subject and body taken from the single config row. It attaches each
    ''' report as a PDF and sends the email to the invoice contact. The first critical error from
    ''' attaching or sending ends the method.
    ''' </summary>
    Private Function SendEmail_ClientInvoiceSummary(remoteServerID As Integer, reports As List(Of IReport)) As ICustomMethodResult

        With _cfg.Fields

            Dim _jobHelperResult As JobHelperResult

            Dim _config As CacheItem = RENNONOR.DataLayer.Config.Get(Nothing)
            If Not _config.Success Then
                Return New CustomMethodError(_config, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\ClientInvoiceSummary_Process.Editor\CustomMethods.vb", "SendEmail_ClientInvoiceSummary")

            ElseIf Not _config.IsSingleRow Then
                Return New CustomMethodSingleRowDataError(_config, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\ClientInvoiceSummary_Process.Editor\CustomMethods.vb", "SendEmail_ClientInvoiceSummary")

            End If

            ' Only critical errors from the helper stop the method; any non-critical result is
            ' ignored and processing continues.
            Dim _emailHelper As EmailHelper = New EmailHelper(remoteServerID, Nothing)

            _emailHelper.Subject = String.Format("Your Order with {0}", _config.Data.Rows(0).Field(Of String)(Common.DAL.Silos.Config.Fields.COMPANYNAME))
            _emailHelper.Body = "Please see the attached document(s) relating to your recent Order."

            For Each _report As IReport In reports
                _jobHelperResult = _emailHelper.AttachPDFReport(_report)
                If _jobHelperResult.IsCriticalError Then
                    Return New CustomMethodError(_jobHelperResult)

                End If

            Next

            ' The recipient is the address shown in the contact field at save time, not a stored
            ' value.
            _emailHelper.AddRecipient(.InvoiceContactEmailAddressTextBox.Value, .InvoiceContactName)

            _jobHelperResult = _emailHelper.Send(True, Nothing, 2)
            If _jobHelperResult.IsCriticalError Then
                Return New CustomMethodError(_jobHelperResult)

            End If

            Return New CustomMethodSuccess()

        End With

    End Function

    ''' <summary>
    ''' The completed count is passed ByRef, so the caller's counter advances with each call.
    ''' Passing True for the last argument only redraws the display without changing the count.
    ''' </summary>
    Private Sub UpdateScreen(ByRef completed As Integer, outOf As Integer, Optional ByVal suppressCompletedIncrement As Boolean = False)

        With _cfg.Fields

            If Not suppressCompletedIncrement Then
                completed += 1

            End If

            .ProcessingTextBox.Value = String.Format("{0} of {1}", completed, outOf)
            ' The text box is refreshed immediately because the loop runs on the calling thread,
            ' so the display updates while the reports are still being built.
            .ProcessingTextBox.Refresh()

        End With

    End Sub

End Class
End Namespace
