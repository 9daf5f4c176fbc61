' Binds one delivery method record and its two child cost grids to the controls in the
' configuration's Fields, and writes edits back through the RENNONOR data layer. RefreshControls
' calls LoadScreenData for the parent row, loads the cost-type combo and copies column values into
' each control. The two grid refresh methods then load child rows keyed by DeliveryMethodID and
' merge in any rows that failed on the previous save. On save, Main_PreSave checks minimum values,
' Main_Save writes the parent, and each grid save deletes and then saves flagged rows, parking
' failures in the grid's ErrorData for the next refresh. A Nothing DeliveryMethodID means a new
' record: no parent row is read and both grids are hidden.
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Structures
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings

Namespace DeliveryMethod.Details

  Public Class DataBinder

#Region " Constructor and private fields "

    ''' <summary>
    ''' Holds the control fields, spawn parameters and screen flags that every method here reads or
    ''' updates.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Cleared after each completed RefreshControls and after a successful Main_Save. Nothing here
    ''' sets it to True.
    ''' </summary>
    Property IsDirty() As Boolean = False

    Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

#End Region

    'Loads screen data into the SCREENDATA object

#Region " Screen Data "

    ''' <summary>
    '''  Get screen Data
    ''' </summary>
    Private Sub LoadScreenData()
      ' The parent row is only read when an ID exists. With no ID the shared cache item is set to
      ' Nothing, so a new record never shows values left from an earlier load.
      With _cfg.Fields
        If .DeliveryMethodID.HasValue Then

          Dim cacheItem As Framework.CacheItem

          cacheItem = RENNONOR.DataLayer.DeliveryMethod.Get(.DeliveryMethodID)

          ' A failed read and a result that is not exactly one row both throw ScreenDataException.
          ' The second case passes True, so RefreshControls can rely on GetSingleValue reading one
          ' row.
          If Not cacheItem.Success Then
            Throw New ScreenDataException(cacheItem)
          End If

          If Not cacheItem.IsSingleRow Then
            Throw New ScreenDataException(cacheItem, True)
          End If

          SCREENDATA.CacheItem = cacheItem
        Else
          SCREENDATA.CacheItem = Nothing
        End If
      End With
    End Sub

#End Region

    'RefreshControls loads the screen data into each control.
    'The main data is in the SCREENDATA.CacheItem, and contains one row for this screen
    'All child data will be in the <GRIDNAME_DATA>.CacheItem

