' Moves the invoice address between the data layer and the editor's fields. RefreshControls runs
' with change events suppressed. On the first load it clears every field and takes AddressID from
' the spawn parameters. It then has LoadScreenData fetch the row into SCREENDATA.CacheItem and
' copies the values into the controls. Main_PreSave collects validation messages and shows them in
' one box. Main_Save sends every field value to the data layer and keeps the returned ID. IsDirty
' is cleared after each load and each successful save, and Configuration.Refresh reads it to
' decide whether to reload.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Settings

Namespace Address_SalesOrderInvoice.Editor
Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)

        _cfg = configuration
        IsDirty = False

    End Sub

    ''' <summary>
    ''' A failed fetch throws ScreenDataException(client, False). A result with zero or several rows
    ''' throws with True. With no AddressID the cache is emptied, so the screen treats the address
    ''' as new.
    ''' </summary>
    Private Sub LoadScreenData()

        With _cfg.Fields
            If .AddressID IsNot Nothing Then
                Dim client As DAL.Framework.CacheItem = RENNONOR.DataLayer.Address_SalesOrderInvoice.Get(.AddressID)
                If Not client.Success Then
                    Throw New Structures.ScreenDataException(client, False)
                ElseIf Not client.IsSingleRow Then
                    Throw New Structures.ScreenDataException(client, True)
                Else
                    SCREENDATA.CacheItem = client
                End If
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With

    End Sub

    Public Sub RefreshControls()

        Dim screenFields As Fields = _cfg.Fields

        ' Suppressing events stops value changes from firing handlers. The Finally block turns
        ' events back on even if LoadScreenData throws.
        WFSV.IsSuppressEvents = True
        Try
        If Not _cfg.IsInitialised Then

            screenFields.AddressID = Nothing
            screenFields.PostcodeUrl = Nothing
            screenFields.SalesOrderID = Nothing
            screenFields.Address1TextBox.Value = Nothing
            screenFields.Address2TextBox.Value = Nothing
            screenFields.Address3TextBox.Value = Nothing
            screenFields.CountryTextBox.Value = Nothing
            screenFields.CountyTextBox.Value = Nothing
            screenFields.IsMainDeliveryAddressCheckBox.IsChecked = False
            screenFields.IsMainInvoiceAddressCheckBox.IsChecked = False
            screenFields.PostcodeTextBox.Value = Nothing
            screenFields.TownTextBox.Value = Nothing
            screenFields.IsClientAddressUpdateCheckBox.IsChecked = False

            ' A Nothing AddressID here means a new address for the sales order in the spawn
            ' parameters.
            screenFields.AddressID = _cfg.SpawnParameters.AddressID

        End If

        LoadScreenData()

        If _cfg.IsAbortAndClose Then
            WFSV.IsSuppressEvents = False
        Else

            With screenFields

                ' Values come from the cached row only when AddressID is set. For a new address on
                ' the first load, SalesOrderID comes from the spawn parameters and both
                ' main-address boxes are unchecked. Later refreshes of a new address leave the
                ' controls as they are.
                If .AddressID IsNot Nothing Then .PostcodeUrl = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Address_SalesOrderInvoice.Fields.POSTCODEURL)
                If .AddressID IsNot Nothing Then .SalesOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Address_SalesOrderInvoice.Fields.SALESORDERID)
                If .AddressID Is Nothing AndAlso Not _cfg.IsInitialised Then .SalesOrderID = _cfg.SpawnParameters.SalesOrderID
                If .AddressID IsNot Nothing Then .Address1TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Address_SalesOrderInvoice.Fields.ADDRESS1)
                If .AddressID IsNot Nothing Then .Address2TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Address_SalesOrderInvoice.Fields.ADDRESS2)
                If .AddressID IsNot Nothing Then .Address3TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Address_SalesOrderInvoice.Fields.ADDRESS3)
                If .AddressID IsNot Nothing Then .CountryTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Address_SalesOrderInvoice.Fields.COUNTRY)
                If .AddressID IsNot Nothing Then .CountyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Address_SalesOrderInvoice.Fields.COUNTY)
                If .AddressID IsNot Nothing Then .IsMainDeliveryAddressCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.Address_SalesOrderInvoice.Fields.ISMAINDELIVERYADDRESS)
                If .AddressID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsMainDeliveryAddressCheckBox.IsChecked = False
                If .AddressID IsNot Nothing Then .IsMainInvoiceAddressCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.Address_SalesOrderInvoice.Fields.ISMAININVOICEADDRESS)
                If .AddressID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsMainInvoiceAddressCheckBox.IsChecked = False
                If .AddressID IsNot Nothing Then .PostcodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Address_SalesOrderInvoice.Fields.POSTCODE)
                If .AddressID IsNot Nothing Then .TownTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Address_SalesOrderInvoice.Fields.TOWN)
                ' On the first load the client address update box starts checked, whether the
                ' address is loaded or new.
                If .AddressID IsNot Nothing AndAlso Not _cfg.IsInitialised Then .IsClientAddressUpdateCheckBox.IsChecked = True
                If .AddressID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsClientAddressUpdateCheckBox.IsChecked = True
                WFSV.IsSuppressEvents = False
                IsDirty = False

            End With

        End If
        Finally
            WFSV.IsSuppressEvents = False
        End Try

    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    Public Function Main_PreSave() As Boolean

        Dim errors As New List(Of String)
        With _cfg.Fields
            ' All messages are joined with CRLF and shown in one box. The function returns True
            ' only when no message was collected.
            If errors.Count > 0 Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors))
        End With
        Return errors.Count = 0

    End Function

    Public Function Main_Save() As Boolean
        With _cfg.Fields

            ' SalesOrderID is sent along with the fields, so a new address is saved against its
            ' sales order.
            Dim worked As DAL.Framework.ProcResult = RENNONOR.DataLayer.Address_SaleOrderInvoice.Save(.Address1TextBox.Value, .Address2TextBox.Value, .Address3TextBox.Value, .AddressID, .CountryTextBox.Value, .CountyTextBox.Value, .IsMainDeliveryAddressCheckBox.IsChecked, .IsMainInvoiceAddressCheckBox.IsChecked, .PostcodeTextBox.Value, .SalesOrderID, .TownTextBox.Value, .IsClientAddressUpdateCheckBox.IsChecked)
            If worked.Success Then
                ' Storing the returned ID means later saves and refreshes treat the address as an
                ' existing row.
                .AddressID = worked.ReturnValue
                IsDirty = False
            Else
                ' Only non-validation failures are logged, but the user message is shown in both
                ' cases.
                If worked.IsNotValidation Then MainForm.LogScreenProcResultError(worked)
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(worked.UserErrorMessage)
            End If
            ' This is copied whether or not the save succeeded.
            _cfg.HasRowVersionValidation = worked.HasRowVersionValidation
            Return worked.Success

        End With
    End Function

End Class
End Namespace
