' Loads the data for the broking stock list and writes it into the controls held by the owning
' Configuration's Fields. RefreshMainFilters fetches the location list, empties or seeds the
' client, location and product filters before the first load, and turns the client and product IDs
' into display names through search calls. Refresh_Grid fetches movement rows for the current
' filters, adds status columns, merges in any error rows the grid carries, and then redraws the
' grid. Every failed data call is thrown as a ScreenDataException, which Configuration catches.
Option Explicit On
Option Strict On
Imports System.Windows.Forms
Imports CSWF = CloudStreet.WinForms
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers

Namespace BrokingStock.List

    Public Class DataBinder
        Private ReadOnly _cfg As Configuration

#Region "PROPERTIES"

        ''' <summary>
        ''' Read by Configuration.Refresh. While it is True, every refresh reloads the main filters.
        ''' </summary>
        Public Property IsDirty() As Boolean = False


#End Region

#Region "CONSTRUCTOR"

        Public Sub New(ByVal configuration As Configuration)
            Me._cfg = configuration
        End Sub

#End Region

#Region "REFRESH - GRID DATA"

        Public Sub Refresh_Grid()
            With Me._cfg.Fields

                ' The result is kept in Grid_DATA. An unsuccessful result throws before any grid
                ' control is changed.
                Grid_DATA.CacheItem = RENNONOR.DataLayer.Movement_BrokingStock.Get(.ClientID, .LocationIDFilterComboBox.SelectedValue, .ProductID)

                If Not Grid_DATA.CacheItem.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)
                .Grid.ControlPermissions.RuntimePermissionType = CSWF.Security.PermissionType.Enabled

                Dim dt As DataTable = Grid_DATA.CacheItem.Data
                With dt.Columns
                    Dim c As DataColumn
                    ' Adds the row-status columns. Fetched and new rows receive True for
                    ' COLUMN_ISVALID, False for the three other flags and an empty error text.
                    c = New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) : c.DefaultValue = True : .Add(c)
                    c = New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) : c.DefaultValue = False : .Add(c)
                    c = New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) : c.DefaultValue = False : .Add(c)
                    c = New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) : c.DefaultValue = False : .Add(c)
                    c = New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) : c.DefaultValue = "" : .Add(c)
                End With

                ' Rows left in ErrorData are merged into the freshly loaded table. Afterwards
                ' ErrorData is set to Nothing, so each set of error rows is merged only once.
                If .Grid.ErrorData IsNot Nothing Then
                    Dim rowsNotFound As New List(Of String)
                    For Each errorRow As DataRow In .Grid.ErrorData.Rows
                        ' An error row with a ProductID overwrites the fetched row with the same
                        ' ID. An error row without one is treated as new and inserted at the top.
                        Dim selectedID As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName)

                        If selectedID.HasValue Then
                            Dim matchedRows As IEnumerable(Of DataRow) = From row As DataRow In dt.Rows.Cast(Of DataRow)() Where row.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName) = selectedID Select row
                            If Not matchedRows.Any() Then
                                Dim errorText As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' Keeps the error text from its first asterisk onward. For
                                ' example, ID 42 with the text "Save *Bad qty" becomes the
                                ' ProductID column name, ": 42", a line break, then "*Bad qty".
                                rowsNotFound.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.ProductID.ColumnName, selectedID, vbNewLine, errorText.Substring(errorText.IndexOf("*")) + vbNewLine))
                            Else
                                ' Copies the error row's values position by position over the
                                ' matched row, including the status columns, so its error flag and
                                ' error text show on the grid.
                                dt.Rows(dt.Rows.IndexOf(matchedRows(0))).ItemArray = errorRow.ItemArray
                            End If
                        Else
                            Dim newRow As DataRow = dt.NewRow()
                            newRow.ItemArray = errorRow.ItemArray
                            dt.Rows.InsertAt(newRow, 0)
                        End If
                    Next
                    ' A single message lists every error row whose product was not found in the
                    ' fresh data.
                    If rowsNotFound.Count > 0 Then CSWF.Helpers.MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, rowsNotFound.ToArray())), False)

                    ' Rows inserted without an ID count as placed. For example, 3 error rows with
                    ' 1 not found shows the error button column, while 3 with 3 not found leaves
                    ' it disabled.
                    If .Grid.ErrorData.Rows.Count > rowsNotFound.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CSWF.Security.PermissionType.Visible
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CSWF.Security.PermissionType.Disabled
                    End If

                    ' The grid stays dirty while error rows are shown on it and is marked clean
                    ' when there are none.
                    .Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CSWF.Security.PermissionType.Disabled
                    .Grid.IsDirty = False
                End If
                .Grid.ErrorData = Nothing

                .Grid.RefreshGrid(dt, Nothing)
                .Grid.ControlPermissions.ApplyPermissionType()

            End With
        End Sub


#End Region
#Region "REFRESH - MAIN FILTER DATA"

        Public Sub RefreshMainFilters()

            With Me._cfg.Fields


                ' Events stay suppressed while the filter values are set. The Finally restores
                ' them even when a data call throws.
                WFSV.IsSuppressEvents = True
                Try
                ' Before the first load, every filter is emptied. Client and product are then
                ' taken from the spawn parameters when HasSpawnCallValue is set, and the location
                ' stays empty.
                If Not Me._cfg.IsInitialised Then
                    .ClientID = Nothing
                    .LocationIDFilterComboBox.SelectedValue = Nothing
                    .ProductID = Nothing
                End If

                If (Not Me._cfg.IsInitialised AndAlso Me._cfg.SpawnParameters.HasSpawnCallValue) Then .ClientID = Me._cfg.SpawnParameters.ClientID

                ' Fetched on every call. The combo box is rebuilt with LOCATIONID as the value and
                ' LOCATIONNAME as the display text.
                FILTER_PANEL_DATA.LocationID_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(False, False, True, True, False, True, False, False)
                If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM, False, False)
                .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONID, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONNAME)


                If Not Me._cfg.IsInitialised AndAlso Me._cfg.SpawnParameters.HasSpawnCallValue Then
                    .ProductID = Me._cfg.SpawnParameters.ProductID
                End If

                ' The display names are looked up only after the IDs are set, so the selectors
                ' show the names for spawned or retained IDs.
                Me.ClientIDFilterSelector_SetDisplayValue()

                Me.ProductIDFilterSelector_SetDisplayValue()

                Finally
                WFSV.IsSuppressEvents = False
                End Try

                ' The filter button's state follows Filters_IsValid, which as written always
                ' enables it.
                If Me._cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CSWF.Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CSWF.Security.PermissionType.Disabled
                End If
            End With

        End Sub

        ''' <summary>
        ''' Returns True in every case. The With block reads nothing from the fields.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            With Me._cfg.Fields
                Return True
            End With
        End Function
        Public Sub ClientIDFilterSelector_SetDisplayValue()

            With Me._cfg.Fields
                ' A set ClientID is searched by ID and the selector shows CLIENTNAME from the
                ' first row. An empty result clears the display instead of failing, and only an
                ' unsuccessful call throws.
                If .ClientID Is Nothing Then
                    .ClientIDFilterSelector.Value = Nothing
                Else
                    Dim cacheItem = RENNONOR.DataLayer.Client_Search.Get(Nothing, .ClientID, Nothing, False, False, False, False, Nothing)
                    If Not cacheItem.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(cacheItem)
                    Dim dt As DataTable = cacheItem.Data

                    If QUAVIRA.Common.Helpers.GeneralHelpers.IsNotEmpty(dt) Then
                        .ClientIDFilterSelector.Value = dt.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Client_Search.Fields.CLIENTNAME).ToString

                    Else
                        .ClientIDFilterSelector.Value = Nothing
                    End If
                End If
            End With
        End Sub
        Public Sub ProductIDFilterSelector_SetDisplayValue()

            With Me._cfg.Fields
                ' Works the same way as the client lookup, but shows PRODUCTFULLNAME from the
                ' first row of the product search for ProductID.
                If .ProductID Is Nothing Then
                    .ProductIDFilterSelector.Value = Nothing
                Else
                    Dim cacheItem = RENNONOR.DataLayer.Product_Search.Get(Nothing, False, .ProductID, Nothing, Nothing, False, False, False, False, Nothing,
        Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, False)
                    If Not cacheItem.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(cacheItem)
                    Dim dt As DataTable = cacheItem.Data

                    If QUAVIRA.Common.Helpers.GeneralHelpers.IsNotEmpty(dt) Then
                        .ProductIDFilterSelector.Value = dt.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.PRODUCTFULLNAME).ToString

                    Else
                        .ProductIDFilterSelector.Value = Nothing
                    End If
                End If
            End With
        End Sub

#End Region

    End Class

End Namespace