#Region " Load Data "

    ''' <summary>
    '''     refresh user controls
    ''' </summary>
    Sub RefreshControls()

      ' The event-suppression flag is raised while controls are filled, and the Finally block
      ' lowers it again even if a data call throws partway through.
      With _cfg.Fields
        WFSV.IsSuppressEvents = True
        Try

        ' This block runs only on the first refresh. It empties every control and then takes the
        ' record ID from the spawn parameters. Later refreshes keep the current ID, such as the
        ' one Main_Save assigns after an insert.
        If Not _cfg.IsInitialised Then

          'Control initialisation should only occur once
          ' put initialisation code here for only once initialisation
          .DeliveryMethodID = Nothing
          .DeliveryCostTypeIDComboBox.SelectedValue = Nothing
          .DeliveryMethodNameTextBox.Value = Nothing
          .FlatCostTextBox.Value = Nothing
          .IsActiveCheckBox.IsChecked = False
          .PackingCostUpTo12ItemTextBox.Value = Nothing
          .PackingCostUpTo1ItemTextBox.Value = Nothing
          .PackingCostUpTo3ItemTextBox.Value = Nothing
          .PackingCostUpTo6ItemTextBox.Value = Nothing
          .ShippingCostFirstBatchTextBox.Value = Nothing
          .ShippingCostSubsequentBatchTextBox.Value = Nothing

          .DeliveryMethodID = _cfg.SpawnParameters.DeliveryMethodID

        End If

        'Populate data from the database. Initialise control values with database values, On Add
        '   initialise a sensible default value
        LoadScreenData()

        ' On abort the method leaves before the combo is loaded and before IsDirty is cleared.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        'Cache refresh
        SCREENDATA.DeliveryCostTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.DeliveryCostType.Get()
        If Not SCREENDATA.DeliveryCostTypeIDComboBox_CACHEITEM.Success Then
          Throw New ScreenDataException(SCREENDATA.DeliveryCostTypeIDComboBox_CACHEITEM)
        End If


        ' Binds the combo to the cost-type table, passing the ID and name column keys for that
        ' table.
        .DeliveryCostTypeIDComboBox.Initialize(SCREENDATA.DeliveryCostTypeIDComboBox_CACHEITEM.Data, Silos.DeliveryCostType.Fields.DELIVERYCOSTTYPEID, Silos.DeliveryCostType.Fields.DELIVERYCOSTTYPENAME)

        ' Each control is filled from the cached row only for an existing record. For a new
        ' record, the values from the first-pass reset, or whatever the user has typed since, are
        ' left as they are.
        If .DeliveryMethodID IsNot Nothing Then
          .DeliveryCostTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.DeliveryMethod.Fields.DELIVERYCOSTTYPEID, True)
        End If
        If .DeliveryMethodID IsNot Nothing Then
          .DeliveryMethodNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DeliveryMethod.Fields.DELIVERYMETHODNAME, True)
        End If
        If .DeliveryMethodID IsNot Nothing Then
          .FlatCostTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.DeliveryMethod.Fields.FLATCOST, True)
        End If
        If .DeliveryMethodID IsNot Nothing Then
          .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.DeliveryMethod.Fields.ISACTIVE, True)
        End If
        ' A new record defaults to active only on the first refresh. If the user unticks the box,
        ' a later refresh of the still-unsaved record does not tick it again.
        If .DeliveryMethodID Is Nothing Then
          If Not _cfg.IsInitialised Then
            .IsActiveCheckBox.IsChecked = True
          End If
        End If
        If .DeliveryMethodID IsNot Nothing Then
          .PackingCostUpTo12ItemTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.DeliveryMethod.Fields.PACKINGCOSTUPTO12ITEM, True)
        End If
        If .DeliveryMethodID IsNot Nothing Then
          .PackingCostUpTo1ItemTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.DeliveryMethod.Fields.PACKINGCOSTUPTO1ITEM, True)
        End If
        If .DeliveryMethodID IsNot Nothing Then
          .PackingCostUpTo3ItemTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.DeliveryMethod.Fields.PACKINGCOSTUPTO3ITEM, True)
        End If
        If .DeliveryMethodID IsNot Nothing Then
          .PackingCostUpTo6ItemTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.DeliveryMethod.Fields.PACKINGCOSTUPTO6ITEM, True)
        End If
        If .DeliveryMethodID IsNot Nothing Then
          .ShippingCostFirstBatchTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.DeliveryMethod.Fields.SHIPPINGCOSTFIRSTBATCH, True)
        End If
        If .DeliveryMethodID IsNot Nothing Then
          .ShippingCostSubsequentBatchTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.DeliveryMethod.Fields.SHIPPINGCOSTSUBSEQUENTBATCH, True)
        End If

        Finally
        WFSV.IsSuppressEvents = False
        End Try

        'Clear all Dirty flags
        IsDirty = False
      End With
    End Sub

    ''' <summary>
    '''     Set initial control values directly referencing the database.
    '''     This method should be called only once when initialising the screen, all other cache
    '''     fetches should be made through screen level methods which cache shared objects subscribed
    '''     to a data change notification system
    ''' </summary>
    Sub SetControlInitialValues()

    End Sub

#End Region

    'Gets called after data changes and on opening of the grids
    'Grids should be refreshed here from the screen cache, any grid modifications should call this method as it's '   direct parent method 

#Region " Grid Refresh "

    ''' <summary>
    '''   refresh DeliveryItemCostGrid grid user control
    ''' </summary>
    Sub Refresh_DeliveryItemCostGrid()

      ' Loads the item-cost grid for the current delivery method. It refreshes the product type
      ' combo, hides the grid when there is no parent key, and adds bookkeeping columns. It then
      ' merges rows that failed on the last save and rebinds the grid.
      With _cfg.Fields

        'Refresh the combos in the grid from the cache.
        RefreshGridCombos_DeliveryItemCostGrid()

        ' A new record has no key to query child rows by, so the grid is hidden and the method
        ' exits before any data call.
        If .DeliveryMethodID Is Nothing Then
          'No parent data so we cannot populate from the database
          .DeliveryItemCostGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
          .DeliveryItemCostGrid.ControlPermissions.ApplyPermissionType()
          Exit Sub
        End If

        'Grid Combo Refresh -----------------------------------------------------------------------
        RefreshGridCombos_DeliveryItemCostGrid()

        'Data refresh -----------------------------------------------------------------------------
        DeliveryItemCostGrid_DATA.CacheItem = RENNONOR.DataLayer.DeliveryItemCost.Get(.DeliveryMethodID)
        If Not DeliveryItemCostGrid_DATA.CacheItem.Success Then
          Throw New ScreenDataException(DeliveryItemCostGrid_DATA.CacheItem)
        End If

        ' The runtime permission is set to Enabled once the parent key exists and the child rows
        ' have loaded.
        .DeliveryItemCostGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

        'Row validation columns
        Dim gridData As DataTable = DeliveryItemCostGrid_DATA.CacheItem.Data
        ' Adds the five row-state columns that the save methods read and write. New rows start as
        ' valid, not deleted, unchanged, unflagged and with empty error text. ErrorData is cloned
        ' from the grid's Data, so it carries the same columns, which lets ItemArray copy rows
        ' across position by position.
        With gridData
          .Columns.Add(New DataColumn(Fields.DeliveryItemCostGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          .Columns.Add(New DataColumn(Fields.DeliveryItemCostGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          .Columns.Add(New DataColumn(Fields.DeliveryItemCostGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          .Columns.Add(New DataColumn(Fields.DeliveryItemCostGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          .Columns.Add(New DataColumn(Fields.DeliveryItemCostGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
        End With

        'Add in any evicted rows which have a database row-level validation error
        If .DeliveryItemCostGrid.ErrorData IsNot Nothing Then
          'Need to identify the actual row in the primary key that caused the error
          Dim errorList As New List(Of String)
          ' Walks the rows that failed on the previous save. A row with a key is an update or
          ' delete that failed; a row with no key is an insert that failed.
          For Each errorRow As DataRow In .DeliveryItemCostGrid.ErrorData.Rows
            Dim primaryKeyValue As Integer? = errorRow.Field(Of Integer?)(Fields.DeliveryItemCostGrid_Columns.DeliveryItemCostID.ColumnName)
            If primaryKeyValue IsNot Nothing Then
              'Updated Row
              Dim existingRow = From row As DataRow In gridData.Rows
                                Where row.Field(Of Integer?)(Fields.DeliveryItemCostGrid_Columns.DeliveryItemCostID.ColumnName) = primaryKeyValue
                                Select row
              ' If no fresh row has that key, the row was removed or changed by someone else. The
              ' key and the error text from its first asterisk onward are gathered for one
              ' message, and the row is not shown.
              If Not existingRow.Any Then
                Dim fullErrorText As String = errorRow.Field(Of String)(Fields.DeliveryItemCostGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                errorList.Add($"{Fields.DeliveryItemCostGrid_Columns.DeliveryItemCostID.ColumnName}: {primaryKeyValue}{vbCrLf}{If(fullErrorText.Substring(fullErrorText.IndexOf("*")) & vbCrLf, "")}")
              Else
                ' The fresh database values are overwritten with the failed row's values, so the
                ' user sees their own edit together with its error flag and text.
                gridData.Rows(gridData.Rows.IndexOf(existingRow(0))).ItemArray = errorRow.ItemArray
              End If
            Else
              'New Row
              Dim newRow As DataRow = gridData.NewRow()
              newRow.ItemArray = errorRow.ItemArray
              ' Each failed insert goes to the top of the grid. If inserts A and B failed in that
              ' order, B ends up above A.
              gridData.Rows.InsertAt(newRow, 0)
            End If
          Next

          'Display any errors encountered filtering the grid
          If errorList.Count > 0 Then
            MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. " &
                                    "The related grid row may have been updated or deleted by another user." & vbCrLf & vbCrLf & "Rows affected:" & vbCrLf & vbCrLf & String.Join(vbCrLf, errorList.ToArray))
          End If

          'Evicted rows not caused by the grid insert mechanism should be deleted by user
          '(Must do before rebinding the grid data to avoid duplicates)
          If .DeliveryItemCostGrid.ErrorData.Rows.Count > errorList.Count Then
            ' The error button shows only if at least one failed row was merged into the grid. For
            ' example, 3 error rows with 1 missing gives 3 > 1, so it is visible; 2 error rows
            ' with both missing gives 2 = 2, so it is hidden.
            Fields.DeliveryItemCostGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Visible
          Else
            Fields.DeliveryItemCostGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
          End If

          ' While failed rows are on screen, inserting is blocked and the grid is marked dirty, so
          ' the next save sends those rows again.
          .DeliveryItemCostGrid.IsInsertable = False
          .DeliveryItemCostGrid.IsDirty = True
        Else
          ' No previous failures means a clean grid: no error button, inserting allowed, nothing
          ' to save.
          Fields.DeliveryItemCostGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
          .DeliveryItemCostGrid.IsInsertable = True
          .DeliveryItemCostGrid.IsDirty = False
        End If

        ' ErrorData is cleared after the merge, so the same failures are not merged twice and the
        ' next save collects a fresh set.
        .DeliveryItemCostGrid.ErrorData = Nothing

        .DeliveryItemCostGrid.RefreshGrid(gridData, Nothing)
        .DeliveryItemCostGrid.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        .DeliveryItemCostGrid.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    ''' <summary>
    '''     Refresh user controls
    ''' </summary>
    Sub Refresh_DeliveryBandCostGrid()
      ' Follows the same steps as the item-cost grid refresh, but has no combo columns to load.
      ' With no parent key it hides the grid and exits before any data call.
      With _cfg.Fields
        If .DeliveryMethodID Is Nothing Then
          'No parent data so we cannot populate from the database
          .DeliveryBandCostGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
          .DeliveryBandCostGrid.ControlPermissions.ApplyPermissionType()
          Exit Sub
        End If

        'Data refresh -----------------------------------------------------------------------------
        DeliveryBandCostGrid_DATA.CacheItem = RENNONOR.DataLayer.DeliveryBandCost.Get(.DeliveryMethodID)
        If Not DeliveryBandCostGrid_DATA.CacheItem.Success Then
          Throw New ScreenDataException(DeliveryBandCostGrid_DATA.CacheItem)
        End If

        ' The runtime permission is set to Enabled once the band rows have loaded.
        .DeliveryBandCostGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

        'Row validation columns
        Dim gridData As DataTable = DeliveryBandCostGrid_DATA.CacheItem.Data
        ' Adds the same five row-state columns with the same defaults, so the band grid save and
        ' the error merge below can rely on them.
        With gridData
          .Columns.Add(New DataColumn(Fields.DeliveryBandCostGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          .Columns.Add(New DataColumn(Fields.DeliveryBandCostGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          .Columns.Add(New DataColumn(Fields.DeliveryBandCostGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          .Columns.Add(New DataColumn(Fields.DeliveryBandCostGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          .Columns.Add(New DataColumn(Fields.DeliveryBandCostGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
        End With

        'Add in any evicted rows which have a database row-level validation error
        If .DeliveryBandCostGrid.ErrorData IsNot Nothing Then
          'Need to identify the actual row in the primary key that caused the error
          Dim errorList As New List(Of String)
          ' Failed rows with a band cost key replace the matching fresh row or are listed as
          ' missing. Keyless rows are failed inserts and are placed at the top.
          For Each errorRow As DataRow In .DeliveryBandCostGrid.ErrorData.Rows
            Dim primaryKeyValue As Integer? = errorRow.Field(Of Integer?)(Fields.DeliveryBandCostGrid_Columns.DeliveryBandCostID.ColumnName)
            If primaryKeyValue IsNot Nothing Then
              'Updated Row
              Dim existingRow = From row As DataRow In gridData.Rows
                                Where row.Field(Of Integer?)(Fields.DeliveryBandCostGrid_Columns.DeliveryBandCostID.ColumnName) = primaryKeyValue
                                Select row
              If Not existingRow.Any Then
                Dim fullErrorText As String = errorRow.Field(Of String)(Fields.DeliveryBandCostGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                errorList.Add($"{Fields.DeliveryBandCostGrid_Columns.DeliveryBandCostID.ColumnName}: {primaryKeyValue}{vbCrLf}{If(fullErrorText.Substring(fullErrorText.IndexOf("*")) & vbCrLf, "")}")
              Else
                gridData.Rows(gridData.Rows.IndexOf(existingRow(0))).ItemArray = errorRow.ItemArray
              End If
            Else
              'New Row
              Dim newRow As DataRow = gridData.NewRow()
              newRow.ItemArray = errorRow.ItemArray
              gridData.Rows.InsertAt(newRow, 0)
            End If
          Next

          'Display any errors encountered filtering the grid
          If errorList.Count > 0 Then
            MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. " &
                                    "The related grid row may have been updated or deleted by another user." & vbCrLf & vbCrLf & "Rows affected:" & vbCrLf & vbCrLf & String.Join(vbCrLf, errorList.ToArray))
          End If

          'Evicted rows not caused by the grid insert mechanism should be deleted by user
          '(Must do before rebinding the grid data to avoid duplicates)
          If .DeliveryBandCostGrid.ErrorData.Rows.Count > errorList.Count Then
            Fields.DeliveryBandCostGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Visible
          Else
            Fields.DeliveryBandCostGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
          End If

          .DeliveryBandCostGrid.IsInsertable = False
          .DeliveryBandCostGrid.IsDirty = True
        Else
          Fields.DeliveryBandCostGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
          .DeliveryBandCostGrid.IsInsertable = True
          .DeliveryBandCostGrid.IsDirty = False
        End If

        ' Cleared so the next refresh does not merge these failures again.
        .DeliveryBandCostGrid.ErrorData = Nothing

        .DeliveryBandCostGrid.RefreshGrid(gridData, Nothing)
        .DeliveryBandCostGrid.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        .DeliveryBandCostGrid.ControlPermissions.ApplyPermissionType()

      End With
    End Sub

#End Region

    'GUI -> Data
    'This code sets the values of the combobox before refreshing the grid data.
    'This should ALWAYS be the same combobox data as used on screen.

#Region " Grid Combo Refresh "

    ''' <summary>
    ''' Loads the product type list into the grid's ProductTypeID column. A failed read throws, so
    ''' the null-conditional below only ever sees a successful item.
    ''' </summary>
    Private Sub RefreshGridCombos_DeliveryItemCostGrid()

      With _cfg.Fields

        DeliveryItemCostGrid_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType_SimpleList.Get(True)
        If Not DeliveryItemCostGrid_DATA.ProductTypeID_CACHEITEM.Success Then
          Throw New ScreenDataException(DeliveryItemCostGrid_DATA.ProductTypeID_CACHEITEM)
        End If
        .DeliveryItemCostGrid.SetComboData(Fields.DeliveryItemCostGrid_Columns.ProductTypeID, DeliveryItemCostGrid_DATA.ProductTypeID_CACHEITEM?.Data)

      End With
    End Sub

#End Region

#Region " System helper methods "

    ''' <summary>
    '''  Gets scree sub-title displayed at the top
    ''' </summary>
    ''' <returns></returns>
    Function GetScreenSubTitle() As String
      ' The sub-title is the current text of the name box, so it follows unsaved edits made before
      ' a refresh.
      With _cfg.Fields
        GetScreenSubTitle = CStr(.DeliveryMethodNameTextBox.Value)
      End With
    End Function

#End Region

    'These methods are called on Saving of the main data on this screen.
    'Data -> GUI

#Region " Save "

    ''' <summary>
    ''' Main controls. Execute any data validation tasks BEFORE SAVE
    '''     SAVE is only called on DIRTY
    ''' </summary>
    Function Main_PreSave() As Boolean

      ' Each cost box is checked against its own MinValue, and an empty box is skipped. All
      ' failures are shown together in one message. For example, a flat cost of -1 with a MinValue
      ' of 0 adds one line, shows the box and returns False, which blocks the save.
      With _cfg.Fields

        'Display and handle any validation discrepancies
        Dim errorList As New List(Of String)
        If .FlatCostTextBox.Value IsNot Nothing AndAlso .FlatCostTextBox.Value < .FlatCostTextBox.MinValue Then
          errorList.Add($"* Flat Cost Exc VAT is less than the minimum value ({.FlatCostTextBox.MinValue})")
        End If
        If .PackingCostUpTo12ItemTextBox.Value IsNot Nothing AndAlso .PackingCostUpTo12ItemTextBox.Value < .PackingCostUpTo12ItemTextBox.MinValue Then
          errorList.Add($"* Packing Cost Up To 12 Items is less than the minimum value ({.PackingCostUpTo12ItemTextBox.MinValue})")
        End If
        If .PackingCostUpTo1ItemTextBox.Value IsNot Nothing AndAlso .PackingCostUpTo1ItemTextBox.Value < .PackingCostUpTo1ItemTextBox.MinValue Then
          errorList.Add($"* Packing Cost Up To 1 Item is less than the minimum value ({.PackingCostUpTo1ItemTextBox.MinValue})")
        End If
        If .PackingCostUpTo3ItemTextBox.Value IsNot Nothing AndAlso .PackingCostUpTo3ItemTextBox.Value < .PackingCostUpTo3ItemTextBox.MinValue Then
          errorList.Add($"* Packing Cost Up To 3 Items is less than the minimum value ({.PackingCostUpTo3ItemTextBox.MinValue})")
        End If
        If .PackingCostUpTo6ItemTextBox.Value IsNot Nothing AndAlso .PackingCostUpTo6ItemTextBox.Value < .PackingCostUpTo6ItemTextBox.MinValue Then
          errorList.Add($"* Packing Cost Up To 6 Items is less than the minimum value ({.PackingCostUpTo6ItemTextBox.MinValue})")
        End If
        If .ShippingCostFirstBatchTextBox.Value IsNot Nothing AndAlso .ShippingCostFirstBatchTextBox.Value < .ShippingCostFirstBatchTextBox.MinValue Then
          errorList.Add($"* Shipping Cost For First Case of 12 is less than the minimum value ({.ShippingCostFirstBatchTextBox.MinValue})")
        End If
        If .ShippingCostSubsequentBatchTextBox.Value IsNot Nothing AndAlso .ShippingCostSubsequentBatchTextBox.Value < .ShippingCostSubsequentBatchTextBox.MinValue Then
          errorList.Add($"* Shipping Cost Per Subsequent Case is less than the minimum value ({.ShippingCostSubsequentBatchTextBox.MinValue})")
        End If
        If errorList.Count > 0 Then
          MessageBoxHelper.ShowOK(String.Join(vbCrLf, CType(errorList, IEnumerable(Of String))))
        End If
        Return (errorList.Count = 0)
      End With

    End Function

    ''' <summary>
    '''   Main controls save
    ''' </summary>
    Function Main_Save() As Boolean
      With _cfg.Fields
        ' Arguments follow the data layer's parameter order, not the order of the controls on
        ' screen. The row-version flag is copied from the result whether the save succeeds or
        ' fails.
        Dim result As Framework.ProcResult = RENNONOR.DataLayer.DeliveryMethod.Save(
          .DeliveryCostTypeIDComboBox.SelectedValue,
          .DeliveryMethodID,
          .DeliveryMethodNameTextBox.Value,
          .FlatCostTextBox.Value,
          .IsActiveCheckBox.IsChecked,
          .PackingCostUpTo12ItemTextBox.Value,
          .PackingCostUpTo1ItemTextBox.Value,
          .PackingCostUpTo3ItemTextBox.Value,
          .PackingCostUpTo6ItemTextBox.Value,
          .ShippingCostFirstBatchTextBox.Value,
          .ShippingCostSubsequentBatchTextBox.Value
        )

        ' The returned value becomes the record ID, so after an insert the screen holds a key and
        ' later grid refreshes can load child rows.
        If result.Success Then
          'Return any needed parameters back to the controls (normally only primary key)
          .DeliveryMethodID = result.ReturnValue
          'Save was successful. All dirty controls should be flagged as Not Dirty
          IsDirty = False
        Else
          ' Only failures that are not validation failures are logged. The user sees the error
          ' message in both cases.
          If result.IsNotValidation Then
            'Screen Data Error
            MainForm.LogScreenProcResultError(result)
          End If
          MessageBoxHelper.ShowOK(result.UserErrorMessage)
        End If


        'Update any validation requirements
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation

        Return result.Success
      End With
    End Function

    ''' <summary>
    '''  Maps grid data to parameters
    ''' </summary>
    Function DeliveryItemCostGrid_Save() As Boolean

      Dim result As Framework.ProcResult

      With _cfg.Fields

        ' A grid with no pending edits returns its success state from the last save without
        ' calling the data layer.
        If Not .DeliveryItemCostGrid.IsDirty Then Return .DeliveryItemCostGrid.IsSuccess

        ' ErrorCount and SuccessCount are reset here and then counted up once per row sent below.
        .DeliveryItemCostGrid.ResetCounts()

        'Do Deletes if allowed ------------------------------------------------------------------
        If _cfg.IsDeleteAllowed Then
          ' Rows marked deleted are sent only when deletion is allowed. Because the save loop
          ' below skips deleted rows, such rows are neither deleted nor saved when deletion is not
          ' allowed.
          For Each deletedRow In From row As DataRow In .DeliveryItemCostGrid.Data Where row.Field(Of Boolean?)(Fields.DeliveryItemCostGrid_Columns.COLUMN_ISDELETED.ColumnName) Select row

            result = RENNONOR.DataLayer.DeliveryItemCost.Delete(deletedRow.Field(Of Integer?)(Silos.DeliveryItemCost.Fields.DELIVERYITEMCOSTID))

            If Not result.Success Then
              If result.IsNotValidation Then
                'Screen Data Error
                MainForm.LogScreenProcResultError(result)
              End If

              ' The failed row is flagged with the user message. It is then copied into ErrorData,
              ' which is created on the first failure as an empty clone of the grid's columns, so
              ' the next refresh can show it again.
              deletedRow.SetField(Fields.DeliveryItemCostGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage())
              deletedRow.SetField(Fields.DeliveryItemCostGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

              If .DeliveryItemCostGrid.ErrorData Is Nothing Then
                .DeliveryItemCostGrid.ErrorData = .DeliveryItemCostGrid.Data.Clone
              End If
              .DeliveryItemCostGrid.ErrorData.ImportRow(deletedRow)

              .DeliveryItemCostGrid.ErrorCount += 1
            Else
              .DeliveryItemCostGrid.SuccessCount += 1
            End If

          Next
        End If

        'Do Inserts / Updates ------------------------------------------------------------------
        For Each changedRow In From row As DataRow In .DeliveryItemCostGrid.Data Where row.Field(Of Boolean?)(Fields.DeliveryItemCostGrid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not row.Field(Of Boolean?)(Fields.DeliveryItemCostGrid_Columns.COLUMN_ISDELETED.ColumnName) Select row

          ' Every changed row that is not marked deleted is sent with its key. A row with no key
          ' is one the refresh treats as a new row.
          result = RENNONOR.DataLayer.DeliveryItemCost.Save(
            changedRow.Field(Of Integer?)(Silos.DeliveryItemCost.Fields.DELIVERYITEMCOSTID),
            changedRow.Field(Of Integer?)(Silos.DeliveryItemCost.Fields.DELIVERYMETHODID),
            changedRow.Field(Of Decimal?)(Silos.DeliveryItemCost.Fields.ITEMCOST),
            changedRow.Field(Of Integer?)(Silos.DeliveryItemCost.Fields.PRODUCTTYPEID)
          )

          If Not result.Success Then
            If result.IsNotValidation Then
              'Screen Data Error
              MainForm.LogScreenProcResultError(result)
            End If

            changedRow.SetField(Fields.DeliveryItemCostGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage())
            changedRow.SetField(Fields.DeliveryItemCostGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

            If .DeliveryItemCostGrid.ErrorData Is Nothing Then
              .DeliveryItemCostGrid.ErrorData = .DeliveryItemCostGrid.Data.Clone()
            End If
            .DeliveryItemCostGrid.ErrorData.ImportRow(changedRow)

            .DeliveryItemCostGrid.ErrorCount += 1
          Else
            .DeliveryItemCostGrid.SuccessCount += 1
          End If

        Next

      End With

      ' The grid's success state after this run is returned.
      Return _cfg.Fields.DeliveryItemCostGrid.IsSuccess

    End Function

    ''' <summary>
    '''  Maps grid data to parameters
    ''' </summary>
    Function DeliveryBandCostGrid_Save() As Boolean

      Dim result As Framework.ProcResult

      With _cfg.Fields

        ' Same flow as the item-cost save: skip if clean, reset counts, do the allowed deletes,
        ' then save the changed rows.
        If Not .DeliveryBandCostGrid.IsDirty Then Return .DeliveryBandCostGrid.IsSuccess

        .DeliveryBandCostGrid.ResetCounts()

        'Do Deletes if allowed ------------------------------------------------------------------
        If _cfg.IsDeleteAllowed Then
          For Each deletedRow In From row As DataRow In .DeliveryBandCostGrid.Data Where row.Field(Of Boolean?)(Fields.DeliveryBandCostGrid_Columns.COLUMN_ISDELETED.ColumnName) Select row

            result = RENNONOR.DataLayer.DeliveryBandCost.Delete(deletedRow.Field(Of Integer?)(Silos.DeliveryBandCost.Fields.DELIVERYBANDCOSTID))

            If Not result.Success Then
              If result.IsNotValidation Then
                'Screen Data Error
                MainForm.LogScreenProcResultError(result)
              End If

              ' Failed deletes are flagged and copied into ErrorData for the next refresh to merge
              ' back.
              deletedRow.SetField(Fields.DeliveryBandCostGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage())
              deletedRow.SetField(Fields.DeliveryBandCostGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

              If .DeliveryBandCostGrid.ErrorData Is Nothing Then
                .DeliveryBandCostGrid.ErrorData = .DeliveryBandCostGrid.Data.Clone
              End If
              .DeliveryBandCostGrid.ErrorData.ImportRow(deletedRow)

              .DeliveryBandCostGrid.ErrorCount += 1
            Else
              .DeliveryBandCostGrid.SuccessCount += 1
            End If

          Next
        End If

        'Do Inserts / Updates ------------------------------------------------------------------
        For Each changedRow In From row As DataRow In .DeliveryBandCostGrid.Data Where row.Field(Of Boolean?)(Fields.DeliveryBandCostGrid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not row.Field(Of Boolean?)(Fields.DeliveryBandCostGrid_Columns.COLUMN_ISDELETED.ColumnName) Select row

          ' The band cost value is passed first, following the data layer signature, which orders
          ' its parameters differently from the item-cost save.
          result = RENNONOR.DataLayer.DeliveryBandCost.Save(
            changedRow.Field(Of Decimal?)(Silos.DeliveryBandCost.Fields.BANDCOST),
            changedRow.Field(Of Integer?)(Silos.DeliveryBandCost.Fields.DELIVERYBANDCOSTID),
            changedRow.Field(Of Integer?)(Silos.DeliveryBandCost.Fields.DELIVERYMETHODID),
            changedRow.Field(Of Integer?)(Silos.DeliveryBandCost.Fields.MAXITEMQTY)
          )

          If Not result.Success Then
            If result.IsNotValidation Then
              'Screen Data Error
              MainForm.LogScreenProcResultError(result)
            End If

            ' Failed saves are flagged and copied into ErrorData in the same way as failed
            ' deletes.
            changedRow.SetField(Fields.DeliveryBandCostGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage())
            changedRow.SetField(Fields.DeliveryBandCostGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

            If .DeliveryBandCostGrid.ErrorData Is Nothing Then
              .DeliveryBandCostGrid.ErrorData = .DeliveryBandCostGrid.Data.Clone()
            End If
            .DeliveryBandCostGrid.ErrorData.ImportRow(changedRow)

            .DeliveryBandCostGrid.ErrorCount += 1
          Else
            .DeliveryBandCostGrid.SuccessCount += 1
          End If

        Next

      End With

      Return _cfg.Fields.DeliveryBandCostGrid.IsSuccess

    End Function

#End Region

    'Delete the row
#Region " Delete "

    ''' <summary>
    '''  Maps delete data to parameters
    ''' </summary>
    Function Delete() As Boolean
      ' Deletes the parent record by the current ID. On failure it logs non-validation errors,
      ' shows the user message and returns False.
      Dim result As Framework.ProcResult = RENNONOR.DataLayer.DeliveryMethod.Delete(_cfg.Fields.DeliveryMethodID)
      If result.Success Then
        Return True
      Else
        If result.IsNotValidation Then
          'Screen Data Error
          MainForm.LogScreenProcResultError(result)
        End If

        MessageBoxHelper.ShowOK(result.UserErrorMessage)
        Return False
      End If
    End Function

#End Region

  End Class

End Namespace
