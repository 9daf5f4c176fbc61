' Loads and resets the selector's data. RefreshControls takes the preselected line from
' SpawnParameters. RefreshTabFilters_MainTab sets the purchase order and supplier filters and
' decides whether to list lines on open. Refresh_Grid searches purchase order lines by text,
' filters and line ID and fills the grid. Configuration.Refresh calls them in that order on the
' first showing, so Refresh_Grid sees the spawned values. When there is nothing to search by, the
' grid is disabled instead of loaded.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Interfaces.Helpers
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Settings

Namespace PurchaseOrderLine.Selector

    Public Class DataBinder

        Public Property IsDirty As Boolean = False

        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
            Me.IsDirty = False
        End Sub

#Region "Refresh_Grid"

        Public Sub Refresh_Grid()

            With _cfg.Fields
                'reset permissions 
                .Grid.ControlPermissions.ResetState()

                ' With no line ID, no search text, no filter and no display-on-load, the grid
                ' stays disabled and empty. For example, a dialog spawned without IDs shows
                ' nothing until text is searched.
                If Not .PurchaseOrderLineID.HasValue And .SearchTextBox.Value Is Nothing _
                  And Not Filters_IsSelected() And Not _cfg.IsDisplayOnLoad Then

                    .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled

                Else
                    .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

                    ' Once the grid is enabled, data is fetched by the search text, purchase order
                    ' filter, line ID and supplier filter together. For example, a spawned
                    ' purchase order with ID 5 lists its lines on open through IsDisplayOnLoad.
                    If (.PurchaseOrderLineID.HasValue OrElse .SearchTextBox.Value IsNot Nothing _
                        OrElse _cfg.IsInitialised) OrElse _cfg.IsDisplayOnLoad Then

                        Grid_DATA.CacheItem = RENNONOR.DataLayer.PurchaseOrderLine_Search.Get(CStr(.SearchTextBox.Value), .Main_PurchaseOrderIDFilter,
                                                                                    .PurchaseOrderLineID, .Main_SupplierIDFilter)
                        If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

                        .Grid.RefreshGrid(Grid_DATA.CacheItem.Data)

                        ' On the first load only, the spawned line is selected and its number is
                        ' shown in the search box. If the grid has no current row, the search is
                        ' cleared and rerun through SearchTextBox_Validated. When that handler
                        ' sees a change, it clears the line ID before reloading, so the nested
                        ' call does not enter this step again.
                        If .PurchaseOrderLineID.HasValue AndAlso Not _cfg.IsInitialised Then

                            If .Grid.CurrentRow IsNot Nothing Then
                                .Grid.SelectRow(.PurchaseOrderLineID.Value)
                                .SearchTextBox.Value = .Grid.CurrentRow.Value(Fields.Grid_Columns.PurchaseOrderLineNoText)
                            Else
                                .SearchTextBox.Value = Nothing
                                _cfg.BusinessLogic.SearchTextBox_Validated(Nothing, Nothing)
                            End If


                        End If
                    End If
                End If

                .Grid.ApplyPermissionType()

                ' Reset after each load, so that only a new filter change triggers the next reload
                ' from the search box.
                .HasFiltersChanged = False

            End With
        End Sub

#End Region


#Region "RefreshTabFilters"

        Public Sub RefreshTabFilters_MainTab()

            Try
                With _cfg.Fields

                    ' Filters are cleared only before the first showing. Spawned IDs are applied
                    ' only while MainTab_IsInitialised is False.
                    If Not (_cfg.IsInitialised) Then  'Reset Values 
                        .Main_PurchaseOrderIDFilter = Nothing
                        .Main_SupplierIDFilter = Nothing
                    End If
                    If _cfg.SpawnParameters.Main_PurchaseOrderID.HasValue _
                     AndAlso Not _cfg.MainTab_IsInitialised Then
                        .Main_PurchaseOrderIDFilter = _cfg.SpawnParameters.Main_PurchaseOrderID
                    End If
                    ' The lines of one purchase order are listed as soon as the dialog opens.
                    _cfg.IsDisplayOnLoad = .Main_PurchaseOrderIDFilter.HasValue

                    If _cfg.SpawnParameters.Main_SupplierID.HasValue _
                     AndAlso Not _cfg.MainTab_IsInitialised Then

                        .Main_SupplierIDFilter = _cfg.SpawnParameters.Main_SupplierID

                    End If

                End With

            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, ParameterText:=ex1.ParameterText, UserErrorMessage:=ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MainForm.ErrorTypeEnum.CodeException, ex:=ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#Region "RefeshControls"


        Public Sub RefreshControls()
            With _cfg.Fields
                ' WFSV.IsSuppressEvents is set around the value resets and cleared again before
                ' returning.
                WFSV.IsSuppressEvents = True

                If Not _cfg.IsInitialised Then
                    .PurchaseOrderLineID = Nothing
                    .PurchaseOrderLineNoText = Nothing
                    .SearchTextBox.Value = Nothing
                End If

                ' Refresh_Grid selects this spawned line ID on the first load.
                .PurchaseOrderLineID = _cfg.SpawnParameters.PurchaseOrderLineID
                WFSV.IsSuppressEvents = False
                IsDirty = False
            End With
        End Sub

#End Region

#Region "Filters"

        Public Function Filters_IsSelected() As Boolean

            With _cfg.Fields

            End With

            ' Always returns False, so only the line ID, the search text and display-on-load
            ' decide whether the grid is enabled.
            Return False

        End Function

#End Region

    End Class


End Namespace
