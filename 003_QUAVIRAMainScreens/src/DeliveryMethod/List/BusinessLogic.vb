' Handles user actions on the delivery-method list screen: adding or editing a delivery method,
' keyboard shortcuts, the filter panel buttons, the active-filter checkbox and grid reloads. Every
' handler reads and changes state held on the shared Configuration, such as Fields, DataBinder and
' IsFilterButtonClicked. The filter handlers clear Grid_DATA.CacheItem and call
' Configuration.Refresh. Refresh then decides whether the content panel shows and calls
' RefreshGrids_GridTab for the Grid tab. KeyDown and the checkbox handler turn any exception into
' SetAbortAndClose, then call ScreenCriticalError once the abort flag is set.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Constants.View
Imports CloudStreet.WinForms.Security
Imports S = QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.DeliveryMethod.Details
Imports MF = QUAVIRA.Main.MainForm

Namespace DeliveryMethod.List

  Public Class BusinessLogic

    ''' <summary>
    ''' The owning screen Configuration, which creates this object once in Initialise and hands in
    ''' itself.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ' Click Events
    Public Sub ADDDELIVERYMETHODBUTTON_Click( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs _
     )
      With _cfg.Fields
        ' Empty spawn parameters carry no DeliveryMethodID, so the details screen opens as a new
        ' entry, unlike the grid edit path, which passes the row's ID.
        App.MainForm.OpenScreen(GetType(Details.Configuration), New Details.SpawnParameters(), False)
      End With
    End Sub

    ' Key Down Event
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
      Try
        With _cfg
          ' F11 and Alt+C end the handler straight away and take no action on this screen.
          If e.KeyCode = System.Windows.Forms.Keys.F11 Then
            Return
          End If
          If e.Alt And e.KeyCode = System.Windows.Forms.Keys.C Then
            Return
          End If
          If e.KeyCode = System.Windows.Forms.Keys.F4 Then
            ' F4 does not toggle the panel itself; a zero-width expanded filter column means the
            ' panel is collapsed, so the expand button is highlighted, otherwise the collapse
            ' button.
            If App.MainForm.ScreenDock.GetColumnByLayoutPanel(EXPANDED_FILTER_PANEL).Width = 0 Then
              _cfg.Fields.FilterPanelExpandButton.Highlight()
            Else
              _cfg.Fields.FilterPanelCollapseButton.Highlight()
            End If
            Return
          End If
          If e.Alt And e.KeyCode = System.Windows.Forms.Keys.F Then
            ' Alt+F filters only while the filter button has FullControl, so the shortcut obeys
            ' the same permission that IsActiveFilterCheckBox_ToggleStateChanged sets on the
            ' button.
            If _cfg.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.FullControl Then
              _cfg.Fields.FilterPanelFilterButton.Select()
              _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
            End If
            Return
          End If
          If e.Alt And e.KeyCode = System.Windows.Forms.Keys.L Then
            ' Alt+L follows the same rule as Alt+F, using the clear button's permission.
            If _cfg.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.FullControl Then
              _cfg.Fields.FilterPanelClearButton.Select()
              _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If
            Return
          End If
        End With
      Catch ex As S.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        ' Unexpected exceptions are reported as error type 19 with the exception itself, whereas
        ' ScreenDataException passes its own type, message and user text.
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        ' Checked in Finally so that an abort flag set by either catch reaches
        ' ScreenCriticalError.
        If _cfg.IsAbortAndClose Then MF.ScreenCriticalError(_cfg, Nothing)
      End Try
    End Sub

    Public Sub RefreshGrids_GridTab( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs _
     )
      ' The grid is initialised lazily, on its first refresh.
      If Not _cfg.Fields.Grid.IsInitialised Then
        _cfg.Fields.Grid.Initialise()
      End If
      ' A reload is skipped only when the screen is initialised, the grid is not dirty and
      ' Grid_DATA is valid; ShowScreen sets IsInitialised only after its Refresh, so the first
      ' display always reloads.
      If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid Then Return
      ' Refresh the Grid
      _cfg.DataBinder.Refresh_Grid()
      ' After a reload, the grid's dependency permission is raised to FullControl.
      _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.FullControl
    End Sub

    ' Button Click Events
    Public Sub Grid_ButtonClick( _
                ByVal sender As System.Object, _
                ByVal buttonName As String, _
                ByVal row As GridRow _
      )
      With _cfg.Fields
        Select Case buttonName
          Case "GRID_EDITDELIVERYMETHODBUTTON"
            ' Rows without a DeliveryMethodID are ignored instead of opening an empty details
            ' screen.
            If row.Value(Fields.Grid_Columns.DeliveryMethodID) Is Nothing Then Return
            App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.DeliveryMethod.Details.Configuration),
                    New QUAVIRA.Main.Screens.DeliveryMethod.Details.SpawnParameters _
                    With {.DeliveryMethodID = row.Value(Fields.Grid_Columns.DeliveryMethodID)}, False)
        End Select
      End With
    End Sub

    ' Grid Double Click Event
    Friend Sub Grid_RowDoubleClick( _
                ByVal sender As System.Object, _
                ByVal row As GridRow _
      )
      With _cfg.Fields
        ' A double-click acts as the edit button when that button has FullControl, or when it is
        ' Modal but is not a data action and is not currently modal.
        If Fields.Grid_Columns.EditDeliveryMethodButton.ControlPermissions.CurrentPermissionType = PermissionType.FullControl OrElse
           (Fields.Grid_Columns.EditDeliveryMethodButton.ControlPermissions.CurrentPermissionType = PermissionType.Modal AndAlso Not Fields.Grid_Columns.EditDeliveryMethodButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditDeliveryMethodButton.ControlPermissions.IsModal) Then
          Grid_ButtonClick(sender, "GRID_EDITDELIVERYMETHODBUTTON", row)
        End If
      End With
    End Sub

    ' Filter Button Clicked
    Public Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      With _cfg.Fields
        ' Setting the flag before Refresh makes Refresh show the content panel, provided the
        ' filters are valid.
        Grid_DATA.CacheItem = Nothing
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()
      End With
    End Sub

    ' Clear Filter Button Clicked
    Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing
        ' Fresh spawn parameters drop any values the screen was opened with, and IsActive is
        ' re-checked. With the flag False, Refresh hides the content until Filter is pressed
        ' again.
        _cfg.SpawnParameters = New SpawnParameters
        .IsActiveFilterCheckBox.IsChecked = True
        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()
      End With
    End Sub

    ' Collapse Filter Button Clicked
    Public Sub CollapseFilterButton_Click( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs _
     )
      ' After collapsing, focus moves forward from the content panel's first control, so it lands
      ' on a tab-stop control in the content.
      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      ' Now set the focus to an actual control on the screen. 
      ' The next control after the collapse filter button will Do.
      _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CONTENT_PANEL, Nothing), System.Windows.Forms.TableLayoutPanel).Controls(0), True)
    End Sub

    ' Expand Filter Button Clicked
    Public Sub ExpandFilterButton_Click( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs _
      )
      ' After expanding, focus goes to the first tab-stop control after the collapse button.
      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      ' Now set the focus to the first Filter on the screen. 
      ' The next control after the expand filter button will Do.
      _cfg.SelectFirstFilter()
    End Sub

    ' IsActiveFilterCheckBox ToggleStateChanged Event
    ' IsActive Filter CheckBox Clicked
    Public Sub IsActiveFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields
          ' The filter button is usable only while the filters are valid; Alt+F checks this same
          ' permission.
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullControl
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If
          Grid_DATA.CacheItem = Nothing
          ' Once the screen is initialised, changing the checkbox hides the results and clears the
          ' flag, so the grid stays hidden until Filter is pressed. During setup, the visibility
          ' is left unchanged.
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With
      Catch ex As S.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MF.ScreenCriticalError(_cfg, Nothing)
      End Try
    End Sub

  End Class

End Namespace
