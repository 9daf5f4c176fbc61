' Fills the selector's inputs and grid for the screen configuration. On first display,
' Configuration.Refresh calls RefreshControls, which sets the line ID from the spawn parameters.
' It then calls RefreshTabFilters_MainTab, which seeds the location and product filters, and then
' Refresh_Grid. Refresh_Grid runs the bonded-stock purchase search with the search text, both
' filters and the optional line ID, and caches the result in Grid_DATA.
Imports CloudStreet.WinForms.Security

Namespace PurchaseOrderLine_RotationNo.Selector

Public Class DataBinder

#Region "Variables"

    Public Property IsDirty As Boolean = False

    Private ReadOnly _cfg As Configuration

#End Region

#Region "Constructors"

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        IsDirty = False
    End Sub

#End Region

#Region "Grid Data Query"

    ''' <summary>
    ''' The grid is queried unless there is no line ID, no search text, no selected filter and
    ''' display-on-load is off, in which case it gets NoChange permission and no query runs.
    ''' </summary>
    Public Sub Refresh_Grid()
        With _cfg.Fields

            .Grid.ControlPermissions.ResetState()
            If (Not .PurchaseOrderLineID.HasValue And (.SearchTextBox.Value Is Nothing) And (Not Filters_IsSelected()) AndAlso Not (_cfg.IsDisplayOnLoad)) Then
                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.NoChange
            Else
                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Editable

                If ((.PurchaseOrderLineID.HasValue OrElse (.SearchTextBox.Value IsNot Nothing)) Or (_cfg.IsInitialised)) OrElse _
                    _cfg.IsDisplayOnLoad Then
                    ' CStr of an empty search value gives Nothing, so the search then relies on
                    ' the filters and line ID.
                    Grid_DATA.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.Get(CStr(.SearchTextBox.Value), .Main_LocationIDFilter,
                                                                               .Main_ProductIDFilter, .PurchaseOrderLineID)
                    ' A failed query becomes a ScreenDataException, which the calling handler's
                    ' catch turns into an abort.
                    If Not Grid_DATA.CacheItem.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False)
                    .Grid.RefreshGrid(Grid_DATA.CacheItem.Data)

                    If (.PurchaseOrderLineID.HasValue AndAlso Not _cfg.IsInitialised) Then
                        '-- If the screen has spawn parameters, set them.
                        If (.Grid.CurrentRow(False) IsNot Nothing) Then
                            .Grid.SelectRow(CInt(.PurchaseOrderLineID.Value))
                            .SearchTextBox.Value = .Grid.CurrentRow(False).Value(Fields.Grid_Columns.RotationNo)
                        Else
                            .SearchTextBox.Value = Nothing
                            _cfg.BusinessLogic.SearchTextBox_Validated(Nothing, Nothing)
                        End If
                    End If
                End If
            End If

            '-- Set the Button Permissions for the updated grid.
            .Grid.ApplyPermissionType()

            ' Filter changes are marked as consumed, so the next validation does not requery for
            ' them alone.
            .HasFiltersChanged = False
        End With
    End Sub

#End Region

#Region "Refresh Tab Filters"

    ''' <summary>
    ''' On first initialisation both filters are cleared, and then each one is taken from the spawn
    ''' parameters when it has a value and MainTab_IsInitialised is false.
    ''' </summary>
    Public Sub RefreshTabFilters_MainTab()
        With _cfg.Fields
            Try
                If Not _cfg.IsInitialised Then
                    .Main_LocationIDFilter = Nothing
                    .Main_ProductIDFilter = Nothing
                End If

                '-- If the screen has spawn parameters, set them.
                If (_cfg.SpawnParameters.Main_LocationID.HasValue AndAlso Not _cfg.MainTab_IsInitialised) Then _
                    .Main_LocationIDFilter = _cfg.SpawnParameters.Main_LocationID
                If (_cfg.SpawnParameters.Main_ProductID.HasValue AndAlso Not _cfg.MainTab_IsInitialised) Then _
                    .Main_ProductIDFilter = _cfg.SpawnParameters.Main_ProductID

            Catch ex As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End With
    End Sub

#End Region

#Region "Control and Tab Filters Data Binders"

    Public Sub RefreshControls()
        With _cfg.Fields
            ' Events are suppressed so that setting SearchTextBox.Value here does not fire its
            ' handlers, and they are switched back on after the values are set.
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True

            '-- Reset the state of filters and screen control content.
            If Not _cfg.IsInitialised Then
                .PurchaseOrderLineID = Nothing
                .RotationNo = Nothing
                .SearchTextBox.Value = Nothing
            End If

            '-- If the screen has spawn parameters, set them.
            .PurchaseOrderLineID = _cfg.SpawnParameters.PurchaseOrderLineID

            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
            IsDirty = False
        End With
    End Sub

#End Region

#Region "Filter Events"

    ''' <summary>
    ''' Always returns False, so in Refresh_Grid the filter fields never count on their own as a
    ''' reason to show the grid.
    ''' </summary>
    Public Function Filters_IsSelected() As Boolean
        With _cfg.Fields
        End With
        Return False
    End Function

#End Region

End Class

End Namespace
