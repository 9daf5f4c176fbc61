Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Structures

Namespace DirectDebitScheduleType.List
  ''' <summary>
  ''' Loads the grid when its tab shows and handles the screen keys.
  ''' </summary>
  Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' The body is empty, so keys passed on by Configuration.KeyDown have no effect here.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
    End Sub

    ''' <summary>
    ''' The grid is initialised once. The reload is skipped only when the screen is initialised, the
    ''' grid is not dirty and the cache is still valid, so the first show always loads.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(ByVal sender As System.Object, ByVal e As System.EventArgs)
      If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
      If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid Then Exit Sub
      _cfg.DataBinder.Refresh_Grid()
      _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
    End Sub

  End Class
End Namespace
