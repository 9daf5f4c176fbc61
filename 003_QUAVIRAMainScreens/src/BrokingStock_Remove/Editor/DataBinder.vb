' Moves one current-stock row between the data layer and the editor's controls, then submits a
' stock-scrap movement. RefreshControls clears the fields on first load and takes the ID from the
' spawn parameters. It then calls LoadScreenData to cache the row in SCREENDATA and copies its
' columns into Fields while events are suppressed. Main_PreSave validates the quantity before
' Main_Save sends the keys, notes and quantity to Movement_StockScrap. IsDirty is reset after a
' load and after a successful save.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace BrokingStock_Remove.Editor
  Public Class DataBinder
    Private ReadOnly _cfg As Configuration
    Public Property IsDirty() As Boolean = False
    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub
    ''' <summary>
    ''' Caches the row for the current ID in SCREENDATA. A failed read, or any result other than
    ''' exactly one row, throws ScreenDataException, and having no ID clears the cache.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields
        If .CurrentStockID.HasValue Then
          Dim currentstockItem As CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock_Editor.Get(.CurrentStockID)
          If Not currentstockItem.Success Then
            Throw New QUAVIRA.Common.Structures.ScreenDataException(currentstockItem, False, False)
          ElseIf Not currentstockItem.IsSingleRow Then
            Throw New QUAVIRA.Common.Structures.ScreenDataException(currentstockItem, True, False)
          Else
            SCREENDATA.CacheItem = currentstockItem
          End If
        Else
          SCREENDATA.CacheItem = Nothing
        End If
      End With
    End Sub
    Public Sub RefreshControls()
      With _cfg.Fields
        ' Events are suppressed while values are written from code so change handlers do not fire.
        ' The Finally block restores the flag even if loading throws.
        WFSV.IsSuppressEvents = True
        Try

        ' All keys and text boxes are cleared, and the ID taken from the spawn parameters, only
        ' before initialisation. Later refreshes reload the ID already held.
        If Not _cfg.IsInitialised Then
          .ClientID = Nothing
          .CurrentStockID = Nothing
          .ProductID = Nothing
          .StockLocationID = Nothing
          .StockTypeID = Nothing
          .ClientNameTextBox.Value = Nothing
          .LocationNameTextBox.Value = Nothing
          .NotesTextBox.Value = Nothing
          .ProductFullNameTextBox.Value = Nothing
          .StockLocationNameTextBox.Value = Nothing
          .StockQtyTextBox.Value = Nothing

          .CurrentStockID = _cfg.SpawnParameters.CurrentStockID
        End If

        LoadScreenData()

        ' Exiting here still runs the Finally block but skips the IsDirty reset at the end.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        ' Each column is read only when an ID exists, because SCREENDATA.CacheItem is Nothing
        ' otherwise. With no ID the fields keep their current values.
        If .CurrentStockID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Integer))(QUAVIRA.Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.CLIENTID, True)
        If .CurrentStockID IsNot Nothing Then .ProductID = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Integer))(QUAVIRA.Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.PRODUCTID, True)
        If .CurrentStockID IsNot Nothing Then .StockLocationID = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Integer))(QUAVIRA.Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.STOCKLOCATIONID, True)
        If .CurrentStockID IsNot Nothing Then .StockTypeID = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Integer))(QUAVIRA.Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.STOCKTYPEID, True)
        If .CurrentStockID IsNot Nothing Then .ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.CLIENTNAME, True)
        If .CurrentStockID IsNot Nothing Then .LocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.LOCATIONNAME, True)
        If .CurrentStockID IsNot Nothing Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.NOTES, True)
        If .CurrentStockID IsNot Nothing Then .ProductFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.PRODUCTFULLNAME, True)
        If .CurrentStockID IsNot Nothing Then .StockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.STOCKLOCATIONNAME, True)
        If .CurrentStockID IsNot Nothing Then .StockQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Decimal))(QUAVIRA.Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.STOCKQTY, True)

        Finally
        WFSV.IsSuppressEvents = False
        End Try
        IsDirty = False
      End With
    End Sub
    Public Sub SetControlInitialValues()
      With _cfg.Fields
      End With
    End Sub
    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        Dim errors As New List(Of String)
        ' A blank quantity passes this check. With MinValue 0 from Fields, a quantity of -5 adds
        ' "* Qty is less than the minimum value (0)".
        If .StockQtyTextBox.Value IsNot Nothing AndAlso .StockQtyTextBox.Value < .StockQtyTextBox.MinValue Then errors.Add(String.Format("* Qty is less than the minimum value ({0})", .StockQtyTextBox.MinValue))
        ' All messages appear in one box, one per line, and any message makes the function return
        ' False.
        If errors.Count > 0 Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)
        Return errors.Count = 0
      End With
    End Function
    Public Function Main_Save() As Boolean
      With _cfg.Fields

        Dim result As ProcResult
        ' The keys come from the loaded row, while the notes and quantity come from the edited
        ' controls.
        result = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_StockScrap.Execute(.ClientID, .NotesTextBox.Value, .ProductID, .StockLocationID, .StockQtyTextBox.Value, .StockTypeID)

        If result.Success Then
          ' On success the procedure's return value replaces CurrentStockID, so a following
          ' RefreshControls loads the row by that ID.
          .CurrentStockID = result.ReturnValue
          IsDirty = False
        Else
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\BrokingStock_Remove\BrokingStock_Remove.Editor\DataBinder.vb", "Main_Save")
          ' Both validation and other failures show the user message, but only non-validation
          ' failures are logged.
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
        End If

        ' The row-version flag is copied to the configuration whether or not the save succeeded.
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation
        Return result.Success

      End With
    End Function
  End Class
End Namespace
