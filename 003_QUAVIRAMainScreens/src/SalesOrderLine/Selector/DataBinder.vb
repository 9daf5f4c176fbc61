' Loads and refreshes a sales order line selector from one shared Configuration, whose Fields hold
' the grid, the search box and the client and stock type filters. RefreshTabFilters_MainTab seeds
' the filters from spawn parameters, and RefreshControls clears the search fields and copies the
' spawned line id. Refresh_Grid then uses those values to decide whether the grid is usable and to
' run the search. The search result is kept in Grid_DATA.CacheItem and pushed into the grid.
' IsDirty is reset in the constructor and at the end of RefreshControls.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Structures

Namespace SalesOrderLine.Selector
Public Class DataBinder

    Public Property IsDirty As Boolean

    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal configuration As Configuration)
        Me.IsDirty = False
        _cfg = configuration
        Me.IsDirty = False
    End Sub

    Public Sub Refresh_Grid()

        With _cfg.Fields
            .Grid.ControlPermissions.ResetState()

            ' The grid is switched off only when there is no line id, no search text, no selected
            ' filter and no display-on-load. Because Filters_IsSelected returns False, its term is
            ' always true here, and the plain And evaluates every term.
            If Not (.SalesOrderLineID.HasValue) And .SearchTextBox.Value Is Nothing And Not Filters_IsSelected() And Not _cfg.IsDisplayOnLoad Then
                ' RULE: Inactivate grid
                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.None
            Else
                ' The search runs unless the line id and search text are both empty before
                ' initialisation; IsDisplayOnLoad forces it.
                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Use_Display

                ' DATA DEPENDANCY: Grid
                If Not (.SalesOrderLineID Is Nothing AndAlso .SearchTextBox.Value Is Nothing AndAlso Not _cfg.IsInitialised) OrElse _cfg.IsDisplayOnLoad Then
                    Dim searchString As String = CType(.SearchTextBox.Value, String)
                    Grid_DATA.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_Search.Get(searchString, .Main_ClientIDFilter, .SalesOrderLineID, .Main_StockTypeIDFilter)
                    ' A failed search raises ScreenDataException; there is no handler here, so it
                    ' reaches the caller.
                    If (Not Grid_DATA.CacheItem.Success) Then Throw New ScreenDataException(Grid_DATA.CacheItem)

                    .Grid.RefreshGrid(Grid_DATA.CacheItem.Data)

                    ' On the first pass with a preset line, that row is selected and its line
                    ' number is copied into the search box. If the refreshed grid has no current
                    ' row, the box is cleared and validation is run with Nothing arguments.
                    If Not .SalesOrderLineID Is Nothing AndAlso Not _cfg.IsInitialised Then
                        If Not .Grid.CurrentRow() Is Nothing Then
                            .Grid.SelectRow(.SalesOrderLineID.Value)
                            .SearchTextBox.Value = .Grid.CurrentRow.Value(Fields.Grid_Columns.SalesOrderLineNoText)
                        Else
                            .SearchTextBox.Value = Nothing
                            _cfg.BusinessLogic.SearchTextBox_Validated(Nothing, Nothing)
                        End If
                    End If
                End If
            End If

            ' Applied after the runtime type is chosen, so that type takes effect on the state
            ' reset at the start.
            .Grid.ApplyPermissionType()

            .HasFiltersChanged = False

        End With

    End Sub

    Public Sub RefreshTabFilters_MainTab()

        Try
            With _cfg.Fields

                ' Filters are cleared only before initialisation; spawn values then fill them
                ' while the main tab is not yet initialised.
                If Not _cfg.IsInitialised Then
                    .Main_ClientIDFilter = Nothing
                    .Main_StockTypeIDFilter = Nothing
                End If

                If _cfg.SpawnParameters.Main_ClientID IsNot Nothing AndAlso Not _cfg.MainTab_IsInitialised Then .Main_ClientIDFilter = _cfg.SpawnParameters.Main_ClientID
                If _cfg.SpawnParameters.Main_StockTypeID IsNot Nothing AndAlso Not _cfg.MainTab_IsInitialised Then .Main_StockTypeIDFilter = _cfg.SpawnParameters.Main_StockTypeID

            End With
        Catch ex As ScreenDataException
            ' Errors become an abort request. The Finally block reports a critical error whenever
            ' the abort flag is set, including when an earlier step set it.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.ErrorTyp.OtherException, Nothing, ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    Public Sub RefreshControls()

        With _cfg.Fields

            ' Suppress events while setting the SPN fields
            WFSV.IsSuppressEvents = True

            ' Events stay suppressed while the fields change, so their handlers do not run. The
            ' spawned line id is copied on every call, not only the first.
            If Not _cfg.IsInitialised Then
                ' SPAWN PARAMS SET IN CONFIGURATION.Initialise from spawning module
                .SalesOrderLineID = Nothing
                .SalesOrderLineNoText = Nothing

                .SearchTextBox.Value = Nothing
            End If

            ' Set the screen SPN fields
            .SalesOrderLineID = _cfg.SpawnParameters.SalesOrderLineID

            WFSV.IsSuppressEvents = False
            ' Don't set the dirty flag til end, since the suppressed events may set it
            IsDirty = False

        End With

    End Sub

    ''' <summary>
    ''' Always returns False, whatever the fields hold.
    ''' </summary>
    Public Function Filters_IsSelected() As Boolean
        With _cfg.Fields
            Return False
        End With
    End Function

End Class

End Namespace
