' Moves data between the stock-add editor's controls and the data layer. RefreshControls runs with
' WFSV events suppressed: on the first load it resets the fields, then it fills the location,
' product and stock-location combo boxes from RENNONOR.DataLayer lookups kept in SCREENDATA. Each
' value comes from SCREENDATA.CacheItem when CurrentStockID is set, or from the spawn parameters
' on the first load. Main_PreSave checks the quantity, and Main_Save runs the stock-add call and
' stores its return value as CurrentStockID.
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace Stock_Add.Editor
  Public Class DataBinder

    Private ReadOnly _cfg As QUAVIRA.Main.Screens.Stock_Add.Editor.Configuration
    ''' <summary>
    ''' Configuration.Refresh reads this to decide whether to reload; it is cleared after a full
    ''' refresh and after a successful save.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

    Private Sub LoadScreenData()
    End Sub

    Public Sub RefreshControls()
      ' The Finally block lifts event suppression even when a failed lookup throws out to
      ' Configuration.Refresh.
      Try
      With _cfg.Fields
        WFSV.IsSuppressEvents = True

        ' The fields are wiped only before the first show, so later refreshes keep what the user
        ' entered.
        If Not _cfg.IsInitialised Then
          .ClientID = Nothing
          .CurrentStockID = Nothing
          .StockTypeID = Nothing
          .LocationIDComboBox.SelectedValue = Nothing
          .ProductIDComboBox.SelectedValue = Nothing
          .StockQtyTextBox.Value = Nothing
          .NotesTextBox.Value = Nothing
          .StockLocationIDComboBox.SelectedValue = Nothing
        End If
      End With

      LoadScreenData()

      If _cfg.IsAbortAndClose Then
        WFSV.IsSuppressEvents = False
        Return
      End If

      With _cfg.Fields
        ' With a stock ID, client and stock type come from the cached row. On a first load without
        ' one, ClientID is cleared and StockTypeID becomes 1. An initialised screen without a
        ' stock ID keeps the values it already has.
        If .CurrentStockID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.CLIENTID)
        If .CurrentStockID Is Nothing AndAlso Not _cfg.IsInitialised Then .ClientID = Nothing
        If .CurrentStockID IsNot Nothing Then .StockTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.STOCKTYPEID)
        If .CurrentStockID Is Nothing AndAlso Not _cfg.IsInitialised Then .StockTypeID = 1

        ' LocationIDComboBox Initialisation
        SCREENDATA.LocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(.CurrentStockID Is Nothing, False, True, True, False, True, False, False)
        ' A failed lookup becomes a ScreenDataException, which Configuration turns into an abort.
        If SCREENDATA.LocationIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.LocationIDComboBox_CACHEITEM)
        .LocationIDComboBox.Initialize(SCREENDATA.LocationIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONID, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONNAME)
        If .CurrentStockID IsNot Nothing Then .LocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.LOCATIONID)
        ' On the first load of a new entry, the spawn parameters supply the default; product and
        ' stock location below follow the same pattern.
        If .CurrentStockID Is Nothing AndAlso Not _cfg.IsInitialised Then .LocationIDComboBox.SelectedValue = _cfg.SpawnParameters.LocationID

        ' ProductIDComboBox Initialisation
        SCREENDATA.ProductIDComboBox_CACHEITEM = RENNONOR.DataLayer.Product_SimpleList.Get(.CurrentStockID Is Nothing, True, Nothing, Nothing)
        If SCREENDATA.ProductIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.ProductIDComboBox_CACHEITEM)
        .ProductIDComboBox.Initialize(SCREENDATA.ProductIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Product_SimpleList.Fields.PRODUCTID, QUAVIRA.Common.DAL.Silos.Product_SimpleList.Fields.PRODUCTFULLNAME)
        If .CurrentStockID IsNot Nothing Then .ProductIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.PRODUCTID)
        If .CurrentStockID Is Nothing AndAlso Not _cfg.IsInitialised Then .ProductIDComboBox.SelectedValue = _cfg.SpawnParameters.ProductID

        ' StockQtyTextBox Initialisation
        If .CurrentStockID IsNot Nothing Then .StockQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.STOCKQTY)

        ' StockLocationIDComboBox Initialisation
        If .LocationIDComboBox.SelectedValue IsNot Nothing Then
          ' The stock-location list depends on the chosen location. With a location selected, the
          ' combo is made active and reloaded with that location's stock locations; with none, it
          ' is made inactive and its list is left as it was.
          .StockLocationIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Active
          SCREENDATA.StockLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(Nothing, .LocationIDComboBox.SelectedValue)
          If SCREENDATA.StockLocationIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.StockLocationIDComboBox_CACHEITEM)
          .StockLocationIDComboBox.Initialize(SCREENDATA.StockLocationIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)
        Else
          .StockLocationIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Inactive
        End If
        If .CurrentStockID IsNot Nothing Then .StockLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.STOCKLOCATIONID)
        If .CurrentStockID Is Nothing AndAlso Not _cfg.IsInitialised Then .StockLocationIDComboBox.SelectedValue = _cfg.SpawnParameters.StockLocationID

      WFSV.IsSuppressEvents = False
      ' The assignments above are not user edits, so the binder counts as clean after a reload.
      IsDirty = False
      End With
      Finally
        WFSV.IsSuppressEvents = False
      End Try
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        Dim validationErrors As New List(Of String)

        ' An empty quantity passes, while a value below MinValue adds a message. For example, with
        ' MinValue 0 and a Qty of -5 the text is "* Actual Qty is less than the minimum value
        ' (0)".
        If .StockQtyTextBox.Value IsNot Nothing AndAlso .StockQtyTextBox.Value < .StockQtyTextBox.MinValue Then
          validationErrors.Add($"* Actual {"Qty"} is less than the minimum value ({.StockQtyTextBox.MinValue})")
        End If

        If validationErrors.Count > 0 Then
          ' All messages are shown together, one per line, and the method returns True only when
          ' there were none.
          MessageBoxHelper.ShowOK(String.Join(vbNewLine, validationErrors))
        End If

        Return (validationErrors.Count = 0)
      End With
    End Function

    Public Function Main_Save() As Boolean
      Dim result As QUAVIRA.Common.DAL.Framework.ProcResult

      With _cfg.Fields
        result = RENNONOR.DataLayer.Movement_StockAdd.Execute(.ClientID, .NotesTextBox.Value, .ProductIDComboBox.SelectedValue, .StockLocationIDComboBox.SelectedValue, .StockQtyTextBox.Value, .StockTypeID)

      If result.Success Then
        .CurrentStockID = result.ReturnValue
        IsDirty = False
      Else
        ' Every failure shows the user message, but only failures that are not validation errors
        ' are logged.
        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
        MessageBoxHelper.ShowOK(result.UserErrorMessage)
      End If

      _cfg.HasRowVersionValidation = result.HasRowVersionValidation
      End With

      Return result.Success
    End Function
  End Class
End Namespace
