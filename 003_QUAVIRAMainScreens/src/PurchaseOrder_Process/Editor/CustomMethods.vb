' Handles the purchase order process editor: PostInitialise prepares the form, and Main_Save
' checks the inputs, confirms the order and then prints or e-mails it. Every method reads and
' writes the same _cfg.Fields. Main_Save first loads the company and location rows, then runs its
' validations, then the confirm chain of data layer procedures, and last the send step. The send
' step calls SendEmail_PurchaseOrder. In this code, communication type 1 e-mails, 2 prints and 3
' does both.
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Reports.PurchaseOrder.Custom
Imports QUAVIRA.Common.Structures


Namespace PurchaseOrder_Process.Editor

    Public Class CustomMethods

        Inherits CloudStreet.WinForms.Base.CustomMethods


#Region " Variables / Properties / Attributes "

        ''' <summary>
        ''' Supplied by the constructor and used by every method as the source of form fields and
        ''' order state.
        ''' </summary>
        Private _cfg As Configuration

#End Region

#Region " Constructor & Configurator "

        Friend Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " Events & Handlers "

        ''' <summary>
        ''' Selects communication type 1 when the supplier contact e-mail value is not Nothing and
        ''' type 2 otherwise. An empty string is not Nothing, so it still selects type 1.
        ''' </summary>
        Friend Function PostInitialise() As ICustomMethodResult

            With _cfg.Fields

                If .SupplierContactEmailTextBox.Value IsNot Nothing Then
                    .CommTypeIDComboBox.SelectedValue = 1

                Else
                    .CommTypeIDComboBox.SelectedValue = 2

                End If

                ' Copies the stored confirmed flag onto the checkbox before permissions are
                ' reapplied, so the permission step sees the current state.
                .IsConfirmCheckBox.IsChecked = .IsConfirmed

                .IsConfirmCheckBox.ControlPermissions.ApplyPermissionType()

            End With

            Return New CustomMethodSuccess

        End Function

        ''' <summary>
        ''' Returns at the first failure as a validation, error or single-row error result. Steps
        ''' that completed before that failure are not undone here.
        ''' </summary>
        Friend Function Main_Save() As ICustomMethodResult


            With _cfg.Fields

                ' Both lookups run before any check. When both fail, only the company failure is
                ' reported, because the If chain stops at the first branch that matches.
                Dim companyResult As CacheItem = RENNONOR.DataLayer.Config.Get()
                Dim locationResult As CacheItem = RENNONOR.DataLayer.Location.Get(False, True)

                If Not companyResult.Success Then
                    Return New CustomMethodError(companyResult)

                ElseIf Not companyResult.IsSingleRow Then
                    Return New CustomMethodSingleRowDataError(companyResult)


                ElseIf Not locationResult.Success Then
                    Return New CustomMethodError(locationResult)

                ElseIf Not locationResult.IsSingleRow Then
                    Return New CustomMethodSingleRowDataError(locationResult)

                Else

                    ' Row 0 can be read directly because the IsSingleRow checks above passed. The
                    ' remote server ID stays Nothing when the location has none.
                    Dim companyName As String = companyResult.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.COMPANYNAME)
                    Dim remoteServerID As Nullable(Of Integer) =
                        locationResult.Data.Rows(0).Field(Of Integer?)(DAL.Silos.Location.Fields.REMOTESERVERID)

                    ' A remote server is needed only when the order is to be e-mailed; confirming
                    ' or printing alone does not need one.
                    If Not remoteServerID.HasValue AndAlso .SendPurchaseOrderCheckBox.IsChecked AndAlso Not .IsCancelled AndAlso Not .SentDateTime.HasValue AndAlso (.CommTypeIDComboBox.SelectedValue = 1 OrElse .CommTypeIDComboBox.SelectedValue = 3) Then
                        ' Types 1 and 3 are the values that reach the e-mail call in the send
                        ' block below.
                        Return New CustomMethodValidation("An Email Remote Server is required to send an email")
                    End If

                    If .SendPurchaseOrderCheckBox.IsChecked = False AndAlso
                        .IsConfirmCheckBox.IsChecked = False Then

                        ' Saving with neither box ticked does nothing, so this check stops it
                        ' before any data layer call.
                        Return New CustomMethodValidation("Please select ""Send Purchase Order"", ""Confirm Purchase Order"" or both")

                    End If

                    ' For stock type 3 with in-bond delivery, confirming later creates a duty-only
                    ' order for this supplier, so the supplier must be chosen first.
                    If (.StockTypeID = 3) AndAlso
                       (.InBondDelivery = True) AndAlso
                       .IsConfirmCheckBox.IsChecked AndAlso
                       Not .DutyOnlySupplierID.HasValue Then

                        Return New CustomMethodValidation("Please select Duty PO Supplier")

                    End If


                    ' An order that is already confirmed skips this whole block, so saving it
                    ' again never confirms it twice.
                    If .IsConfirmCheckBox.IsChecked AndAlso
                        Not .IsConfirmed Then

                        Dim confirmMessage As String = "Are you sure you want to confirm and lock this Purchase Order?"

                        ' Adds two line breaks and the selected duty supplier's display value to
                        ' the prompt.
                        If (.StockTypeID = 3) And
                            (.InBondDelivery = True) Then

                            confirmMessage &= String.Format("{0}{1}This will create and confirm a Duty Only Purchase Order with the Duty Supplier as '{2}'",
                                                        Environment.NewLine,
                                                        Environment.NewLine,
                                                        .DutyOnlySupplierIDSelector.Value)

                        End If


                        ' Answering No confirms nothing, but the method still goes on to the send
                        ' block below. An unconfirmed order can therefore still be sent.
                        If MessageBoxHelper.ShowYesNo(confirmMessage) = DialogResult.Yes Then

                            ' Confirmation runs in this fixed order: confirm, recalculate line
                            ' totals, then recalculate header totals. Header totals come last
                            ' because they follow the line totals.
                            Dim result As ProcResult = RENNONOR.DataLayer.PurchaseOrder_Confirm.Execute(.PurchaseOrderID)

                            If Not result.Success Then
                                Return New CustomMethodError(result)

                            End If

                            result = RENNONOR.DataLayer.PurchaseOrderLine_CalcTotals.Execute(.PurchaseOrderID)

                            If Not result.Success Then
                                Return New CustomMethodError(result)

                            End If


                            result = RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(.PurchaseOrderID)

                            If Not result.Success Then
                                Return New CustomMethodError(result)

                            End If


                            ' This test checks only InBondDelivery, not the stock type.
                            If .InBondDelivery Then

                                ' The procedure returns the new duty-only order's ID in
                                ' ReturnValue, which is stored on the fields for the next steps.
                                result = RENNONOR.DataLayer.PurchaseOrder_OurDutyOnlyPurchase.Execute(Nothing, .PurchaseOrderID, .DutyOnlySupplierID)

                                If Not result.Success Then
                                    Return New CustomMethodError(result)

                                End If

                                .DutyOnlyPurchaseOrderID = result.ReturnValue

                                result = RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(.DutyOnlyPurchaseOrderID)

                                If Not result.Success Then
                                    Return New CustomMethodError(result)

                                End If

                                ' The new order is read back only to show its order number text to
                                ' the user.
                                Dim purchaseOrderResult As CacheItem = RENNONOR.DataLayer.PurchaseOrder.Get(.DutyOnlyPurchaseOrderID)

                                If Not purchaseOrderResult.Success Then
                                    Return New CustomMethodError(purchaseOrderResult)

                                ElseIf Not purchaseOrderResult.IsSingleRow Then
                                    Return New CustomMethodSingleRowDataError(purchaseOrderResult)

                                Else

                                    MessageBoxHelper.ShowOK(
                                        String.Format("Duty Only Purchase Order {0} has been created.",
                                                     purchaseOrderResult.Data.Rows(0).Field(Of String)(DAL.Silos.PurchaseOrder.Fields.PURCHASEORDERNOTEXT)
                                                     )
                                        )

                                End If

                            End If

                        End If

                    End If


                    ' The send step runs only for orders that are not cancelled. Once SentDateTime
                    ' is set, later saves skip it, so an order is never sent twice.
                    If .SendPurchaseOrderCheckBox.IsChecked AndAlso
                        Not .IsCancelled Then


                        If Not .SentDateTime.HasValue Then

                            'Print Purchase Order

                            Dim report As New Report(.PurchaseOrderID)

                            ' For type 3 the same Report instance is printed here and then
                            ' attached to the e-mail below.
                            If .CommTypeIDComboBox.SelectedValue = 2 OrElse .CommTypeIDComboBox.SelectedValue = 3 Then
                                PrintHelper.PrintReportList(New List(Of IReport)({report}))

                            End If

                            If .CommTypeIDComboBox.SelectedValue = 1 OrElse .CommTypeIDComboBox.SelectedValue = 3 Then
                                ' When the e-mail fails, the method returns before MarkAsSent, so
                                ' SentDateTime stays empty and a later save can retry.
                                Dim msgResult As ICustomMethodResult = SendEmail_PurchaseOrder(remoteServerID, report, companyName)

                                If Not msgResult.Success Then
                                    Return msgResult

                                End If

                            End If

                            ' The order is marked as sent only after the print and the e-mail both
                            ' succeed, and its totals are then recalculated.
                            Dim result As ProcResult = RENNONOR.DataLayer.PurchaseOrder_MarkAsSent.Execute(.PurchaseOrderID)

                            If Not result.Success Then
                                Return New CustomMethodError(result)

                            End If

                            result = RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(.PurchaseOrderID)

                            If Not result.Success Then
                                Return New CustomMethodError(result)

                            End If

                        End If

                    End If


                End If

            End With


            Return New CustomMethodSuccess

        End Function

        ''' <summary>
        ''' Builds and sends the e-mail in this order: subject and body, recipients, PDF attachment,
        ''' then send. Any critical error returns straight away, and anything else counts as
        ''' success.
        ''' </summary>
        Private Function SendEmail_PurchaseOrder(ByVal remoteServerID As Integer?,
                                                 ByVal report As IReport,
                                                 ByVal companyName As String
                                                ) As ICustomMethodResult

            With _cfg.Fields

                'Prepare the Email message to be sent

                Dim msg As New EmailHelper(remoteServerID)

                Dim result As JobHelperResult

                ' Adds "DRAFT " only when the order is still a draft and is not being confirmed on
                ' this save. For company X the subject then reads "Your DRAFT Purchase Order from
                ' X".
                Dim draftText As String =
                    If(Not .IsConfirmCheckBox.IsChecked AndAlso
                        .IsDraft,
                        "DRAFT ", ""
                       )

                msg.Subject = String.Format("Your {0}Purchase Order from {1}", draftText, companyName)
                msg.Body = String.Format("Please see the attached document(s) relating to our {0}Order", draftText)


                'Recipients
                Dim recipientResult As CacheItem = RENNONOR.DataLayer.PurchaseOrder_RecipientList.Get(.PurchaseOrderID)

                If Not recipientResult.Success Then
                    ' When the recipient list cannot be loaded, the method stops before any
                    ' message content is attached.
                    Return New CustomMethodError(recipientResult)

                End If

                ' Maps the list columns to address, display name and CC flag. Only a critical
                ' error stops the method, and non-critical results are ignored.
                result = msg.AddRecipientData(recipientResult,
                                                DAL.Silos.PurchaseOrder_RecipientList.Fields.EMAILADDRESS,
                                                DAL.Silos.PurchaseOrder_RecipientList.Fields.DISPLAYNAME,
                                                DAL.Silos.PurchaseOrder_RecipientList.Fields.ISCC)

                If result.IsCriticalError Then
                    Return New CustomMethodError(result)

                End If


                ' The report is rendered as a PDF attachment, so the e-mail needs the report that
                ' Main_Save built.
                result = msg.AttachPDFReport(report)

                If result.IsCriticalError Then
                    Return New CustomMethodError(result)

                End If

                'Send the Message
                result = msg.Send()

                ' Only a critical send failure is reported back to Main_Save, which then leaves
                ' the order unmarked as sent.
                If result.IsCriticalError Then
                    Return New CustomMethodError(result)

                Else
                    Return New CustomMethodSuccess

                End If

            End With

        End Function


#End Region

#Region " Methods "



#End Region

    End Class

End Namespace
