Imports QUAVIRA.Common.Structures

Namespace RemoteServer.List
  ''' <summary>
  ''' Loads every remote server into the grid.
  ''' </summary>
  Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' This class never changes it from its initial False.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration
    End Sub

    ''' <summary>
    ''' Loads every server into Grid_DATA and then into the grid. A failed load throws
    ''' ScreenDataException before the grid is touched, so the grid keeps its earlier rows.
    ''' Permissions are re-applied after the rows change.
    ''' </summary>
    Public Sub Refresh_Grid()
      With _cfg.Fields
        Grid_DATA.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.RemoteServer.Get()
        If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

        .Grid.RefreshGrid(Grid_DATA.CacheItem.Data, Nothing)
        .Grid.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

  End Class
End Namespace
