' Moves data between the spawn parameters, the data layer and the selector's Fields.
' RefreshControls and RefreshTabFilters_MainTab seed the supplier ID and the active filter on
' first load. Refresh_Grid then either shows the no-data state or queries suppliers; on first load
' with a preselected supplier it also selects that row and copies the supplier's name into the
' search box.
Namespace Supplier.Selector

Public Class DataBinder

#Region "Cache Relationships"

    Private ReadOnly _cfg As Configuration

#End Region

#Region "Properties"

    Public Property IsDirty As Boolean = False

#End Region

#Region "Constructors"

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

#End Region

#Region "Methods"

    Public Sub Refresh_Grid()
        With _cfg.Fields
            .Grid.ControlPermissions.ResetState()
            ' show image if no filters used
            If Not .SupplierID.HasValue And .SearchTextBox.Value Is Nothing And Not Filters_IsSelected() And Not _cfg.IsDisplayOnLoad Then
                .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.NoPermission
            Else
                .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.GridWithData

                ' Skips the query on first load when neither supplier nor text is set, unless
                ' IsDisplayOnLoad forces it; e.g. first load, no supplier, no text,
                ' IsDisplayOnLoad True gives Not(True) OrElse True, so it queries.
                If Not (.SupplierID.HasValue = False And .SearchTextBox.Value Is Nothing AndAlso Not _cfg.IsInitialised) OrElse _cfg.IsDisplayOnLoad Then
                    Grid_DATA.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Supplier_Search.Get(.SearchTextBox.Value, .Main_IsActiveFilter, .SupplierID)
                    If Not Grid_DATA.CacheItem.Success Then
                        ' A failed search result is thrown as ScreenDataException for the caller's
                        ' handler.
                        Throw New QUAVIRA.Common.Structures.ScreenDataException(Grid_DATA.CacheItem)
                    Else
                        .Grid.RefreshGrid(Grid_DATA.CacheItem.Data)
                    End If
                    ' Preselection runs only before initialisation, using the SupplierID seeded
                    ' from the spawn parameters.
                    If .SupplierID.HasValue AndAlso Not _cfg.IsInitialised Then
                        If Not .Grid.CurrentRow Is Nothing Then
                            .Grid.SelectRow(.SupplierID.Value)
                            .SearchTextBox.Value = .Grid.CurrentRow.Value(Fields.Grid_Columns.SupplierName)
                        Else
                            ' The supplier is not in the results, so the text is cleared and the
                            ' search handler runs; if it re-queries, it clears SupplierID first,
                            ' so the nested Refresh_Grid skips this branch.
                            .SearchTextBox.Value = Nothing
                            _cfg.BusinessLogic.SearchTextBox_Validated(Nothing, Nothing)
                        End If
                    End If
                End If
            End If
            ' setting grid control permission
            .Grid.ApplyPermissionType()
            ' Reset after binding so the search handler does not re-query for the same filter
            ' change.
            .HasFiltersChanged = False
        End With
    End Sub

    Public Sub RefreshTabFilters_MainTab()
        Try
            With _cfg.Fields
                If _cfg.IsInitialised = False Then
                    .Main_IsActiveFilter = False
                End If

                ' Later checks win: a spawn-supplied Main_IsActive is used while the main tab is
                ' uninitialised; otherwise the filter stays False.
                If _cfg.SpawnParameters.Main_IsActive.HasValue = False AndAlso  _cfg.MainTab_IsInitialised = False Then
                    .Main_IsActiveFilter = False
                End If

                If _cfg.SpawnParameters.Main_IsActive.HasValue AndAlso _cfg.MainTab_IsInitialised = False Then
                    .Main_IsActiveFilter = _cfg.SpawnParameters.Main_IsActive.Value 
                End If

            End With
        Catch cdex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(cdex.ErrorType, cdex.Message, Nothing, cdex.ParameterText, cdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub RefreshControls()
        With _cfg.Fields

            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
            If _cfg.IsInitialised = False Then
                .SupplierID = Nothing
                .SupplierName = Nothing

                .SearchTextBox.Value = Nothing
            End If
            ' Overwrites SupplierID from the spawn parameters on every call.
            .SupplierID = _cfg.SpawnParameters.SupplierID
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
            IsDirty = False
        End With
    End Sub

    Public Function Filters_IsSelected() As Boolean
        ' The With block sets nothing, so this returns False.
        Dim toReturn As Boolean = False
        With _cfg.Fields
        End With
        Return toReturn
    End Function

#End Region

End Class

End Namespace
