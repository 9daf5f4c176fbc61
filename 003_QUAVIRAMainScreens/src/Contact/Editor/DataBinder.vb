' Binds a contact editor screen to its data: it loads one contact row into SCREENDATA, copies its
' columns into the controls on _cfg.Fields, and writes them back through the data layer on save or
' delete. RefreshControls drives the load. On the first run it resets every field, takes ContactID
' from the spawn parameters and calls LoadScreenData. It then fills each control from the cached
' row when ContactID has a value, or from defaults and client data when it does not. Main_Save
' stores the returned ID in ContactID, so a later RefreshControls reloads the saved row, and both
' refresh and a successful save clear IsDirty.
#Region " Imports "

Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

#End Region

Namespace Contact.Editor

  ''' <summary>
  ''' Holds no screen state itself; everything it reads and writes lives on the configuration passed
  ''' to the constructor.
  ''' </summary>
  Public Class DataBinder

#Region " Members "

    ''' <summary>
    ''' Supplies Fields (controls and IDs), IsInitialised, SpawnParameters and IsAbortAndClose, and
    ''' receives HasRowVersionValidation after a save.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Cleared after every refresh and after a successful save; nothing in this class sets it to
    ''' True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

#End Region

#Region " Constructor "

    Public Sub New(configuration As Configuration)

      _cfg = configuration

      ' Suppress the IsDirty flag
      Me.IsDirty = False

    End Sub

#End Region


#Region " DATA METHODS "

    ''' <summary>
    ''' Later code reads SCREENDATA.CacheItem only after checking ContactID.HasValue, so clearing it
    ''' for a new contact never leads to a read of a missing row.
    ''' </summary>
    Private Sub LoadScreenData()

      With _cfg.Fields

        ' --> [ GET SINGLE Contact ]
        If .ContactID.HasValue Then

          ' The first argument is left out, so the lookup is by ContactID alone.
          Dim cacheItem As CacheItem = RENNONOR.DataLayer.Contact.Get(,
                                                                  .ContactID)

          ' A failed fetch and a result that is not exactly one row both abort the refresh; the
          ' extra True marks the not-single-row case.
          If Not cacheItem.Success Then
            Throw New ScreenDataException(cacheItem)
          ElseIf Not cacheItem.IsSingleRow Then
            Throw New ScreenDataException(cacheItem, True)
          End If

          SCREENDATA.CacheItem = cacheItem

        Else
          SCREENDATA.CacheItem = Nothing
        End If

      End With

    End Sub

#End Region

#Region " REFRESH CONTROLS "

    ''' <summary>
    ''' Every control write happens with events suppressed, so change handlers do not fire while
    ''' values are loaded.
    ''' </summary>
    Public Sub RefreshControls()

      With _cfg.Fields

        ' Suppress events
        WFSV.IsSuppressEvents = True
        ' The Finally block restores events even when a ScreenDataException escapes from loading
        ' the contact or the title list.
        Try

#Region " REFRESH CURRENT DATA "

        ' Only the first call wipes the fields; later calls keep what is on the screen, including
        ' a ContactID set by Main_Save.
        If Not _cfg.IsInitialised Then

          ' If this form has not been refreshed before then set the ParamID from Spawn
          .ClientID = Nothing
          .ContactID = Nothing
          .IsPOContact = False
          .SupplierID = Nothing
          .EmailAddressTextBox.Value = Nothing
          .FirstNameTextBox.Value = Nothing
          .HomePhoneTextBox.Value = Nothing
          .IsActiveCheckBox.IsChecked = False
          .LastNameTextBox.Value = Nothing
          .MobilePhoneTextBox.Value = Nothing
          .NotesTextBox.Value = Nothing
          .OfficePhoneTextBox.Value = Nothing
          .PositionTextBox.Value = Nothing
          .TitleIDComboBox.SelectedValue = Nothing
          .ClientName = Nothing
          .IsInvoiceContactCheckBox.IsChecked = False
          .IsKeyContactCheckBox.IsChecked = False
          .IsStatementContactCheckBox.IsChecked = False

          ' Only set the ID values from Spawn on the Initialised call
          .ContactID = _cfg.SpawnParameters.ContactID

        End If

        ' Get the current ContactID
        ' Get the current data for the form
        LoadScreenData()

        ' If the form was just run for the first time and aborted then ensure it is closed
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Return
        End If

        ' For an existing contact, the ClientID stored on the row replaces any client passed in.
        If .ContactID.HasValue Then
          .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Contact.Fields.CLIENTID, True)
        End If

#End Region

