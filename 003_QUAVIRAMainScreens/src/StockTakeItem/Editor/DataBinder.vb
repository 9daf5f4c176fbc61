' Moves a stocktake item between its cached record, the screen controls and the data layer.
' RefreshControls fills the IDs, the quantity and both combo lists. For an existing item it reads
' the SCREENDATA caches; for a new item on first load it uses the spawn parameters. Main_PreSave
' checks the quantity against its minimum and returns False on failure, leaving the decision to
' save with its caller. Main_Save sends the control values to RENNONOR.DataLayer and keeps the
' returned item ID. IsDirty is cleared after a completed refresh and after a successful save.
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace StockTakeItem.Editor

    Public Class DataBinder

        ''' <summary>
        ''' Shared configuration. Its Fields hold the controls and IDs this binder reads and writes,
        ''' and its IsInitialised and IsAbortAndClose flags steer RefreshControls.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Properties"

        ''' <summary>
        ''' Set to False on construction, at the end of a completed refresh and after a successful
        ''' save; nothing in this class sets it to True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

#End Region

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

#Region "Methods"

        Private Sub LoadScreenData()

            With _cfg.Fields

            End With

        End Sub

        ''' <summary>
        ''' Sets WFSV.IsSuppressEvents while it assigns values and loads combo lists, then clears it
        ''' in Finally. This also runs when a list fetch throws ScreenDataException.
        ''' </summary>
        Public Sub RefreshControls()

            With _cfg.Fields

                WFSV.IsSuppressEvents = True
                Try

                ' Before initialisation every ID and control is cleared, so a fresh screen cannot
                ' carry values over from an earlier refresh.
                If Not _cfg.IsInitialised Then
                    .LocationID = Nothing
                    .StocktakeID = Nothing
                    .StocktakeItemID = Nothing
                    .ActualItemQtyTextBox.Value = Nothing
                    .ProductIDComboBox.SelectedValue = Nothing
                    .StockLocationIDComboBox.SelectedValue = Nothing
                End If

                LoadScreenData()

                ' This early exit skips the IsDirty reset after the Try block, so IsDirty keeps
                ' its previous value on this path.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Return
                End If


                ' Each value below follows one rule. An existing item (StocktakeItemID set) reads
                ' from the cached record. A new item takes the spawn parameter only while not yet
                ' initialised. A new item refreshed after initialisation keeps what the control
                ' already holds.
                If .StocktakeItemID IsNot Nothing Then
                    .LocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.StocktakeItem.Fields.LOCATIONID, True)
                End If
                If .StocktakeItemID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .LocationID = _cfg.SpawnParameters.LocationID
                End If

                If .StocktakeItemID IsNot Nothing Then
                    .StocktakeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.StocktakeItem.Fields.STOCKTAKEID, True)
                End If
                If .StocktakeItemID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .StocktakeID = _cfg.SpawnParameters.StocktakeID
                End If

                If .StocktakeItemID IsNot Nothing Then
                    .ActualItemQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.StocktakeItem.Fields.ACTUALITEMQTY, True)
                End If

                ' ProductIDComboBox
                SCREENDATA.ProductIDComboBox_CACHEITEM = RENNONOR.DataLayer.Product_SimpleList.Get(.StocktakeItemID Is Nothing, True, Nothing, Nothing)
                ' A failed list fetch stops the refresh by throwing, so controls set after this
                ' point keep their earlier values.
                If Not SCREENDATA.ProductIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(SCREENDATA.ProductIDComboBox_CACHEITEM)
                End If
                .ProductIDComboBox.Initialize(SCREENDATA.ProductIDComboBox_CACHEITEM.Data, Product_SimpleList.Fields.PRODUCTID, Product_SimpleList.Fields.PRODUCTFULLNAME)
                If .StocktakeItemID IsNot Nothing Then
                    .ProductIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.StocktakeItem.Fields.PRODUCTID, True)
                End If
                If .StocktakeItemID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .ProductIDComboBox.SelectedValue = _cfg.SpawnParameters.ProductID
                End If

                ' StockLocationIDComboBox
                If .LocationID IsNot Nothing Then
                    ' Locations are only loaded when a location is known; without one no list is
                    ' fetched and the combo is hidden.
                    .StockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    SCREENDATA.StockLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(Nothing, .LocationID)
                    If Not SCREENDATA.StockLocationIDComboBox_CACHEITEM.Success Then
                        Throw New ScreenDataException(SCREENDATA.StockLocationIDComboBox_CACHEITEM)
                    End If
                    .StockLocationIDComboBox.Initialize(SCREENDATA.StockLocationIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)
                Else
                    .StockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.No
                End If
                If .StocktakeItemID IsNot Nothing Then
                    .StockLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.StocktakeItem.Fields.STOCKLOCATIONID, True)
                End If
                If .StocktakeItemID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .StockLocationIDComboBox.SelectedValue = _cfg.SpawnParameters.StockLocationID
                End If

                Finally
                ' Runs on every exit, including the early return and a thrown ScreenDataException.
                WFSV.IsSuppressEvents = False
                End Try

                IsDirty = False

            End With

        End Sub

        Public Sub SetControlInitialValues()
            'Not required for this screen
        End Sub

        ''' <summary>
        ''' Gathers every validation message, shows them together in one OK box, and returns True
        ''' only when the list is empty. Example: with MinValue 0 and a quantity of -2, the box
        ''' reads "less than the minimum value (0)" and the result is False. An empty quantity
        ''' (Nothing) skips the check.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields

                Dim messages As New List(Of String)

                ' Check Decimal Minimum Values
                If .ActualItemQtyTextBox.Value IsNot Nothing AndAlso .ActualItemQtyTextBox.Value < .ActualItemQtyTextBox.MinValue Then
                    messages.Add(String.Format("* Actual Item Qty is less than the minimum value ({0})", .ActualItemQtyTextBox.MinValue))
                End If

                If messages.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbCrLf, messages))
                End If

                Return messages.Count = 0

            End With
        End Function

        ''' <summary>
        ''' For a new item StocktakeItemID is Nothing when passed. On success it is replaced with
        ''' proc.ReturnValue, so later refreshes take the existing-item path.
        ''' </summary>
        Public Function Main_Save() As Boolean
            With _cfg.Fields

                ' Get Result
                Dim proc = RENNONOR.DataLayer.StocktakeItem.Save(.ActualItemQtyTextBox.Value, .ProductIDComboBox.SelectedValue, .StockLocationIDComboBox.SelectedValue, .StocktakeID, .StocktakeItemID)

                ' Handle Result
                If proc.Success Then
                    .StocktakeItemID = proc.ReturnValue
                    IsDirty = False
                Else
                    ' Only failures that are not validation failures are logged; the user sees
                    ' UserErrorMessage in both cases.
                    If proc.IsNotValidation Then
                        MainForm.LogScreenProcResultError(proc)
                    End If
                    MessageBoxHelper.ShowOK(proc.UserErrorMessage)
                End If

                ' Copied after success and failure alike, so the configuration reflects the latest
                ' save attempt.
                _cfg.HasRowVersionValidation = proc.HasRowVersionValidation

                Return proc.Success

            End With
        End Function

#End Region

    End Class

End Namespace
