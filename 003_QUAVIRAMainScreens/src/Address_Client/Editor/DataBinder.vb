' Moves one Address record between the data layer and the screen's Fields. RefreshControls clears
' the fields on first load, seeds AddressID from the spawn parameters, loads the row into
' SCREENDATA.CacheItem through LoadScreenData and copies each column into its control. With no
' AddressID, it prepares a new address carrying the spawned ClientID. Main_PreSave gathers
' validation messages, Main_Save sends every control value to RENNONOR.DataLayer.Address.Save and
' keeps the returned ID, and Delete removes the record by AddressID. IsDirty is cleared after a
' completed load or a successful save, and Configuration.Refresh reads it.
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers

Namespace Address_Client.Editor
Public Class DataBinder

    ''' <summary>
    ''' Shared screen context; supplies Fields, SpawnParameters, IsInitialised and the abort state.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

#Region " Dirty "

    ''' <summary>
    ''' Configuration.Refresh reloads the controls while this is True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

#End Region ' Dirty

#Region " Load "

    ''' <summary>
    ''' Loads the screen data.
    ''' </summary>
    Private Sub LoadScreenData()

        With _cfg.Fields

            ' Load screen data based on the PK's on the screen
            If .AddressID.HasValue Then

                ' Throws ScreenDataException when the fetch fails or returns anything other than a
                ' single row, and Configuration catches it and aborts the screen. With no
                ' AddressID the cache is set to Nothing instead.
                Dim cacheItem As Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.Address.Get(.AddressID)

                If Not cacheItem.Success Then
                    Throw New Common.Structures.ScreenDataException(cacheItem, False, False)
                End If

                If Not cacheItem.IsSingleRow Then
                    Throw New Common.Structures.ScreenDataException(cacheItem, True, False)
                End If

                ' Stored only after both checks pass, so a failed or multi-row result never
                ' reaches SCREENDATA from here.
                SCREENDATA.CacheItem = cacheItem

            Else
                SCREENDATA.CacheItem = Nothing
            End If

        End With

    End Sub

#End Region ' Load

#Region " Refresh Controls "

    ''' <summary>
    ''' If the screen is not initialised clears all the fields.
    ''' Loads the screen data.
    ''' Binds the screen data to the fields.
    ''' </summary>
    Public Sub RefreshControls()

        With _cfg.Fields

            ' The assignments below run with WFSV.IsSuppressEvents set, and the Finally resets it
            ' even when LoadScreenData throws; that exception then reaches Configuration.Refresh,
            ' which aborts the screen.
            WFSV.IsSuppressEvents = True
            Try

            ' If the screen has been previously initialised then we leave the unchanged controls in an unknown state
            If Not _cfg.IsInitialised Then
                ' On first load every field is emptied, and only then is AddressID taken from
                ' SpawnParameters. Example: a spawned AddressID of 5 loads row 5 into the
                ' controls, while a spawned Nothing leaves them empty and takes ClientID from
                ' SpawnParameters instead.
                .AddressID = Nothing
                .ClientID = Nothing
                .PostcodeUrl = Nothing
                .Address1TextBox.Value = Nothing
                .Address2TextBox.Value = Nothing
                .Address3TextBox.Value = Nothing
                .CountryTextBox.Value = Nothing
                .CountyTextBox.Value = Nothing
                .IsMainDeliveryAddressCheckBox.IsChecked = False
                .IsMainInvoiceAddressCheckBox.IsChecked = False
                .PostcodeTextBox.Value = Nothing
                .TownTextBox.Value = Nothing
                .AddressID = _cfg.SpawnParameters.AddressID
            End If

            ' On a later refresh AddressID keeps whatever the screen holds, such as the ID stored
            ' by Main_Save, so a newly saved address is reloaded from the database.
            LoadScreenData()

            ' If the abort flag is set, binding stops here and IsDirty is left as it was.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Return
            End If

            ' Each column is copied only when an AddressID exists, because SCREENDATA.CacheItem is
            ' Nothing otherwise.
            If .AddressID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Address.Fields.CLIENTID, True)

            ' A new address takes ClientID from SpawnParameters only on first load; later
            ' refreshes keep the value already in the field.
            If .AddressID Is Nothing AndAlso Not _cfg.IsInitialised Then
                .ClientID = _cfg.SpawnParameters.ClientID
            End If

            If .AddressID IsNot Nothing Then .PostcodeUrl = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Address.Fields.POSTCODEURL, True)

            If .AddressID IsNot Nothing Then .Address1TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Address.Fields.ADDRESS1, True)

            If .AddressID IsNot Nothing Then .Address2TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Address.Fields.ADDRESS2, True)

            If .AddressID IsNot Nothing Then .Address3TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Address.Fields.ADDRESS3, True)

            If .AddressID IsNot Nothing Then .CountryTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Address.Fields.COUNTRY, True)

            If .AddressID IsNot Nothing Then .CountyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Address.Fields.COUNTY, True)

            If .AddressID IsNot Nothing Then .IsMainDeliveryAddressCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Address.Fields.ISMAINDELIVERYADDRESS, True)

            If .AddressID Is Nothing AndAlso Not _cfg.IsInitialised Then
                .IsMainDeliveryAddressCheckBox.IsChecked = False
            End If

            If .AddressID IsNot Nothing Then .IsMainInvoiceAddressCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Address.Fields.ISMAININVOICEADDRESS, True)

            If .AddressID Is Nothing AndAlso Not _cfg.IsInitialised Then
                .IsMainInvoiceAddressCheckBox.IsChecked = False
            End If

            If .AddressID IsNot Nothing Then .PostcodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Address.Fields.POSTCODE, True)

            If .AddressID IsNot Nothing Then .TownTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Address.Fields.TOWN, True)

            Finally
            WFSV.IsSuppressEvents = False
            End Try
            ' Reached only when binding completes; an exception or the early abort return leaves
            ' IsDirty unchanged.
            IsDirty = False

        End With

    End Sub