#Region " SET INITIAL VALUES "

        ' Set initial values
        ' Set value for .ClientID
        If Not .ContactID.HasValue Then
          ' A new contact takes its client from the spawn parameters only on the first run, so
          ' later refreshes keep the current ClientID.
          If Not _cfg.IsInitialised Then .ClientID = _cfg.SpawnParameters.ClientID
        End If

        ' Set value for .IsPOContact
        If .ContactID.HasValue Then
          ' IsPOContact and SupplierID have no control and are carried only to be passed back to
          ' Save.
          .IsPOContact = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Contact.Fields.ISPOCONTACT, True)
        End If

        If Not .ContactID.HasValue Then
          If Not _cfg.IsInitialised Then .IsPOContact = False
        End If

        ' Set value for .SupplierID
        If .ContactID.HasValue Then
          .SupplierID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Contact.Fields.SUPPLIERID, True)
        End If

#End Region

#Region " REFRESH REMAINING DATA "

        ' Refresh remaining controls
        ' BINDING TO [Contact].EmailAddress
        If .ContactID.HasValue Then
          .EmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.EMAILADDRESS, True)
        End If

        ' BINDING TO [Contact].FirstName
        If .ContactID.HasValue Then
          .FirstNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.FIRSTNAME, True)
        End If

        ' BINDING TO [Contact].HomePhone
        If .ContactID.HasValue Then
          .HomePhoneTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.HOMEPHONE, True)
        End If

        ' BINDING TO [Contact].IsActive
        If .ContactID.HasValue Then
          .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Contact.Fields.ISACTIVE, True)
        End If

        If Not .ContactID.HasValue Then
          ' A new contact starts as active, but only on the first run, so a later refresh does not
          ' overwrite the user's choice.
          If Not _cfg.IsInitialised Then .IsActiveCheckBox.IsChecked = True
        End If

        ' BINDING TO [Contact].LastName
        If .ContactID.HasValue Then
          .LastNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.LASTNAME, True)
        End If

        ' BINDING TO [Contact].MobilePhone
        If .ContactID.HasValue Then
          .MobilePhoneTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.MOBILEPHONE, True)
        End If

        ' BINDING TO [Contact].Notes
        If .ContactID.HasValue Then
          .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.NOTES, True)
        End If

        ' BINDING TO [Contact].OfficePhone
        If .ContactID.HasValue Then
          .OfficePhoneTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.OFFICEPHONE, True)
        End If

        ' BINDING TO [Contact].Position
        If .ContactID.HasValue Then
          .PositionTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Contact.Fields.POSITION, True)
        End If

        ' BINDING selection to TitleIDComboBox
        SCREENDATA.TitleIDComboBox_CACHEITEM = RENNONOR.DataLayer.Title.Get()

        ' The title list is fetched on every refresh, for new and existing contacts alike.
        If Not SCREENDATA.TitleIDComboBox_CACHEITEM.Success Then
          Throw New ScreenDataException(SCREENDATA.TitleIDComboBox_CACHEITEM)
        End If

        ' The combo box uses TITLEID as its value and TITLENAME as its display text.
        .TitleIDComboBox.Initialize(SCREENDATA.TitleIDComboBox_CACHEITEM.Data, Silos.Title.Fields.TITLEID, Silos.Title.Fields.TITLENAME)

        ' BINDING TO [Contact].TitleID
        If .ContactID.HasValue Then
          .TitleIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Contact.Fields.TITLEID, True)
        End If

        ' BINDING TO [Client].ClientName
        If Not .ContactID.HasValue Then
          ' ClientName is filled only for a new contact with a client. For an existing contact it
          ' stays as the first run left it.
          If .ClientID.HasValue Then
            .ClientName = CType(RENNONOR.DataLayer.Client.Get(.ClientID), CacheItem).GetSingleValue(Of String)(Silos.Client.Fields.CLIENTNAME, True)
          End If
        End If

        ' BINDING TO [Contact].IsInvoiceContact
        If .ContactID.HasValue Then
          .IsInvoiceContactCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Contact.Fields.ISINVOICECONTACT, True)
        End If

        If Not .ContactID.HasValue Then
          If .ClientID.HasValue Then
            ' For a new contact, this box and the two below copy the client's HASNOCONTACT flag.
            ' For example, a client with the flag True gets all three boxes ticked. Each box makes
            ' its own data-layer call.
            .IsInvoiceContactCheckBox.IsChecked = CType(RENNONOR.DataLayer.Client_SimpleList.Get(.ClientID, False), CacheItem).GetSingleValue(Of Boolean)(Silos.Client_SimpleList.Fields.HASNOCONTACT, True)
          End If
        End If

        ' BINDING TO [Contact].IsKeyContact
        If .ContactID.HasValue Then
          .IsKeyContactCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Contact.Fields.ISKEYCONTACT, True)
        End If

        If Not .ContactID.HasValue Then
          If .ClientID.HasValue Then
            .IsKeyContactCheckBox.IsChecked = CType(RENNONOR.DataLayer.Client_SimpleList.Get(.ClientID, False), CacheItem).GetSingleValue(Of Boolean)(Silos.Client_SimpleList.Fields.HASNOCONTACT, True)
          End If
        End If

        ' BINDING TO [Contact].IsStatementContact
        If .ContactID.HasValue Then
          .IsStatementContactCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Contact.Fields.ISSTATEMENTCONTACT, True)
        End If

        If Not .ContactID.HasValue Then
          If .ClientID.HasValue Then
            .IsStatementContactCheckBox.IsChecked = CType(RENNONOR.DataLayer.Client_SimpleList.Get(.ClientID, False), CacheItem).GetSingleValue(Of Boolean)(Silos.Client_SimpleList.Fields.HASNOCONTACT, True)
          End If
        End If

