Option Explicit On
Option Infer Off
Option Strict On

Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings

Namespace SupplierQuote.Editor

''' <summary>
''' Moves data between the SCREENDATA caches and the controls, and saves or deletes the supplier
''' quote through the data layer. IsDirty is cleared after a full control refresh and after a
''' successful save.
''' </summary>
Public Class DataBinder

#Region "Regions"

#Region "Fields"

    Private ReadOnly _cfg As Configuration

#End Region

#Region "Properties"

    Public Property IsDirty As Boolean = False

#End Region

#Region "Constructor"

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

#End Region

#Region "Methods"

#Region "Load Methods"

    '---------------------------------------
    'Purpose:  To get the screen data from the database and keep it in memory.
    '         The SupplierQuoteID set on the screen determines the data to be returned.
    'Post:	The screen data has been loaded in memory (SCREENDATA.CacheItem). 

    Private Sub LoadScreenData()

        With _cfg.Fields

            ' ---------------------------------------------------------------------------------------------
            ' Load SUPPLIERQUOTE
            '----------------------------------------------------------------------------------------------

            If .SupplierQuoteID IsNot Nothing Then

                ' A failed call, or any result other than exactly one row, throws
                ' ScreenDataException. Refresh turns that into abort-and-close.
                Dim cacheItem As Common.DAL.Framework.CacheItem = Common.Helpers.RENNONOR.DataLayer.SupplierQuote.Get(Nothing, False, Nothing, Nothing, .SupplierQuoteID)
                If Not cacheItem.Success Then Throw New Common.Structures.ScreenDataException(cacheItem, False, False)
                If Not cacheItem.IsSingleRow Then Throw New Common.Structures.ScreenDataException(cacheItem, True, False)
                SCREENDATA.CacheItem = cacheItem

            Else

                ' No ID means a new quote, so there is no cached record and the later steps use
                ' the spawn defaults.
                SCREENDATA.CacheItem = Nothing

            End If

        End With

    End Sub

    'Purpose:  To refresh all of the input controls based on the current values of the data objects themselves.

    Public Sub RefreshControls()

        With _cfg.Fields

            ' Events are suppressed so handlers do not react to values set here. Both the early
            ' exit and the normal end set this back to False.
            WFSV.IsSuppressEvents = True
            Try

            ' ------------------------------------------------------------------------------------
            ' Reset the control values when the screen has not been initialised yet.
            ' ------------------------------------------------------------------------------------
            If Not _cfg.IsInitialised Then
                ' Blanks every control first, so a new screen starts empty whatever the spawn
                ' parameters hold.
                .SupplierQuoteID = Nothing
                .IsActiveCheckBox.IsChecked = False
                .StockTypeIDComboBox.SelectedValue = Nothing
                .SupplierID = Nothing
                .SupplierQuoteNameTextBox.Value = Nothing
                .CurrencyCodeTextBox.Value = Nothing

                ' The spawned ID decides the mode: a value loads an existing quote, Nothing starts
                ' a new one.
                .SupplierQuoteID = _cfg.SpawnParameters.SupplierQuoteID

            End If

            ' --------------------------------------------------------------
            'Load screen data
            LoadScreenData()
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            ' -----------------------------------------------------------------------------------
            ' Set the values in all the [SupplierQuote] controls, based on the 
            '           current values of the various data objects.
            '-----------------------------------------------------------------------------------
            If .SupplierQuoteID IsNot Nothing Then .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.SupplierQuote.Fields.ISACTIVE, True)
            ' A new quote defaults to active only on its first load, so a later refresh of an
            ' unsaved new quote keeps the user's choice. The stock type and supplier defaults
            ' below follow the same rule.
            If (.SupplierQuoteID Is Nothing) AndAlso (Not _cfg.IsInitialised) Then .IsActiveCheckBox.IsChecked = True

            ' The list is reloaded on every refresh and must be initialised before SelectedValue
            ' is assigned below.
            SCREENDATA.StockTypeIDComboBox_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.StockType.Get(False, False, False, Nothing, False, True)
            If Not SCREENDATA.StockTypeIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.StockTypeIDComboBox_CACHEITEM, False, False)
            .StockTypeIDComboBox.Initialize(SCREENDATA.StockTypeIDComboBox_CACHEITEM.Data, Common.DAL.Silos.StockType.Fields.STOCKTYPEID, Common.DAL.Silos.StockType.Fields.STOCKTYPENAME)
            If .SupplierQuoteID IsNot Nothing Then .StockTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.SupplierQuote.Fields.STOCKTYPEID, True)
            If (.SupplierQuoteID Is Nothing) AndAlso (Not _cfg.IsInitialised) Then .StockTypeIDComboBox.SelectedValue = _cfg.SpawnParameters.StockTypeID

            If .SupplierQuoteID IsNot Nothing Then .SupplierID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.SupplierQuote.Fields.SUPPLIERID, True)
            If (.SupplierQuoteID Is Nothing) AndAlso (Not _cfg.IsInitialised) Then .SupplierID = _cfg.SpawnParameters.SupplierID

            ' Must follow the SupplierID assignment, because the displayed name is looked up from
            ' that ID.
            SupplierIDSelector_SetDisplayValue()

            If .SupplierQuoteID IsNot Nothing Then .SupplierQuoteNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.SupplierQuote.Fields.SUPPLIERQUOTENAME, True)
            If .SupplierQuoteID IsNot Nothing Then .CurrencyCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.SupplierQuote.Fields.CURRENCYCODE, True)
            ' A new quote takes its currency from the chosen supplier. An existing quote keeps its
            ' stored currency.
            If (.SupplierQuoteID Is Nothing) AndAlso (.SupplierID IsNot Nothing) Then .CurrencyCodeTextBox.Value = CType(Common.Helpers.RENNONOR.DataLayer.Supplier.Get(.SupplierID), Common.DAL.Framework.CacheItem).GetSingleValue(Of String)(Common.DAL.Silos.Supplier.Fields.CURRENCYCODE, True)

            Finally
            WFSV.IsSuppressEvents = False
            End Try
            ' Cleared last, since the values set above are not user edits.
            IsDirty = False

        End With

    End Sub

#End Region

#Region "SetControlInitialValues Methods"

    'Purpose:  This method sets form-level initial values or visibility states.
    'Pre:      This method is called AFTER the controls are Refreshed within the ShowScreen method.

    Public Sub SetControlInitialValues()
    End Sub

    'Purpose: To set the SupplierIDSelector's display value (supplier name) based on the value stored in SupplierID.
    'Called from:  RefreshControls.

    Public Sub SupplierIDSelector_SetDisplayValue()

        With _cfg.Fields

            If .SupplierID IsNot Nothing Then
                Dim searchResult As Common.DAL.Framework.CacheItem = CType(Common.Helpers.RENNONOR.DataLayer.Supplier_Search.Get(Nothing, False, .SupplierID), Common.DAL.Framework.CacheItem)
                If Not searchResult.Success Then Throw New Common.Structures.ScreenDataException(searchResult)
                Dim dt As DataTable = searchResult.Data
                If Common.Helpers.GeneralHelpers.IsNotEmpty(dt) Then
                    ' Only the first row's SUPPLIERNAME is shown. An empty result clears the
                    ' display.
                    .SupplierIDSelector.Value = dt.Rows(0).Field(Of String)(Common.DAL.Silos.Supplier_Search.Fields.SUPPLIERNAME).ToString
                Else
                    .SupplierIDSelector.Value = Nothing
                End If
            Else
                .SupplierIDSelector.Value = Nothing
            End If

        End With

    End Sub

    Public Function GetScreenSubTitle() As String
        ' The subtitle is the quote name, so it is only correct after the name control has been
        ' filled, which Refresh ensures.
        Return CType(_cfg.Fields.SupplierQuoteNameTextBox.Value, String)
    End Function

#End Region

#Region "Saving-Related Methods"

#Region "Pre-Save Data Processing"

    ' Usage:        This function is called before actually calling SAVE
    ' Returns:      True - nothing was found that would prevent (abort) the save process. 
    '               False - something WAS found that would prevent (abort) the save process.

    Public Function Main_PreSave() As Boolean
        With _cfg.Fields
            Dim messages As New List(Of String)

            If messages.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbCrLf, messages), False)
            End If

            Return (messages.Count = 0)
        End With
    End Function

#End Region

#Region "Save Methods"

    ' Returns      : True - If successful.

    Public Function Main_Save() As Boolean

        With _cfg.Fields

            ' Arguments are positional: active flag, stock type, supplier, quote ID (Nothing for a
            ' new quote), then name.
            Dim procResult As Common.DAL.Framework.ProcResult = Common.Helpers.RENNONOR.DataLayer.SupplierQuote.Save(
                .IsActiveCheckBox.IsChecked.Value,
                .StockTypeIDComboBox.SelectedValue,
                .SupplierID,
                .SupplierQuoteID,
                CType(.SupplierQuoteNameTextBox.Value, String))

            If procResult.Success Then
                ' The returned ID replaces the current one, so later saves and deletes pass this
                ' ID.
                .SupplierQuoteID = procResult.ReturnValue
                IsDirty = False
            Else
                ' Only non-validation failures are logged, but the user is shown the message in
                ' either case.
                If procResult.IsNotValidation Then
                    MainForm.LogScreenProcResultError(procResult)
                End If
                MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
            End If

            ' Copied after every save, whether it succeeded or failed.
            _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

            Return procResult.Success
        End With

    End Function

#End Region

#Region "Delete Method"

    'Purpose: To delete the supplier quote (whose ID has already been set) from the database.
    'Returns: True - if successful

    Public Function Delete() As Boolean
        ' Uses whatever SupplierQuoteID the fields currently hold, so it must already be set.
        Dim procResult As Common.DAL.Framework.ProcResult = Common.Helpers.RENNONOR.DataLayer.SupplierQuote.Delete(_cfg.Fields.SupplierQuoteID)

        If procResult.Success Then
            Return True
        Else
            If procResult.IsNotValidation Then
                MainForm.LogScreenProcResultError(procResult)
            End If
            MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
            Return False
        End If
    End Function

#End Region

#End Region

#End Region

#End Region

End Class

End Namespace
