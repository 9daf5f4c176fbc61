' Moves stock target data between the data layer and the editor's controls, and shares the
' SCREENDATA cache items that Configuration.ShowScreen clears. RefreshControls loads the record
' through LoadScreenData when a StockTargetID is set, then fills the location, product and stock
' location lists. It fills the controls either from the loaded record or, for a new record on
' first load, from the spawn parameters. Main_PreSave checks quantity minimums, Main_Save writes
' the fields and keeps the returned ID, and Delete removes the record. Both report failures in a
' message box. IsDirty is cleared after a completed refresh and after a successful save.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Extensions
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Extensions
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings

Namespace StockTarget.Editor

    Public Class DataBinder

        ''' <summary>
        ''' Configuration.Refresh reads this to decide whether to reload the controls. Within this
        ''' class it is only ever reset to False.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Private ReadOnly _cfg As Configuration

        Public Sub New(configuration As Configuration)

            _cfg = configuration
            IsDirty = False

        End Sub

        ''' <summary>
        ''' With an ID, the fetch must succeed and return exactly one row, or a ScreenDataException
        ''' is thrown; the second constructor flag is True only for the wrong row count. The
        ''' exception is handled by Configuration's abort logic. Without an ID, the cached record is
        ''' cleared so a new entry reads nothing stale.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields

                If .StockTargetID.HasValue Then

                    Dim cacheItem As CacheItem = RENNONOR.DataLayer.StockTarget.Get(.StockTargetID)
                    If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem, False, False)
                    If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True, False)

                    SCREENDATA.CacheItem = cacheItem

                Else

                    SCREENDATA.CacheItem = Nothing

                End If

            End With

        End Sub

        Public Sub RefreshControls()

            With _cfg.Fields

                ' The flag is raised before the Try and lowered in Finally, so an exception from
                ' any data fetch still releases it.
                WFSV.IsSuppressEvents = True
                Try

                ' On the first load everything is blanked and the ID comes from the spawn
                ' parameters. Later refreshes keep the current ID, including one that Main_Save
                ' has just returned, so they reload that record.
                If _cfg.IsInitialised = False Then
                    .PrevDefaultStockLocationID = Nothing
                    .RowVersionID = Nothing
                    .StockTargetID = Nothing
                    .IsMoveStock = False
                    .DaysSinceLastSaleTextBox.Value = Nothing
                    .Last90DaySalesQtyTextBox.Value = Nothing
                    .LocationIDComboBox.SelectedValue = Nothing
                    .MaxQtyTextBox.Value = Nothing
                    .MinQtyTextBox.Value = Nothing
                    .ProductIDComboBox.SelectedValue = Nothing
                    .SalesDaysTextBox.Value = Nothing
                    .StockQtyTextBox.Value = Nothing
                    .DefaultStockLocationIDComboBox.SelectedValue = Nothing
                    .StockTargetID = _cfg.SpawnParameters.StockTargetID
                End If

                LoadScreenData()
                ' An early exit here also skips the IsDirty reset at the end.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' Every GetSingleValue read is guarded by a non-null ID, because CacheItem is
                ' Nothing for a new record.
                If .StockTargetID IsNot Nothing Then _
                .PrevDefaultStockLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?) _
                    (Silos.StockTarget.Fields.DEFAULTSTOCKLOCATIONID, True)
                ' RowVersionID is sent back in Main_Save together with the record's other values.
                If .StockTargetID IsNot Nothing Then _
                .RowVersionID = SCREENDATA.CacheItem.GetSingleValue(Of Int64?) _
                    (Silos.StockTarget.Fields.ROWVERSIONID, True)
                ' Both branches reset IsMoveStock only while not yet initialised. On later
                ' refreshes it keeps its current value whether or not an ID exists.
                If .StockTargetID IsNot Nothing AndAlso _cfg.IsInitialised = False Then _
                .IsMoveStock = False
                If .StockTargetID Is Nothing AndAlso _cfg.IsInitialised = False Then _
                .IsMoveStock = False
                If .StockTargetID IsNot Nothing Then
                    .DaysSinceLastSaleTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?) _
                        (Silos.StockTarget.Fields.DAYSSINCELASTSALE, True)
                End If
                If .StockTargetID IsNot Nothing Then
                    .Last90DaySalesQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?) _
                        (Silos.StockTarget.Fields.LAST90DAYSALESQTY, True)
                End If

                ' The lookup list is fetched on every refresh. Its first argument is True only
                ' when no StockTargetID is set.
                SCREENDATA.LocationIDComboBox_CACHEITEM = _
                    RENNONOR.DataLayer.Location_SimpleList.Get(.StockTargetID Is Nothing, False, True, True, False, True, False, False)
                If Not SCREENDATA.LocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.LocationIDComboBox_CACHEITEM, False, False)
                .LocationIDComboBox.Initialize(SCREENDATA.LocationIDComboBox_CACHEITEM.Data, _
                                                                                           Silos.Location_SimpleList.Fields.LOCATIONID, Silos.Location_SimpleList.Fields.LOCATIONNAME)
                ' An existing record selects its stored location. A new record takes the spawn
                ' LocationID only on the first load, and on later refreshes neither assignment
                ' runs.
                If .StockTargetID IsNot Nothing Then .LocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.StockTarget.Fields.LOCATIONID, True)
                If .StockTargetID Is Nothing AndAlso _cfg.IsInitialised = False Then
                    .LocationIDComboBox.SelectedValue = _cfg.SpawnParameters.LocationID
                End If

                If .StockTargetID IsNot Nothing Then
                    .MaxQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.StockTarget.Fields.MAXQTY, True)
                End If
                If .StockTargetID IsNot Nothing Then
                    .MinQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.StockTarget.Fields.MINQTY, True)
                End If

                SCREENDATA.ProductIDComboBox_CACHEITEM = _
                    RENNONOR.DataLayer.Product_SimpleList.Get(.StockTargetID Is Nothing, True, Nothing, Nothing)
                If Not SCREENDATA.ProductIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ProductIDComboBox_CACHEITEM, False, False)
                .ProductIDComboBox.Initialize(SCREENDATA.ProductIDComboBox_CACHEITEM.Data, _
                                                                                           Silos.Product_SimpleList.Fields.PRODUCTID, Silos.Product_SimpleList.Fields.PRODUCTFULLNAME)
                If .StockTargetID IsNot Nothing Then .ProductIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.StockTarget.Fields.PRODUCTID, True)
                If .StockTargetID Is Nothing AndAlso _cfg.IsInitialised = False Then
                    .ProductIDComboBox.SelectedValue = _cfg.SpawnParameters.ProductID
                End If

                If .StockTargetID IsNot Nothing Then
                    .SalesDaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.StockTarget.Fields.SALESDAYS, True)
                End If
                If .StockTargetID IsNot Nothing Then
                    .StockQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.StockTarget.Fields.STOCKQTY, True)
                End If

                ' This block must follow the location selection above, because the stock location
                ' list is fetched for the selected LocationID. With no location selected, the
                ' combo becomes read-only and its list is not reloaded.
                If .LocationIDComboBox.SelectedValue IsNot Nothing Then
                    .DefaultStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Editable
                    SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(Nothing, .LocationIDComboBox.SelectedValue)
                    If Not SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM, False, False)
                    .DefaultStockLocationIDComboBox.Initialize(SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM.Data, _
                                                                                               Silos.StockLocation.Fields.STOCKLOCATIONID, Silos.StockLocation.Fields.STOCKLOCATIONNAME)
                Else
                    .DefaultStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.[ReadOnly]
                End If
                If .StockTargetID IsNot Nothing Then
                    .DefaultStockLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.StockTarget.Fields.DEFAULTSTOCKLOCATIONID, True)
                End If
                ' For a new record, the spawn DefaultStockLocationID is applied only on the first
                ' load, after that combo's list has been initialised from the selected location.
                If .StockTargetID Is Nothing AndAlso _cfg.IsInitialised = False Then
                    .DefaultStockLocationIDComboBox.SelectedValue = _cfg.SpawnParameters.DefaultStockLocationID
                End If

                Finally
                WFSV.IsSuppressEvents = False
                End Try
                ' Reached only when no exception occurred and the abort exit was not taken.
                IsDirty = False
            End With

        End Sub

        ''' <summary>
        ''' Called by Configuration.ShowScreen after Refresh. The body is empty.
        ''' </summary>
        Public Sub SetControlInitialValues()

            'Set focus and selection UI effects caught by Data Binder.

        End Sub

        ''' <summary>
        ''' Collects every failure before showing them joined by newlines in one box, and returns
        ''' True only when the list is empty. Example: with a MinValue of 0 and Max Target Qty set
        ''' to -1, the box shows "* Max Target Qty is less than the minimum value (0)" and the
        ''' method returns False. Empty values are skipped.
        ''' </summary>
        Public Function Main_PreSave() As Boolean

            With _cfg.Fields

                Dim validationList As New List(Of String)

                If .MaxQtyTextBox.Value IsNot Nothing AndAlso _
                   .MaxQtyTextBox.Value < .MaxQtyTextBox.MinValue Then _
                    validationList.Add(String.Format("* Max Target Qty is less than the minimum value ({0})", .MaxQtyTextBox.MinValue))

                If .MinQtyTextBox.Value IsNot Nothing AndAlso _
                   .MinQtyTextBox.Value < .MinQtyTextBox.MinValue Then _
                    validationList.Add(String.Format("* Trigger Qty is less than the minimum value ({0})", .MinQtyTextBox.MinValue))

                If validationList.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, validationList), False)

                Return validationList.Count = 0

            End With

        End Function

        ''' <summary>
        ''' On success, the returned value becomes StockTargetID, so the next refresh loads the
        ''' saved record as an existing one.
        ''' </summary>
        Public Function Main_Save() As Boolean

            With _cfg.Fields

                Dim result = RENNONOR.DataLayer.StockTarget.Save( _
                       .DefaultStockLocationIDComboBox.SelectedValue, .LocationIDComboBox.SelectedValue, .MaxQtyTextBox.Value, .MinQtyTextBox.Value, _
                       .ProductIDComboBox.SelectedValue, .StockTargetID, .IsMoveStock.Value, .RowVersionID)

                If result.Success Then

                    .StockTargetID = result.ReturnValue
                    IsDirty = False

                Else

                    ' Only errors that are not validation results are logged. Every failure still
                    ' shows the user message.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)

                End If

                ' Set on both success and failure, so the configuration always reflects the latest
                ' save attempt.
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation
                Return result.Success

            End With

        End Function

        ''' <summary>
        ''' Deletes the record for the current StockTargetID and returns True on success. A failure
        ''' uses the same logging and message handling as Main_Save and returns False.
        ''' </summary>
        Public Function Delete() As Boolean

            With _cfg.Fields

                Dim result As ProcResult = RENNONOR.DataLayer.StockTarget.Delete(.StockTargetID)

                If result.Success Then
                    Return True
                Else
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
                    Return False
                End If

            End With

        End Function

    End Class

End Namespace