#End Region ' Refresh Controls

#Region " Set Control Initial Values "

    ''' <summary>
    ''' Sets the initial values on the combo boxes.
    ''' </summary>
    Public Sub SetControlInitialValues()

    End Sub

#End Region ' Set Control Initial Values

#Region " Save "

    ''' <summary>
    ''' Returns True only when no message was collected, and collected messages are shown together
    ''' in one box, one per line. Example: two messages give a two-line box and a result of False.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        With _cfg.Fields

            Dim preSaveMessages As New List(Of String)

            ' Use this to create failed validation messages and stop the save

            If preSaveMessages.Count > 0 Then
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, preSaveMessages), False)
            End If

            Return preSaveMessages.Count = 0

        End With

    End Function

    Public Function Main_Save() As Boolean

        With _cfg.Fields

            Dim procResult = RENNONOR.DataLayer.Address.Save(.Address1TextBox.Value, _
                                                         .Address2TextBox.Value, _
                                                         .Address3TextBox.Value, _
                                                         .AddressID, _
                                                         .CountryTextBox.Value, _
                                                         .CountyTextBox.Value, _
                                                         .PostcodeTextBox.Value, _
                                                         .TownTextBox.Value, _
                                                         .ClientID, _
                                                         .IsMainDeliveryAddressCheckBox.IsChecked.Value, _
                                                         .IsMainInvoiceAddressCheckBox.IsChecked.Value)

            ' On success AddressID takes the returned ID, so a later save targets the same record
            ' and the next reload fetches it.
            If procResult.Success Then
                ' Assign .ID.Value with procResult.ReturnValue unless returned ID is of a different type 
                ' eg the screen lists multiple tables
                .AddressID = procResult.ReturnValue
                IsDirty = False
            Else
                ' Only non-validation failures are logged, but every failure shows the user its
                ' message.
                If procResult.IsNotValidation Then
                    ' Log the error if it is not a validation error
                    MainForm.LogScreenProcResultError(procResult)
                End If

                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
            End If

            ' Copied for both outcomes, so the Configuration reflects the result of the latest
            ' save.
            _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
            Return procResult.Success

        End With

    End Function

#End Region ' Save

#Region " Delete "

    ''' <summary>
    ''' Deletes by the screen's current AddressID and reports failures the same way Main_Save does,
    ''' logging only non-validation errors; returns True only on success.
    ''' </summary>
    Public Function Delete() As Boolean

        Dim procResult = RENNONOR.DataLayer.Address.Delete(_cfg.Fields.AddressID)

        If procResult.Success Then
            Return True
        Else
            If procResult.IsNotValidation Then
                ' Log the error if it is not a validation error
                MainForm.LogScreenProcResultError(procResult)
            End If

            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
            Return False
        End If

    End Function

#End Region ' Delete

End Class
End Namespace
