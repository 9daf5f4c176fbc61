Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Layout.Screens

Namespace RemoteServer.List
	''' <summary>
	''' Handlers of the remote server list: Add and the row edit button open the editor, and a
	''' saved editor reloads the grid.
	''' </summary>
	Public Class BusinessLogic

		''' <summary>
		''' The list configuration, which gives access to Fields, DataBinder and IsInitialised and
		''' also supplies the abort-and-close calls.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' Has no body, so keys forwarded by Configuration.KeyDown have no effect on this screen.
		''' </summary>
		Public Sub KeyDown(e As KeyEventArgs)
		End Sub

		''' <summary>
		''' Initialises the grid once. It then reloads the rows on the first refresh, before
		''' ShowScreen sets IsInitialised, or whenever Grid_DATA reports its cache invalid. Other
		''' refreshes keep the rows already shown.
		''' </summary>
		Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
			If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
			If Not _cfg.IsInitialised OrElse Not Grid_DATA.IsValid Then
				_cfg.DataBinder.Refresh_Grid()
				_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
			End If
		End Sub

		''' <summary>
		''' Opens the editor with Nothing, so it starts in add mode. A ScreenDataException passes on
		''' its own error type and messages, while any other exception is reported with type 19. In
		''' both cases, the Finally raises the critical error once the screen is flagged to abort.
		''' </summary>
		Public Sub AddRemoteServerButton_Click(sender As Object, e As EventArgs)
			Try
				OpenEditor(Nothing)
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
			Try
				Select Case buttonName
					Case GRID_EDITREMOTESERVERBUTTON
						' Passes the row's RemoteServerID column as the ID, so the editor opens
						' the existing server.
						OpenEditor(CType(row.Value(Fields.Grid_Columns.RemoteServerID), Integer?))
				End Select
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
			' Edits on double-click only when the edit button column is currently enabled, so
			' double-click obeys the same permission as the button.
			If Fields.Grid_Columns.EditRemoteServerButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then Grid_ButtonClick(sender, GRID_EDITREMOTESERVERBUTTON, row)
		End Sub

		''' <summary>
		''' Opens the editor on a server (Nothing adds one) and reloads the list unless it was cancelled.
		''' </summary>
		Private Sub OpenEditor(remoteServerID As Integer?)
			Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters With {.RemoteServerID = remoteServerID})
			' The list reloads unless the editor was cancelled. A cancel still reloads when the
			' editor reported a row version validation.
			If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
				' Drops the cached rows before Refresh, so the grid is loaded again instead of
				' reusing them.
				Grid_DATA.CacheItem = Nothing
				_cfg.Refresh()
			End If
		End Sub

		''' <summary>
		''' Re-applies the permissions of the add button and the grid tab after each refresh.
		''' </summary>
		Public Sub RefreshState()
			With _cfg.Fields
				.AddRemoteServerButton.ControlPermissions.ApplyPermissionType()
				.GridTab.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

	End Class
End Namespace
