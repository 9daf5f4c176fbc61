' Sets up and drives the ClientPrice.Details screen. Initialise builds the Fields, DataBinder,
' BusinessLogic, Controller and View parts, and reuses them on later calls. ShowScreen clears
' cached filter items and grid data and then calls Refresh. Refresh decides whether the content
' panel is shown, loads the ClientPrice grids and permissions, and expands or collapses the filter
' panel. IsInitialised and IsFilterButtonClicked carry state between calls, so the first Refresh
' behaves differently from later ones. Errors in Initialise and Refresh become an abort-and-close
' that is reported to the main form.
Option Explicit On
Option Infer Off

Imports QUAVIRA.Main

Imports CloudStreet.WinForms.Constants

Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.Reporting
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Tabs
Imports QUAVIRA.Common.Helpers

Namespace ClientPrice.Details
Public Class Configuration
  Inherits CloudStreet.WinForms.Base.Configuration

  ''' <summary>
  ''' These are created in Initialise and kept for the life of this object; a second Initialise
  ''' reuses them rather than building new ones.
  ''' </summary>
  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller

  ''' <summary>
  ''' Stays False until ShowScreen has finished its first Refresh, so that first Refresh always
  ''' reloads the main filters.
  ''' </summary>
  Public Property IsInitialised() As Boolean = False
  ''' <summary>
  ''' Refresh only ever sets this to True and copies it into IsContentShowing, so once set it keeps
  ''' content showing on later refreshes with valid filters.
  ''' </summary>
  Public Property IsFilterButtonClicked() As Boolean = False
  ''' <summary>
  ''' Holds the interface passed to Initialise, cast to the concrete type; Refresh reads its
  ''' spawn-call flags.
  ''' </summary>
  Public Property SpawnParameters() As SpawnParameters

#Region "References"
  ''' <summary>
  ''' Looked up by id on every access instead of being cached, so it always reflects the content
  ''' panel currently in the screen panel.
  ''' </summary>
  Friend ReadOnly Property Screen As Object
    Get
      Return ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
    End Get
  End Property

  Friend ReadOnly Property BusinessLogic() As BusinessLogic
    Get
      Return _businessLogic
    End Get
  End Property

  Friend ReadOnly Property DataBinder() As DataBinder
    Get
      Return _dataBinder
    End Get
  End Property

  ''' <summary>
  ''' Returns Nothing until Initialise has run, which is why SelectNext and SelectPrevious check it
  ''' first.
  ''' </summary>
  Friend ReadOnly Property Fields() As Fields
    Get
      Return _fields
    End Get
  End Property

#End Region

