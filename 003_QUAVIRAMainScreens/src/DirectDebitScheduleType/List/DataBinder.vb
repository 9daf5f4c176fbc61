Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.DirectDebitScheduleType.List.Fields

Namespace DirectDebitScheduleType.List
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' Unlike the delivery method list, the fetch takes no filter. The error button column and
        ''' ErrorData are left as they are. The cache item is stored before the Success check, so a
        ''' failed item is also kept in Grid_DATA.
        ''' </summary>
        Public Sub Refresh_Grid()

            Dim fld = _cfg.Fields

            Grid_DATA.CacheItem = RENNONOR.DataLayer.DirectDebitScheduleType.Get()

            ' The thrown ScreenDataException carries the cache item. Configuration.Refresh catches
            ' it and sets abort-and-close with that item's error details.
            If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

            fld.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

            Dim gridFeedDataTable = Grid_DATA.CacheItem.Data

            ' Five bookkeeping columns are appended, and each loaded row defaults to valid, not
            ' deleted, unchanged, with no error flag and empty error text.
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' The dirty flag is cleared before the reload, which lets BusinessLogic skip later
            ' reloads while the cache stays valid.
            fld.Grid.IsDirty = False
            fld.Grid.RefreshGrid(gridFeedDataTable)
            fld.Grid.ControlPermissions.ApplyPermissionType()

        End Sub

    End Class
End Namespace
