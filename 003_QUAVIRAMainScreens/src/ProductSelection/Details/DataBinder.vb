' Moves one product-selection record and its child item rows between the data layer and the field
' controls held in the shared configuration. RefreshControls loads the header record through
' LoadScreenData into SCREENDATA.CacheItem and copies its columns into the controls. Refresh_Grid
' loads the combo list and the item rows, adds bookkeeping columns, and merges any rows left in
' Grid.ErrorData by an earlier Grid_Save. Main_PreSave, Main_Save and Grid_Save write the controls
' and grid rows back, and Delete removes the product identified by Fields.ProductID.
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Main.Screens.ProductSelection.Details.Fields
Namespace ProductSelection.Details
Public Class DataBinder

  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Cleared after each full refresh and after a successful Main_Save; nothing in this class sets
  ''' it to True.
  ''' </summary>
  Public Property IsDirty As Boolean = False


  Public Sub New(configuration As Configuration)

    _cfg = configuration

    IsDirty = False  ' Purely to avoid an analysis warning

  End Sub

  ''' <summary>
  ''' With no ProductID there is nothing to fetch, so the cache is cleared and RefreshControls falls
  ''' back to defaults. Otherwise the fetch must succeed and return exactly one row, or a
  ''' ScreenDataException is thrown; its second argument is True only for the wrong-row-count case.
  ''' </summary>
  Private Sub LoadScreenData()

    With _cfg.Fields

      If .ProductID Is Nothing Then

        SCREENDATA.CacheItem = Nothing

      Else

        Dim cacheItem = RENNONOR.DataLayer.ProductSelection.Get(Nothing, False, .ProductID, Nothing)

        If Not cacheItem.Success Then
          Throw New QUAVIRA.Common.Structures.ScreenDataException(cacheItem, False, False)

        ElseIf Not cacheItem.IsSingleRow Then
          Throw New QUAVIRA.Common.Structures.ScreenDataException(cacheItem, True, False)

        End If

        SCREENDATA.CacheItem = cacheItem

      End If

    End With

  End Sub

  ''' <summary>
  ''' On the first refresh, before the configuration is initialised, every control is cleared and
  ''' ProductID is taken from the spawn parameters. Later refreshes keep the current ProductID, so
  ''' after Main_Save stores a new key the same record is reloaded. Events stay suppressed while
  ''' controls are written, and the Finally restores them even if LoadScreenData throws.
  ''' </summary>
  Public Sub RefreshControls()

    With _cfg.Fields

      WFSV.IsSuppressEvents = True
      Try

      If Not _cfg.IsInitialised Then

        .ProductID = Nothing

        .IsActiveCheckBox.IsChecked = False

        .ItemCostPriceTextBox.Value = Nothing

        .LongTastingNoteTextBox.Value = Nothing

        .ProductNameTextBox.Value = Nothing

        .ShortTastingNoteTextBox.Value = Nothing

        .ProductID = _cfg.SpawnParameters.ProductID

      End If

      LoadScreenData()

      ' Returns before any control is filled, and IsDirty is left unchanged.
      If _cfg.IsAbortAndClose Then

        WFSV.IsSuppressEvents = False
        Exit Sub

      End If

      If .ProductID IsNot Nothing Then

        .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(
            QUAVIRA.Common.DAL.Silos.ProductSelection.Fields.ISACTIVE,
            True)

      End If

      ' A new record on its first load defaults to active; on later refreshes with no ProductID
      ' the checkbox keeps its current value.
      If .ProductID Is Nothing AndAlso
          Not _cfg.IsInitialised Then

        .IsActiveCheckBox.IsChecked = True

      End If

      If .ProductID IsNot Nothing Then

        .ItemCostPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(
            QUAVIRA.Common.DAL.Silos.ProductSelection.Fields.ITEMCOSTPRICE,
            True)

        .LongTastingNoteTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(
            QUAVIRA.Common.DAL.Silos.ProductSelection.Fields.LONGTASTINGNOTE,
            True)

        .ProductNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(
            QUAVIRA.Common.DAL.Silos.ProductSelection.Fields.PRODUCTNAME,
            True)

        .ShortTastingNoteTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(
            QUAVIRA.Common.DAL.Silos.ProductSelection.Fields.SHORTTASTINGNOTE,
            True)

      End If

      Finally
      WFSV.IsSuppressEvents = False
      End Try

      ' Set only after a refresh that was not aborted, so loading values into controls never
      ' leaves the screen marked as changed.
      IsDirty = False

    End With

  End Sub

  Public Sub SetControlInitialValues()
  End Sub

  ''' <summary>
  ''' The grid is shown only when the parent product exists; with no ProductID it is made invisible.
  ''' Item rows for the product get five extra columns with defaults (valid, not deleted, unchanged,
  ''' no error, empty text), which Grid_Save reads to decide what to delete or save.
  ''' </summary>
  Public Sub Refresh_Grid()

    With _cfg.Fields

      RefreshGridCombos_Grid()

      If .ProductID IsNot Nothing Then

        RefreshGridCombos_Grid()

        Grid_DATA.CacheItem = RENNONOR.DataLayer.ProductSelectionItem.Get(.ProductID)

        If Not Grid_DATA.CacheItem.Success Then
          Throw New QUAVIRA.Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)

        End If

        .Grid.ControlPermissions.RuntimePermissionType =
            CloudStreet.WinForms.Security.PermissionType.Editable

        Dim grid_DT = Grid_DATA.CacheItem.Data

        With grid_DT.Columns
          .Add(New DataColumn(Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {
               .DefaultValue = True})
          .Add(New DataColumn(Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {
               .DefaultValue = False})
          .Add(New DataColumn(Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {
               .DefaultValue = False})
          .Add(New DataColumn(Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {
               .DefaultValue = False})
          .Add(New DataColumn(Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {
               .DefaultValue = ""})
        End With

        ' ErrorData holds rows that a previous Grid_Save rejected. Each error row is matched to
        ' the reloaded rows by ProductID: a match is overwritten with the error row, so the
        ' pending edit and its error text reappear; a row with no ProductID is inserted at the
        ' top; a ProductID missing from the reload is listed in a message instead.
        If .Grid.ErrorData IsNot Nothing Then

          ' Get the ChildTable primary key

          Dim gridKeyList As New List(Of String)

          For Each errorRow As DataRow In .Grid.ErrorData.Rows

            Dim ProductID = errorRow.Field(Of Integer?)(Grid_Columns.ProductID.ColumnName)

            If ProductID IsNot Nothing Then
              Dim matchProductIDRows = From row As DataRow In grid_DT.Rows
                                       Where row.Field(Of Integer?)(Grid_Columns.ProductID.ColumnName) = ProductID
                                       Select row

              If Not matchProductIDRows.Any() Then
                Dim errorText = errorRow.Field(Of String)(Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                ' Keeps only the part of the error text from its first asterisk onward.
                gridKeyList.Add(
                   $"{Grid_Columns.ProductID.ColumnName}: {ProductID}{vbCrLf}{errorText.Substring(errorText.IndexOf("*")) & vbCrLf}")
              Else
                ' The whole ItemArray is copied, so this depends on ErrorData having the grid
                ' table's column layout, which Grid_Save gets by cloning Grid.Data.
                grid_DT.Rows(grid_DT.Rows.IndexOf(matchProductIDRows(0))).ItemArray = errorRow.ItemArray
              End If
            Else
              Dim newClone = grid_DT.NewRow()
              newClone.ItemArray = errorRow.ItemArray

              grid_DT.Rows.InsertAt(newClone, 0)
            End If
          Next

          If gridKeyList.Count > 0 Then
            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, gridKeyList.ToArray)}", False)

          End If

          ' Example: 3 error rows with 1 unmatched gives 3 > 1, so the error button stays visible
          ' as read-only; if all 3 were unmatched it becomes invisible.
          If .Grid.ErrorData.Rows.Count > gridKeyList.Count() Then
            Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          Else
            Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Invisible
          End If

          ' Marking the grid dirty makes the next Grid_Save resubmit the restored rows; insertion
          ' is blocked while errors are on show.
          .Grid.IsInsertable = False
          .Grid.IsDirty = True

        Else

          Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Invisible
          .Grid.IsInsertable = True
          .Grid.IsDirty = False
        End If

        ' Cleared so the same errors are merged only once; Grid_Save builds a fresh table on its
        ' next failure.
        .Grid.ErrorData = Nothing
        .Grid.RefreshGrid(grid_DT, Nothing)

        .Grid.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable

      Else

        .Grid.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Invisible

      End If

      .Grid.ControlPermissions.ApplyPermissionType()

    End With

  End Sub


  ''' <summary>
  ''' Loads the product list with isActive:=False and binds it as the combo data of the ProductID
  ''' column; a failed load throws before anything is bound.
  ''' </summary>
  Private Sub RefreshGridCombos_Grid()

    With _cfg.Fields

      Grid_DATA.ProductID_CACHEITEM = RENNONOR.DataLayer.Product_SimpleList.Get(
          isActive:=False)

      If Not Grid_DATA.ProductID_CACHEITEM.Success Then
        Throw New QUAVIRA.Common.Structures.ScreenDataException(Grid_DATA.ProductID_CACHEITEM)

      End If

      .Grid.SetComboData(Grid_Columns.ProductID, Grid_DATA.ProductID_CACHEITEM?.Data)

    End With

  End Sub


  ''' <summary>
  ''' Any messages collected in errorList are shown together, one per line, and the function returns
  ''' True only when the list is empty.
  ''' </summary>
  Public Function Main_PreSave() As Boolean

    ' Note: returns TRUE if no error/validation

    With _cfg.Fields

      Dim errorList As New List(Of String)

      ' If we found any errors display and return false 

      If errorList.Count > 0 Then

        MessageBoxHelper.ShowOK(
            String.Join(vbCrLf, errorList), False)

      End If

      Return errorList.Count = 0

    End With

  End Function

  ''' <summary>
  ''' On success the returned key replaces ProductID, so a newly created product keeps its ID for
  ''' later refreshes and grid saves, and IsDirty is cleared. On failure only non-validation errors
  ''' are logged, while the user always sees the message. HasRowVersionValidation is copied whatever
  ''' the outcome.
  ''' </summary>
  Public Function Main_Save() As Boolean

    With _cfg.Fields

      Dim result = RENNONOR.DataLayer.ProductSelection.Save(
          .IsActiveCheckBox.IsChecked.Value,
          .LongTastingNoteTextBox.Value,
          .ProductID,
          .ProductNameTextBox.Value,
          .ShortTastingNoteTextBox.Value)

      If result.Success Then

        .ProductID = result.ReturnValue
        IsDirty = False

      Else

        If result.IsNotValidation Then MainForm.LogScreenProcResultError(
           result, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ProductSelection\ProductSelection.Details\DataBinder.vb", "Main_Save")

        MessageBoxHelper.ShowOK(
            result.UserErrorMessage(Nothing, Nothing), False)

      End If

      _cfg.HasRowVersionValidation = result.HasRowVersionValidation

      Return result.Success

    End With

  End Function

  ''' <summary>
  ''' Does nothing unless the grid is dirty. Deletions run first, then saves; each failure writes
  ''' the error text and flag onto the row and imports it into ErrorData, cloned from the grid's
  ''' schema on the first failure, for Refresh_Grid to merge back.
  ''' </summary>
  Public Function Grid_Save() As Boolean

    With _cfg.Fields

      If .Grid.IsDirty Then

        .Grid.ResetCounts()

        For Each deletedRow In
          (From row As DataRow In .Grid.Data
           Where row.Field(Of Boolean?)(Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault
           Select row)

          Dim result = RENNONOR.DataLayer.ProductSelectionItem.Delete(
              deletedRow.Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.ProductSelectionItem.Fields.PARENTPRODUCTID),
              deletedRow.Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.ProductSelectionItem.Fields.PRODUCTID))

          If Not result.Success Then

            If result.IsNotValidation Then MainForm.LogScreenProcResultError(
               result, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ProductSelection\ProductSelection.Details\DataBinder.vb", "Grid_Save")

            deletedRow.SetField(Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
            deletedRow.SetField(Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
            If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone()
            .Grid.ErrorData.ImportRow(deletedRow)

            .Grid.ErrorCount += 1
          Else
            .Grid.SuccessCount += 1
          End If
        Next


        ' Rows with a null change or delete flag are skipped, and rows flagged deleted were
        ' handled above, so no row is both deleted and saved.
        For Each changedRow In
          (From row As DataRow In .Grid.Data
           Where row.Field(Of Boolean?)(Grid_Columns.COLUMN_HASCHANGED.ColumnName) IsNot Nothing AndAlso
             row.Field(Of Boolean?)(Grid_Columns.COLUMN_ISDELETED.ColumnName) IsNot Nothing AndAlso
             row.Field(Of Boolean?)(Grid_Columns.COLUMN_HASCHANGED.ColumnName).GetValueOrDefault = True AndAlso
             Not row.Field(Of Boolean?)(Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault
           Select row)

          Dim result = RENNONOR.DataLayer.ProductSelectionItem.Save(
              changedRow.Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.ProductSelectionItem.Fields.PARENTPRODUCTID),
              changedRow.Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.ProductSelectionItem.Fields.PRODUCTID),
              changedRow.Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.ProductSelectionItem.Fields.QUANTITY))

          If Not result.Success Then

            If result.IsNotValidation Then MainForm.LogScreenProcResultError(
               result, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ProductSelection\ProductSelection.Details\DataBinder.vb", "Grid_Save")

            changedRow.SetField(Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
            changedRow.SetField(Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
            If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone()
            .Grid.ErrorData.ImportRow(changedRow)
            .Grid.ErrorCount += 1

          Else
            .Grid.SuccessCount += 1
          End If

        Next

      End If

      ' Also reached when the grid is not dirty, with the counts left as they were.
      Return .Grid.IsSuccess

    End With

  End Function

  ''' <summary>
  ''' Removes the product by Fields.ProductID; a failure logs non-validation errors, shows the user
  ''' message and returns False.
  ''' </summary>
  Public Function Delete() As Boolean

    Dim result = RENNONOR.DataLayer.Product.Delete(_cfg.Fields.ProductID)

    If result.Success Then

      Return True

    Else

      If result.IsNotValidation Then MainForm.LogScreenProcResultError(
               result, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ProductSelection\ProductSelection.Details\DataBinder.vb", "Delete")


      MessageBoxHelper.ShowOK(
          result.UserErrorMessage(Nothing, Nothing), False)

      Return False

    End If

  End Function


End Class
End Namespace
