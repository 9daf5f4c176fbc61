' Loads the selector's state and grid data. On the first pass, RefreshControls and
' RefreshTabFilters_MainTab copy the spawned purchase order and supplier into Fields. Refresh_Grid
' turns those values and the search text into a search, caches the result in Grid_DATA and shows
' it in the grid. Refresh_Grid also decides whether the grid is usable at all and clears
' HasFiltersChanged when it is done.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Interfaces.Helpers
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Settings

Namespace PurchaseOrder.Selector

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

                ' With no ID, no search text, no selected filter and no display-on-load, the grid
                ' is disabled and no query is made.
                If Not .PurchaseOrderID.HasValue And .SearchTextBox.Value Is Nothing _
                  And Not Filters_IsSelected() And Not _cfg.IsDisplayOnLoad Then

                    .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled

                Else
                    .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

                    If (.PurchaseOrderID.HasValue OrElse .SearchTextBox.Value IsNot Nothing _
                        OrElse _cfg.IsInitialised) OrElse _cfg.IsDisplayOnLoad Then

                        ' A failed result becomes a ScreenDataException for the caller's handler;
                        ' on success the rows are cached and displayed.
                        Grid_DATA.CacheItem = RENNONOR.DataLayer.PurchaseOrder_Search.Get(CStr(.SearchTextBox.Value), .PurchaseOrderID,
                                                                                    .Main_SupplierIDFilter)
                        If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

                        .Grid.RefreshGrid(Grid_DATA.CacheItem.Data)

                        ' On the first pass with a spawned ID, say 42, SelectRow(42) is called and
                        ' the search box takes the current row's number text. If the search left
                        ' no current row, the search box is cleared and the validate handler runs.
                        ' If that handler acts, it clears the ID before re-querying, so the nested
                        ' call cannot reach this branch again.
                        If .PurchaseOrderID.HasValue AndAlso Not _cfg.IsInitialised Then

                            If .Grid.CurrentRow IsNot Nothing Then
                                .Grid.SelectRow(.PurchaseOrderID.Value)
                                .SearchTextBox.Value = .Grid.CurrentRow.Value(Fields.Grid_Columns.PurchaseOrderNoText)
                            Else
                                .SearchTextBox.Value = Nothing
                                _cfg.BusinessLogic.SearchTextBox_Validated(Nothing, Nothing)
                            End If


                        End If
                    End If
                End If

                .Grid.ApplyPermissionType()

                .HasFiltersChanged = False

            End With
        End Sub

#End Region


#Region "RefreshTabFilters"

        Public Sub RefreshTabFilters_MainTab()

            Try
                With _cfg.Fields

                    ' The supplier filter is reset only before initialisation; the spawned
                    ' supplier then overrides it while MainTab_IsInitialised is False.
                    If Not (_cfg.IsInitialised) Then  'Reset Values 
                        .Main_SupplierIDFilter = Nothing
                    End If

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
                WFSV.IsSuppressEvents = True

                If Not _cfg.IsInitialised Then
                    .PurchaseOrderID = Nothing
                    .PurchaseOrderNoText = Nothing
                    .SearchTextBox.Value = Nothing
                End If

                ' This runs whether or not the screen is initialised, so the spawned
                ' PurchaseOrderID always replaces any previous selection here.
                .PurchaseOrderID = _cfg.SpawnParameters.PurchaseOrderID
                WFSV.IsSuppressEvents = False
                IsDirty = False
            End With
        End Sub

#End Region

#Region "Filters"

        Public Function Filters_IsSelected() As Boolean

            With _cfg.Fields

            End With

            Return False

        End Function

#End Region

    End Class


End Namespace
