' Loads one current-stock row into the Stock Correction editor's fields and saves a correction
' from them. RefreshControls resets the fields on first use and takes CurrentStockID from the
' spawn parameters. LoadScreenData then fetches that row into the shared SCREENDATA.CacheItem, and
' the display values are read from there. Main_PreSave checks the corrected quantity before
' Main_Save sends it to the data layer. All state lives in the Configuration's fields and the
' SCREENDATA module, so a refresh must run before a save has product and location IDs to send.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Helpers

Namespace Stock_Correction.Editor

    Public Class DataBinder
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Set False at construction, after each completed refresh and after a successful save;
        ''' nothing in this class sets it True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' Stores the row for CurrentStockID in SCREENDATA.CacheItem, or clears the cache when
        ''' there is no ID. A failed fetch or a result that is not a single row throws
        ''' ScreenDataException with different flags, and the previous CacheItem stays in place.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .CurrentStockID.HasValue Then
                    Dim ci As CacheItem = RENNONOR.DataLayer.Movement_CurrentStock_Editor.Get(.CurrentStockID)
                    If Not ci.Success Then
                        Throw New ScreenDataException(ci, False, False)
                    End If
                    'check data return valid
                    If Not ci.IsSingleRow Then
                        Throw New ScreenDataException(ci, True, False)
                    End If
                    SCREENDATA.CacheItem = ci
                Else
                    SCREENDATA.CacheItem = Nothing
                End If

            End With
        End Sub

        Public Sub RefreshControls()
            ' Controls on the screen could be disabled and/or reset depending on field values
            With _cfg.Fields
                'default any data dependent control values
                CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
                ' The Finally restores event handling whether the body completes, exits early or
                ' throws; an exception from LoadScreenData propagates with IsDirty unchanged.
                Try
                ' On the first refresh every ID and text box is cleared before CurrentStockID is
                ' copied, because LoadScreenData reads that ID. Later refreshes keep the user's
                ' Corrected Qty and Notes entries.
                If Not _cfg.IsInitialised Then
                    .CurrentStockID = Nothing
                    .ProductID = Nothing
                    .StockLocationID = Nothing
                    .MovementTypeID = Nothing
                    .LocationNameTextBox.Value = Nothing
                    .ProductFullNameTextBox.Value = Nothing
                    .StockLocationNameTextBox.Value = Nothing
                    .StockQtyTextBox.Value = Nothing
                    .ActualQtyTextBox.Value = Nothing
                    .NotesTextBox.Value = Nothing
                    'get the currentstockid (need currentstockid set first)
                    .CurrentStockID = _cfg.SpawnParameters.CurrentStockID
                End If

                LoadScreenData()

                ' On abort the remaining fields are left as they are, and IsDirty is not reset on
                ' this path.
                If _cfg.IsAbortAndClose Then
                    CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                'get the product
                If .CurrentStockID IsNot Nothing Then
                    ' Each lookup reads one column from the cached row and runs only when
                    ' CurrentStockID has a value, since CacheItem is Nothing otherwise. After a
                    ' save, CurrentStockID holds the returned value, so a refresh of an
                    ' initialised screen reloads that row.
                    .ProductID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.PRODUCTID, True)
                End If

                If .CurrentStockID IsNot Nothing Then
                    .StockLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.STOCKLOCATIONID, True)
                End If

                ' MovementTypeID becomes 5 only on an uninitialised configuration, with or without
                ' a stock row; after that the existing value is kept.
                If .CurrentStockID IsNot Nothing Then
                    'only if not already set
                    If Not _cfg.IsInitialised Then
                        .MovementTypeID = 5
                    End If
                End If

                If .CurrentStockID Is Nothing Then
                    'only if not already set
                    If Not _cfg.IsInitialised Then
                        .MovementTypeID = 5
                    End If
                End If


                If .CurrentStockID IsNot Nothing Then
                    .LocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.LOCATIONNAME, True)
                End If

                If .CurrentStockID IsNot Nothing Then
                    .ProductFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.PRODUCTFULLNAME, True)
                End If

                If .CurrentStockID IsNot Nothing Then
                    .StockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.STOCKLOCATIONNAME, True)
                End If

                If .CurrentStockID IsNot Nothing Then
                    .StockQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.STOCKQTY, True)
                End If

                Finally
                CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
                End Try
                IsDirty = False
            End With
        End Sub

        Public Sub SetControlInitialValues()
            'controls set to default values the first time a screen is opened, to save the user inputting info that is usually constant
        End Sub

        ''' <summary>
        ''' When a check fails, shows every message in one dialog, one per line, and returns False.
        ''' With MinValue 0 from Fields, an entry of -3 adds "* Corrected Qty is less than the
        ''' minimum value (0)", while an empty entry skips the check.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim validationList As New List(Of String)

                If .ActualQtyTextBox.Value IsNot Nothing AndAlso .ActualQtyTextBox.Value < .ActualQtyTextBox.MinValue Then validationList.Add($"* Corrected Qty is less than the minimum value ({.ActualQtyTextBox.MinValue})")

                If validationList.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationList), False)
                End If
                Return validationList.Count = 0
            End With
        End Function

        ''' <summary>
        ''' On success the returned value becomes CurrentStockID and IsDirty is cleared. On failure
        ''' only non-validation results are logged, but the user always sees the error message.
        ''' HasRowVersionValidation is copied from the result in both cases.
        ''' </summary>
        Public Function Main_Save() As Boolean
            With _cfg.Fields

                Dim p As ProcResult = RENNONOR.DataLayer.Movement_StockCorrection.Execute(.ActualQtyTextBox.Value, .MovementTypeID, .NotesTextBox.Value, .ProductID, .StockLocationID)
                If p.Success Then
                    .CurrentStockID = p.ReturnValue
                    IsDirty = False
                Else
                    If p.IsNotValidation Then MainForm.LogScreenProcResultError(p, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_Correction\Stock_Correction.Editor\DataBinder.vb", "Main_Save")
                    MessageBoxHelper.ShowOK(p.UserErrorMessage(Nothing, Nothing), False)
                End If
                _cfg.HasRowVersionValidation = p.HasRowVersionValidation

                Return p.Success
            End With
        End Function
    End Class

End Namespace
