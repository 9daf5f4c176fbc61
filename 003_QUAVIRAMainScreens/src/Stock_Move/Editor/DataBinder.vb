' Loads one current-stock row into the editor's fields and saves it as a stock move.
' RefreshControls clears the fields on the first refresh and calls LoadScreenData to put the row
' into SCREENDATA.CacheItem. It then copies the row's values into Configuration.Fields and fills
' the destination combo for the row's depot. Main_PreSave checks the quantity and shows any
' errors, and Main_Save runs the stock-move procedure with those same fields. IsDirty is cleared
' after each refresh and after each successful save.
Imports CloudStreet.WinForms.Extensions.Public
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Structures

Imports DataLayerHelper = QUAVIRA.Common.Helpers.RENNONOR.DataLayer
Imports WFSV = CloudStreet.WinForms.Settings.WFSV

Namespace Stock_Move.Editor
Public Class DataBinder

    ''' <summary>
    ''' Set False by the constructor, by RefreshControls and by a successful Main_Save; nothing in
    ''' this class sets it True.
    ''' </summary>
    Public Property IsDirty As Boolean = False
    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)

        _cfg = configuration
        IsDirty = False

    End Sub

    ''' <summary>
    ''' Puts the single current-stock row for Fields.CurrentStockID into SCREENDATA.CacheItem, or
    ''' sets it to Nothing when there is no ID. A failed fetch throws ScreenDataException, and a
    ''' successful fetch with zero or several rows throws it with the extra True flag, so the later
    ''' GetSingleValue calls can rely on exactly one row.
    ''' </summary>
    Private Sub LoadScreenData()

        With _cfg.Fields

            If .CurrentStockID.HasValue Then
                Dim screenCacheItem = DataLayer.Movement_CurrentStock_Editor.Get(.CurrentStockID)
                If Not screenCacheItem.Success Then
                    Throw New ScreenDataException(screenCacheItem)
                ElseIf Not screenCacheItem.IsSingleRow Then
                    Throw New ScreenDataException(screenCacheItem, True)
                End If
                SCREENDATA.CacheItem = screenCacheItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If

        End With

    End Sub

    ''' <summary>
    ''' Rebuilds the screen from data while events are suppressed, so the control changes made here
    ''' do not run change handlers.
    ''' </summary>
    Public Sub RefreshControls()

        With _cfg.Fields

            'Suppress events
            WFSV.IsSuppressEvents = True
            Try

            'Reset fields
            If Not _cfg.IsInitialised Then
                ' Fields are cleared and the ID is taken from the spawn parameters only while the
                ' configuration is not initialised; later refreshes keep the current
                ' CurrentStockID, such as the one Main_Save stores after a save.
                .ClientID = Nothing
                .CurrentStockID = Nothing
                .FromStockLocationID = Nothing
                .LocationID = Nothing
                .Notes = Nothing
                .ProductID = Nothing
                .StockTypeID = Nothing
                .LocationNameTextBox.Value = Nothing
                .ProductFullNameTextBox.Value = Nothing
                .StockLocationNameTextBox.Value = Nothing
                .StockQtyTextBox.Value = Nothing
                .ToStockLocationIDComboBox.SelectedValue = Nothing

                'Populate CurrentStockID from the spawn parameters
                .CurrentStockID = _cfg.SpawnParameters.CurrentStockID
            End If

            'Load screendata
            LoadScreenData()

            'Abort (Request received from DataBinder.LoadScreenData and screens specific DataBinder class)
            If _cfg.IsAbortAndClose Then
                ' Events are re-enabled before leaving, and the Finally block sets the same value
                ' again; IsDirty is not cleared on this path.
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            'Update field values
            If .CurrentStockID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Movement_CurrentStock_Editor.Fields.CLIENTID)
            ' Each value is read only when an ID exists, because CacheItem is Nothing otherwise;
            ' with no ID the fields keep the values cleared above, or their previous values on
            ' later refreshes.
            If .CurrentStockID.HasValue Then .FromStockLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Movement_CurrentStock_Editor.Fields.STOCKLOCATIONID)
            If .CurrentStockID.HasValue Then .LocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Movement_CurrentStock_Editor.Fields.LOCATIONID)
            If .CurrentStockID.HasValue Then .Notes = SCREENDATA.CacheItem.GetSingleValue(Of String)(Movement_CurrentStock_Editor.Fields.NOTES)
            If .CurrentStockID.HasValue Then .ProductID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Movement_CurrentStock_Editor.Fields.PRODUCTID)
            If .CurrentStockID.HasValue Then .StockTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Movement_CurrentStock_Editor.Fields.STOCKTYPEID)
            If .CurrentStockID.HasValue Then .LocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Movement_CurrentStock_Editor.Fields.LOCATIONNAME)
            If .CurrentStockID.HasValue Then .ProductFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Movement_CurrentStock_Editor.Fields.PRODUCTFULLNAME)
            If .CurrentStockID.HasValue Then .StockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Movement_CurrentStock_Editor.Fields.STOCKLOCATIONNAME)
            ' The row's quantity prefills the editable box, and Main_Save sends that box's value
            ' as the quantity to move.
            If .CurrentStockID.HasValue Then .StockQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Movement_CurrentStock_Editor.Fields.STOCKQTY)

            'Load combo
            'ToStockLocationIDComboBox
            If .LocationID.HasValue Then

                ' The destination choices depend on the depot. With a LocationID the combo is
                ' enabled and filled with the stock locations returned for that location (the
                ' first filter argument is Nothing), keyed by STOCKLOCATIONID and showing
                ' STOCKLOCATIONNAME; without one the combo is disabled.
                .ToStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                SCREENDATA.ToStockLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(Nothing, .LocationID)

                If Not SCREENDATA.ToStockLocationIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(SCREENDATA.ToStockLocationIDComboBox_CACHEITEM)
                Else
                    .ToStockLocationIDComboBox.Initialize(
                            SCREENDATA.ToStockLocationIDComboBox_CACHEITEM.Data,
                            QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID,
                            QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME
                        )
                End If

            Else

                .ToStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled

            End If

            Finally
            'Unsuppress events
            WFSV.IsSuppressEvents = False
            End Try

            'Clear dirty flag - control changes above should not trigger the dirty flag
            IsDirty = False

        End With

    End Sub

    Public Sub SetControlInitialValues()

    End Sub

    Public Function Main_PreSave() As Boolean

        With _cfg.Fields

            Dim errors As New List(Of String)

            ' A null quantity skips the check. A value such as -5 fails against MinValue 0 and
            ' adds "* Qty is less than the minimum value (0)", and all messages are shown together
            ' in one box.
            If .StockQtyTextBox.Value IsNot Nothing Then
                If .StockQtyTextBox.Value < .StockQtyTextBox.MinValue Then _
                    errors.Add(String.Format("* Qty is less than the minimum value ({0})", .StockQtyTextBox.MinValue))
            End If

            If errors.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors))
            End If

            Return (errors.Count = 0)
        End With
    End Function

    Public Function Main_Save() As Boolean

        With _cfg.Fields

            'Save
            Dim procResult = DataLayer.Movement_StockMove.Execute(
                    .ClientID,
                    .FromStockLocationID,
                    .Notes,
                    .ProductID,
                    .StockQtyTextBox.Value,
                    .StockTypeID,
                    .ToStockLocationIDComboBox.SelectedValue
                )

            ' On success the procedure's return value becomes CurrentStockID, which the next
            ' RefreshControls reloads. On failure the error is logged only when it is not a
            ' validation error, and the user sees the message in both cases.
            If procResult.Success Then
                .CurrentStockID = procResult.ReturnValue
                IsDirty = False
            Else
                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
            End If

            'Concurrency check
            _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

            ' HasRowVersionValidation above is copied whether or not the save succeeded.
            Return procResult.Success
        End With

    End Function


End Class
End Namespace
