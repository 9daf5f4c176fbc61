' Loads the selector's grid and prepares its controls and filters from the spawn parameters.
' Refresh_Grid chooses between an empty grid and a read-only one. The read-only grid is filled
' from a bonded stock sale summary search using the search text, three main filters and an
' optional line ID, and the permission type is then applied. The other methods are called by
' Configuration.Refresh to reset values and seed filters.
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Enumerations

Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer
Imports QUAVIRA.Main.Helpers
Imports QUAVIRA.Main.DataStructures
Namespace SalesOrderLine_RotationNo.Selector
Public Class DataBinder

    Public property IsDirty() As Boolean = False

    Private ReadOnly _cfg As Configuration

    Public Sub New (configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

    Public Sub Refresh_Grid()
        With _cfg.Fields
            .Grid.ControlPermissions.ResetState()

            ' The empty state needs every condition: no line ID, no search text, no selected
            ' filter, and IsDisplayOnLoad False. IsDisplayOnLoad defaults to True, so by default
            ' the grid goes read-only and loads.
            If Not .SalesOrderLineID.HasValue And .SearchTextBox.Value Is Nothing And Not Filters_IsSelected AndAlso Not _cfg.IsDisplayOnLoad Then
                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.EmptyControl
            Else
                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.ReadOnlyControl

                ' Example: with IsDisplayOnLoad True the search runs even with no text and no line
                ' ID.
                If (.SalesOrderLineID.HasValue OrElse .SearchTextBox.Value IsNot Nothing OrElse _cfg.IsInitialised) OrElse _cfg.IsDisplayOnLoad Then

                    Grid_DATA.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_Search.Get(.SearchTextBox.Value, .Main_ClientIDFilter, .Main_LocationIDFilter, .Main_ProductIDFilter, .SalesOrderLineID)
                    ' A failed search is raised as a screen data exception; callers such as
                    ' Configuration.Refresh and the search handler turn it into an abort.
                    If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

                    .Grid.RefreshGrid(Grid_DATA.CacheItem.Data)

                    ' On first load with a line ID from the caller, the matching row is selected
                    ' and its rotation number is shown in the search box. If the grid has no
                    ' current row, the search box is cleared and revalidated. If the revalidation
                    ' sees a change, the ID is dropped and an open search runs.
                    If .SalesOrderLineID.HasValue AndAlso Not _cfg.IsInitialised Then
                        If .Grid.CurrentRow IsNot Nothing Then
                            .Grid.SelectRow(.SalesOrderLineID)
                            .SearchTextBox.Value = .Grid.CurrentRow.Value(Fields.Grid_Columns.RotationNo)
                        Else
                            .SearchTextBox.Value = Nothing
                            _cfg.BusinessLogic.SearchTextBox_Validated(Nothing, Nothing)
                        End If
                    End If
                End If
            End If

            .Grid.ApplyPermissionType()
            ' Reset after each load so the next validation does not refresh again for the same
            ' filters.
            .HasFiltersChanged = False
        End With
    End Sub

    Public Sub RefreshTabFilters_MainTab()
        Try
            With _cfg.Fields
                If Not _cfg.IsInitialised Then
                    .Main_ClientIDFilter = Nothing
                    .Main_LocationIDFilter = Nothing
                    .Main_ProductIDFilter = Nothing
                End If

                ' Spawn parameter filters apply only while MainTab_IsInitialised is False; unset
                ' parameters leave the filter Nothing.
                If _cfg.SpawnParameters.Main_ClientID.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_ClientIDFilter = _cfg.SpawnParameters.Main_ClientID
                If _cfg.SpawnParameters.Main_LocationID.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_LocationIDFilter = _cfg.SpawnParameters.Main_LocationID
                If _cfg.SpawnParameters.Main_ProductID.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_ProductIDFilter = _cfg.SpawnParameters.Main_ProductID
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message)
        Catch ex As Exception
            _cfg.SetAbortAndClose(Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub RefreshControls()
        With _cfg.Fields
            ' The suppression flag is raised while values are assigned and lowered afterwards. The
            ' line ID is taken from the spawn parameters on every call, not only on first show.
            WFSV.IsSuppressEvents = True

            If Not _cfg.IsInitialised Then
                .RotationNo = Nothing
                .SalesOrderLineID = Nothing

                .SearchTextBox.Value = Nothing
            End If

            .SalesOrderLineID = _cfg.SpawnParameters.SalesOrderLineID
            WFSV.IsSuppressEvents = False

            IsDirty = False
        End With
    End Sub

    ''' <summary>
    ''' Always returns False, so the filter clause in Refresh_Grid's empty-state test is always
    ''' true.
    ''' </summary>
    Public Function Filters_IsSelected() As Boolean
        With _cfg.Fields
            Return False
        End With
    End Function
End Class
End Namespace
