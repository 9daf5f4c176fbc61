' Moves one contact record between the data layer and the editor's Fields. RefreshControls either
' blanks the form and seeds it from the spawn parameters or loads the record named by ContactID,
' then fills the title list. Main_PreSave and Main_Save push the field values back through the
' data layer, and Delete removes the record. IsDirty is cleared after each completed refresh and
' each successful save, and Configuration.Refresh reads it to decide whether to reload. SCREENDATA
' holds the cached contact row and title list between calls.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace Contact_Supplier.Editor

  Public Class DataBinder
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Cleared at the end of RefreshControls and after a successful save.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)

      _cfg = configuration
      IsDirty = False

    End Sub


    ''' <summary>
    ''' With no ContactID the form is for a new contact and the cache is emptied. Otherwise the row
    ''' is fetched by ID. A failed fetch, or a result that is not a single row, raises
    ''' ScreenDataException, which Configuration.Refresh turns into abort-and-close.
    ''' </summary>
    Private Sub LoadScreenData() 

      With _cfg.Fields

        If .ContactID IsNot Nothing Then

          Dim cacheItem = RENNONOR.DataLayer.Contact.[Get](,.ContactID)
          If Not cacheItem.Success Then

            Throw New ScreenDataException(cacheItem)

          Else If Not cacheItem.IsSingleRow Then

            Throw New ScreenDataException(cacheItem, True)

          Else
            SCREENDATA.CacheItem = cacheItem
          End If

        Else
          SCREENDATA.CacheItem = Nothing
        End If

      End With

    End Sub


    Public Sub RefreshControls()

      With _cfg.Fields

        ' Events are suppressed so that setting control values does not fire change handlers; the
        ' Finally block restores them even when loading throws.
        IsSuppressEvents = True
        Try

        ' Before the screen is initialised, all fields are blanked and ContactID comes from the
        ' spawn parameters. Afterwards ContactID is kept, so once a save has assigned an ID, a
        ' refresh loads the saved row.
        If Not _cfg.IsInitialised Then
          .ClientID = Nothing
          .ContactID = Nothing
          .IsInvoiceContact = False
          .IsStatementContact = False
          .SupplierID = Nothing
          .EmailAddressTextBox.Value = Nothing
          .FirstNameTextBox.Value = Nothing
          .HomePhoneTextBox.Value = Nothing
          .IsActiveCheckBox.IsChecked = False
          .IsKeyContactCheckBox.IsChecked = False
          .IsPOContactCheckBox.IsChecked = False
          .LastNameTextBox.Value = Nothing
          .MobilePhoneTextBox.Value = Nothing
          .NotesTextBox.Value = Nothing
          .OfficePhoneTextBox.Value = Nothing
          .PositionTextBox.Value = Nothing
          .TitleIDComboBox.SelectedValue = Nothing
          .ContactID = _cfg.SpawnParameters.ContactID
        End If

        LoadScreenData()
        ' Leaves early when abort-and-close has already been requested; the Finally block still
        ' runs.
        If _cfg.IsAbortAndClose Then

          IsSuppressEvents = False
          Exit Sub

        End If

        ' Each value follows one pattern: an existing contact takes it from the cached row, while
        ' a new contact on its first load gets a default. Example: spawned with ContactID Nothing
        ' and SupplierID 12, SupplierID becomes 12 and IsActive is checked. Once initialised, a
        ' new contact's values are left as the user entered them.
        If .ContactID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(QUAVIRA.Common.DAL.Silos.Contact.Fields.CLIENTID)
        If .ContactID Is Nothing AndAlso Not _cfg.IsInitialised Then .ClientID = _cfg.SpawnParameters.ClientID
        If .ContactID IsNot Nothing Then .IsInvoiceContact = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Contact.Fields.ISINVOICECONTACT)
        If .ContactID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsInvoiceContact = False
        ' No new-contact default here; IsStatementContact was already set to False in the blanking
        ' step above.
        If .ContactID IsNot Nothing Then .IsStatementContact = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Contact.Fields.ISSTATEMENTCONTACT)
        If .ContactID IsNot Nothing Then .SupplierID = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(QUAVIRA.Common.DAL.Silos.Contact.Fields.SUPPLIERID)
        If .ContactID Is Nothing AndAlso Not _cfg.IsInitialised Then .SupplierID = _cfg.SpawnParameters.SupplierID
        If .ContactID IsNot Nothing Then .EmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Contact.Fields.EMAILADDRESS)
        If .ContactID IsNot Nothing Then .FirstNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Contact.Fields.FIRSTNAME)
        If .ContactID IsNot Nothing Then .HomePhoneTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Contact.Fields.HOMEPHONE)
        If .ContactID IsNot Nothing Then .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Contact.Fields.ISACTIVE)
        If .ContactID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsActiveCheckBox.IsChecked = True
        If .ContactID IsNot Nothing Then .IsKeyContactCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Contact.Fields.ISKEYCONTACT)
        If .ContactID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsKeyContactCheckBox.IsChecked = False
        If .ContactID IsNot Nothing Then .IsPOContactCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Contact.Fields.ISPOCONTACT)
        If .ContactID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsPOContactCheckBox.IsChecked = False
        If .ContactID IsNot Nothing Then .LastNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Contact.Fields.LASTNAME)
        If .ContactID IsNot Nothing Then .MobilePhoneTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Contact.Fields.MOBILEPHONE)
        If .ContactID IsNot Nothing Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Contact.Fields.NOTES)
        If .ContactID IsNot Nothing Then .OfficePhoneTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Contact.Fields.OFFICEPHONE)
        If .ContactID IsNot Nothing Then .PositionTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Contact.Fields.POSITION)
        ' The title list is fetched on every refresh and loaded before SelectedValue is set, so
        ' the stored TitleID has a TITLEID entry to select.
        SCREENDATA.TitleIDComboBox_CACHEITEM = RENNONOR.DataLayer.Title.[Get]()
        If Not SCREENDATA.TitleIDComboBox_CACHEITEM.Success Then

            Throw New ScreenDataException(SCREENDATA.TitleIDComboBox_CACHEITEM)

        Else
          .TitleIDComboBox.Initialize(SCREENDATA.TitleIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Title.Fields.TITLEID, QUAVIRA.Common.DAL.Silos.Title.Fields.TITLENAME)
        End If
        If .ContactID IsNot Nothing Then .TitleIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(QUAVIRA.Common.DAL.Silos.Contact.Fields.TITLEID)

        Finally
        IsSuppressEvents = False
        End Try
        ' Reached only when no exception escaped, so a failed load leaves IsDirty unchanged.
        IsDirty = False

      End With

    End Sub


    Public Sub SetControlInitialValues()


    End Sub


    ''' <summary>
    ''' Collects validation messages, shows them in one box joined by line breaks, and returns True
    ''' only when the list is empty.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

      With _cfg.Fields

        Dim validation As New List(Of String)

        If validation.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, validation))
        Main_PreSave = (validation.Count = 0)

      End With

    End Function


    ''' <summary>
    ''' Saves all field values in one call. On success the returned key becomes ContactID, so a new
    ''' contact turns into an existing one and later refreshes load it from the database.
    ''' </summary>
    Public Function Main_Save() As Boolean

      With _cfg.Fields

        Dim result = RENNONOR.DataLayer.Contact.Save(.ClientID, .ContactID, CType(.EmailAddressTextBox.Value, String), CType(.FirstNameTextBox.Value, String), CType(.HomePhoneTextBox.Value, String), .IsActiveCheckBox.IsChecked, .IsInvoiceContact, .IsKeyContactCheckBox.IsChecked, .IsPOContactCheckBox.IsChecked, CType(.LastNameTextBox.Value, String), CType(.MobilePhoneTextBox.Value, String), CType(.NotesTextBox.Value, String), CType(.OfficePhoneTextBox.Value, String), CType(.PositionTextBox.Value, String), .SupplierID, .TitleIDComboBox.SelectedValue, .IsStatementContact)

        If result.Success Then
          .ContactID = result.ReturnValue
          IsDirty = False
        Else
          ' Only non-validation failures are logged; the user sees the error message in both
          ' cases.
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
          MessageBoxHelper.ShowOK(result.UserErrorMessage())
        End If
        ' Copied whether or not the save succeeded, so the configuration reflects the latest
        ' attempt.
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation

        Return result.Success

      End With

    End Function


    ''' <summary>
    ''' Deletes the contact in ContactID and reports failure the same way as Main_Save, returning
    ''' whether the delete succeeded.
    ''' </summary>
    Public Function Delete() As Boolean

      Dim result = RENNONOR.DataLayer.Contact.Delete(_cfg.Fields.ContactID)
      If result.Success Then
        Return True
      Else
        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
        MessageBoxHelper.ShowOK(result.UserErrorMessage())
        Return False
      End If

    End Function

  End Class

End Namespace