#Region "Business Methods"


  ''' <summary>
  ''' True only when the focused control in the content panel is named exactly "CancelButton".
  ''' </summary>
  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      Return (Screen.ActiveControl.Name = "CancelButton")
    End Get
  End Property


#End Region

#Region "Methods"
  Public Overrides Sub Initialise(ByVal spawnParams As CloudStreet.WinForms.Interfaces.ISpawnParameters)
    Me.SpawnParameters = DirectCast(spawnParams, SpawnParameters)
    IsInitialised = False
    ' Abort state is cleared first, so the Finally block below reacts only to failures from this
    ' run.
    ClearAbortAndClose()
    ScreenName = "ClientPrice.Details"
    ScreenTitle = "Exception Prices"
    Try

      ' Each part is created only when absent, so a repeat Initialise keeps the same Controller
      ' and its handlers are not attached twice. Controller must come after Fields and
      ' BusinessLogic because its constructor reads both.
      _fields = If(_fields, New Fields(Me))
      _dataBinder = If(_dataBinder, New DataBinder(Me))
      _businessLogic = If(_businessLogic, New BusinessLogic(Me))
      _controller = If(_controller, New Controller(Me))
      _view = If(_view, New View(Me))
      Fields.Tabs.SelectDefaultTab()
      _view.Initialise()

    Catch ex As ScreenDataException
      ' Screen data errors keep their own error type and user message; any other exception is
      ' recorded as Unexpected with the exception attached.
      SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ErrorType.Unexpected, Nothing, ex)
    Finally
      ' Runs whether or not an exception was caught, and reports to the main form whenever either
      ' catch set the abort flag.
      If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
    End Try

  End Sub

  ''' <summary>
  ''' Applies the configured permission type to each action button listed, to the ClientPrice tab
  ''' and to each filter control, one after another.
  ''' </summary>
  Public Overrides Sub ApplyInitialPermissions()
    With Fields
      .AddClientPriceButton.ControlPermissions.ApplyPermissionType()
      .AddSalesOrder_GenerateButton.ControlPermissions.ApplyPermissionType()
      .ExportClientPrice_ClientReportButton.ControlPermissions.ApplyPermissionType()
      .ExportClientPrice_InternalReportButton.ControlPermissions.ApplyPermissionType()
      .ClientPriceTab.ControlPermissions.ApplyPermissionType()
      .ClientPriceSaveButton.ControlPermissions.ApplyPermissionType()
      .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
      .ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()
      .ClientPriceGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .SupplierIDFilterSelector.ControlPermissions.ApplyPermissionType()
      .IsAgencyFilterCheckBox.ControlPermissions.ApplyPermissionType()
      .IsVindiesFilterCheckBox.ControlPermissions.ApplyPermissionType()
      .IsAgencyOrVindiesFilterCheckBox.ControlPermissions.ApplyPermissionType()
      .IsNotAgencyAndNotVindiesFilterCheckBox.ControlPermissions.ApplyPermissionType()
      .ProductTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .ProductCategoryIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .ProductSubCategoryIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .IsOrganicFilterCheckBox.ControlPermissions.ApplyPermissionType()
      .IsBiodynamicFilterCheckBox.ControlPermissions.ApplyPermissionType()
      .IsFineWineFilterCheckBox.ControlPermissions.ApplyPermissionType()
      .IsSparklingFilterCheckBox.ControlPermissions.ApplyPermissionType()
      .IsVegetarianFilterCheckBox.ControlPermissions.ApplyPermissionType()
      .IsVeganFilterCheckBox.ControlPermissions.ApplyPermissionType()
      .ProducerIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .ProductIDFilterSelector.ControlPermissions.ApplyPermissionType()
      .MinProductStrengthFilterTextBox.ControlPermissions.ApplyPermissionType()
      .MaxProductStrengthFilterTextBox.ControlPermissions.ApplyPermissionType()
      .AccountManagerUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  Public Overrides Sub ShowScreen()

    Fields.Tabs.SuspendDrawing()

    ' Event suppression is switched on while the cached combo items and both grids are cleared,
    ' and switched off again before Refresh reloads them.
    CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
    FILTER_PANEL_DATA.ClientPriceGroupID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.ProducerID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM = Nothing
    ClientPriceGrid_DATA.CacheItem = Nothing
    Fields.ClientPriceGrid.Clear()
    ClientPrice_InternalGrid_DATA.CacheItem = Nothing
    Fields.ClientPrice_InternalGrid.Clear()
    CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

    Refresh()

    ' Set only after the first Refresh, so that run sees IsInitialised as False and takes the
    ' first-visit paths.
    IsInitialised = True

  End Sub

  Public Overrides Sub Refresh()

    Try

      ' The filter reload below is skipped only when the screen is initialised, the binder is not
      ' dirty and the filter panel data is valid. For example, initialised, clean and valid skips
      ' it, while a dirty binder or invalid filter data forces RefreshMainFilters.
      Fields.Tabs.SuspendDrawing()

      ' If we have not initialised this screen or forced a refresh then refresh data.
      If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then _dataBinder.RefreshMainFilters()


      ' AndAlso binds tighter than OrElse, so content is hidden when the filters are invalid, or
      ' on a first visit without a spawn call value. For example, opening from the menu with no
      ' value sets IsContentShowing to False and selects the default tab without focusing it.
      If (Not _dataBinder.Filters_IsValid OrElse Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then

        ' No data to show or first time into the screen and we are not wanting to load data.
        ' Potentially this could also be a refresh in which case the content panel has alreay been hidden and disabled so it will just pass through.
        IsContentShowing = False
        Fields.Tabs.SelectDefaultTab(False)

      Else

        ' Only populate if its a Load Button process (called from the main menu click) or the Filter process has been run (called from the Filter button).
        If SpawnParameters.HasVisibleFilterSpawnCallValue Then
          ' Refresh never clears this flag, so a visible filter spawn call keeps content showing
          ' from then on.
          IsFilterButtonClicked = True
        End If
        IsContentShowing = IsFilterButtonClicked

      End If

      ' Show / Hide the Content Panel
      SetContentPanelVisibility(IsContentShowing)

      ' Only the ClientPrice tab has work here. Its grids are loaded only while content is
      ' showing, but its permissions are refreshed either way.
      Select Case Fields.Tabs.SelectedTab
        Case "ClientPrice"

          If IsContentShowing Then
            _businessLogic.RefreshGrids_ClientPriceTab(Nothing, Nothing)
          End If
          _businessLogic.ClientPrice_RefreshControlPermissions(UserInteractionType.Refresh)

        Case Else

      End Select

      ' Scroll filter panel to starting position (useful for small screens when these values are pre selected).
      ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

      ' Refresh the state items.
      _businessLogic.RefreshState()

      ' Select the correct control.
      SelectInitialControl()

      ' Menu items are refreshed only when RENNONOR.IsRefreshMenuCount is true.
      If Common.Helpers.RENNONOR.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

      ' Show Filter or Content Panel.
      If Me.IsContentShowing AndAlso CloudStreet.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
        ' The filter panel is collapsed only when content is showing and auto-collapse is enabled;
        ' otherwise it is expanded. IsContentShowing is passed through in both cases.
        CloudStreet.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
      Else
        CloudStreet.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
      End If

      Fields.Tabs.ResumeDrawing()

    Catch ex As ScreenDataException
      SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ErrorType.Unexpected, Nothing, ex)
    Finally
      ' On abort, the binder's dirty flag is cleared and the ClientPrice permissions are refreshed
      ' before the main form is told of the critical error.
      If IsAbortAndClose Then
        DataBinder.IsDirty = False
        BusinessLogic.ClientPrice_RefreshControlPermissions(UserInteractionType.Refresh)
        My.Forms.MainForm.ScreenCriticalError(Me)
      End If
    End Try

  End Sub

  Public Overrides Function GetScreenView() As LayoutPanel
    ' Needs Initialise to have created _view first.
    Return _view.CreateScreen
  End Function

  Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
    ' Key handling is left entirely to BusinessLogic.
    _businessLogic.KeyDown(key)
  End Sub

#Region "Select Controls"

  Public Overrides Sub SelectNext()
    ' The guards make these calls do nothing before Initialise has built Fields and its tabs.
    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
  End Sub


  Public Overrides Sub SelectPrevious()
    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
  End Sub

  ''' <summary>
  ''' Falls back to the first filter control when no InitialControl is set.
  ''' </summary>
  Public Overrides Sub SelectInitialControl()
    If InitialControl IsNot Nothing Then
      InitialControl.Focus()
      InitialControl.Select()
    Else
      SelectFirstFilter()
    End If
  End Sub

  Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
    ' Moves through tab stops inside nested containers of the content panel, wrapping from the
    ' last back to the first.
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SelectFirstFilter()
    ' Starts from the collapse button and moves forward with wrap, so focus lands on the first tab
    ' stop after it in the expanded filter panel.
    ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(ctl:=Fields.FilterPanelCollapseButton, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

#End Region

  ''' <summary>
  ''' The collapse button is enabled only while content is visible, so the filter panel cannot be
  ''' collapsed when the content panel is hidden.
  ''' </summary>
  Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
    With Fields
      Dim panelCore As LayoutPanel = CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
      If panelCore Is Nothing Then ' Happens if they decide to close it!
        Exit Sub
      End If
      panelCore.Visible = isVisible
      If isVisible Then
        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      Else
        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
      End If
    End With
  End Sub

#End Region

End Class
End Namespace