#End Region

        Finally
        ' Restore events
        WFSV.IsSuppressEvents = False
        End Try

        ' Restore the form's dirty flag
        Me.IsDirty = False

      End With

    End Sub

#End Region

    Public Sub SetControlInitialValues()

    End Sub

#Region " SCREEN SUBTITLE "

    ''' <summary>
    ''' The text returned is ClientName, which is Nothing unless a new contact was opened for a
    ''' client.
    ''' </summary>
    Public Function GetScreenSubTitle() As String

      Return _cfg.Fields.ClientName

    End Function

#End Region

#Region " SAVE METHODS "

    ''' <summary>
    ''' Any message collected in the list is shown joined by newlines and blocks the save by
    ''' returning False; an empty list returns True.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

      With _cfg.Fields
        Dim successList As New List(Of String)

        If successList.Count > 0 Then
          MessageBoxHelper.ShowOK(String.Join(vbNewLine, successList), False)
        End If

        Return successList.Count = 0

      End With

    End Function

    ''' <summary>
    ''' ContactID is passed as-is, so Nothing goes to the data layer for a new contact and an ID for
    ''' an existing one.
    ''' </summary>
    Public Function Main_Save() As Boolean

      With _cfg.Fields
        ' -----------------------------------------------------------------------------
        ' --> [ INSERT OR UPDATE ]
        ' -----------------------------------------------------------------------------  

        Dim result As ProcResult = RENNONOR.DataLayer.Contact.Save(.ClientID,
                                                               .ContactID,
                                                               .EmailAddressTextBox.Value,
                                                               .FirstNameTextBox.Value,
                                                               .HomePhoneTextBox.Value,
                                                               .IsActiveCheckBox.IsChecked,
                                                               .IsInvoiceContactCheckBox.IsChecked,
                                                               .IsKeyContactCheckBox.IsChecked,
                                                               .IsPOContact,
                                                               .LastNameTextBox.Value,
                                                               .MobilePhoneTextBox.Value,
                                                               .NotesTextBox.Value,
                                                               .OfficePhoneTextBox.Value,
                                                               .PositionTextBox.Value,
                                                               .SupplierID,
                                                               .TitleIDComboBox.SelectedValue,
                                                               .IsStatementContactCheckBox.IsChecked)

        If result.Success Then
          ' Storing the returned value lets the next RefreshControls load the saved row instead of
          ' treating the contact as new.
          .ContactID = result.ReturnValue
          Me.IsDirty = False
        Else
          ' Only non-validation failures are logged, but the user message is shown for both kinds.
          If result.IsNotValidation Then
            MainForm.LogScreenProcResultError(result)
          End If
          MessageBoxHelper.ShowOK(result.UserErrorMessage)
        End If

        ' The row-version flag is recorded whether or not the save succeeded.
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation
        Return result.Success

      End With

    End Function

#End Region

#Region " DELETE METHODS "

    ''' <summary>
    ''' Deletes by ContactID alone and returns True only on success. It does not clear ContactID or
    ''' IsDirty.
    ''' </summary>
    Public Function Delete() As Boolean

      With _cfg.Fields

        Dim result As ProcResult = RENNONOR.DataLayer.Contact.Delete(.ContactID)

        If result.Success Then
          Return True
        Else
          ' As in Main_Save, only non-validation failures are logged before the user message is
          ' shown.
          If result.IsNotValidation Then
            MainForm.LogScreenProcResultError(result)
          End If
          MessageBoxHelper.ShowOK(result.UserErrorMessage)
          Return False
        End If

      End With

    End Function

#End Region

  End Class

End Namespace
