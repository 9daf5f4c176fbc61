' Sets up and drives the pick list details screen. Initialise creates one each of Fields,
' CustomMethods, DataBinder, BusinessLogic, Controller and View, passing each the Configuration so
' they share its state. Controller connects control events to BusinessLogic handlers. The host
' then calls ShowScreen, which clears data caches, runs the first Refresh and only afterwards sets
' IsInitialised, so that first Refresh takes the full reload path. Refresh reloads controls and
' filters when needed, shows or hides the content panel, refreshes the selected tab, and sends any
' failure through SetAbortAndClose to the main form's ScreenCriticalError. State is a read-only
' set of four flags.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers

Imports QUAVIRA.Main.Screens.PickList.Details.SpawnParameters

Namespace PickList.Details

  Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    ''' <summary>
    ''' Initialise creates these at most once per Configuration and reuses them when it runs again.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    ''' <summary>
    ''' IsFilterButtonClicked starts True, so the first Refresh with valid filters shows the content
    ''' panel without a click on the filter button.
    ''' </summary>
    Sub New()
      Me.IsInitialised = False
      Me.IsFilterButtonClicked = True
    End Sub

    ''' <summary>
    ''' These members are declared Shadows, so code that holds this object as the base Configuration
    ''' type reaches the base members, not these.
    ''' </summary>
    Public Shadows Property IsInitialised As Boolean
    Public Shadows Property IsFilterButtonClicked As Boolean

    Public Shadows Property SpawnParameters As SpawnParameters

    Friend Shadows Property CustomMethodResult As Common.Structures.ICustomMethodResult

    ''' <summary>
    ''' No type is declared, so this is typed Object and calls on it such as ActiveControl are
    ''' resolved at run time. The content panel is looked up by id on every call.
    ''' </summary>
    Friend Shadows ReadOnly Property Screen
      Get
        Return Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
      End Get
    End Property

    Friend Shadows ReadOnly Property BusinessLogic As BusinessLogic
      Get
        Return _businessLogic
      End Get
    End Property

    Friend Shadows ReadOnly Property DataBinder As DataBinder
      Get
        Return _dataBinder
      End Get
    End Property

    Friend Shadows ReadOnly Property Fields As Fields
      Get
        Return _fields
      End Get
    End Property

    ''' <summary>
    ''' True only when the focused control inside the content panel has the exact name
    ''' "CancelButton".
    ''' </summary>
    Friend Shadows ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return (Me.Screen.ActiveControl.Name = "CancelButton")
      End Get
    End Property

    Friend Shadows ReadOnly Property CustomMethods As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property

    ''' <summary>
    ''' Resets IsInitialised so the next Refresh repeats the full reload and PostInitialise. A
    ''' ScreenDataException passes its own error type and user message to SetAbortAndClose. Any
    ''' other exception is recorded with the Exception error type. The Finally block reports to the
    ''' main form only if an abort was set.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
      Me.SpawnParameters = spawnParameters
      Me.IsInitialised = False

      ' Clears any earlier abort, so the Finally block reports only failures from this run.
      Me.ClearAbortAndClose()

      ScreenName = "PickList.Details"
      ScreenTitle = "Pick List Items"

      Try
        ' create the objects
        If _fields Is Nothing Then
          _fields = New Fields(Me)
        End If
        If _customMethods Is Nothing Then
          _customMethods = New CustomMethods(Me)
        End If
        If _dataBinder Is Nothing Then
          _dataBinder = New DataBinder(Me)
        End If
        If _businessLogic Is Nothing Then
          _businessLogic = New BusinessLogic(Me)
        End If
        ' Controller must come after Fields and BusinessLogic, because its constructor reads both
        ' to wire events.
        If _controller Is Nothing Then
          _controller = New Controller(Me)
        End If
        If _view Is Nothing Then
          _view = New View(Me)
        End If

        ' call user code for initialisation
        _customMethods.Initialise()

        ' set the initial state of the tabs
        Me.Fields.Tabs.SelectDefaultTab(True)

        ' set initial visibility etc. of panels, tabs and buttons
        _view.Initialise()

      Catch ex As ScreenDataException
        SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, Nothing, ex)

      Finally
        If Me.IsAbortAndClose Then
          CType(My.Forms.MainForm, MainForm).ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Only the controls listed here get their permission type applied. The cancel buttons and
    ''' filter panel buttons are not touched.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Me.Fields
        .NotesTextBox.ControlPermissions.ApplyPermissionType()
        .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ConfirmPickListButton.ControlPermissions.ApplyPermissionType()
        .DiscardPickListButton.ControlPermissions.ApplyPermissionType()
        .ViewStock_MovementButton.ControlPermissions.ApplyPermissionType()
        .MainTab.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .NotesTab.ControlPermissions.ApplyPermissionType()
        .NotesSaveButton.ControlPermissions.ApplyPermissionType()
        .PickListItemReportTab.ControlPermissions.ApplyPermissionType()
        .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
        .ProductIDFilterSelector.ControlPermissions.ApplyPermissionType()
        .ProductTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ProductCategoryIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ProductSubCategoryIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .IsOrganicFilterCheckBox.ControlPermissions.ApplyPermissionType()
        .IsBiodynamicFilterCheckBox.ControlPermissions.ApplyPermissionType()
        .IsFineWineFilterCheckBox.ControlPermissions.ApplyPermissionType()
        .IsSparklingFilterCheckBox.ControlPermissions.ApplyPermissionType()
        .IsVegetarianFilterCheckBox.ControlPermissions.ApplyPermissionType()
        .IsVeganFilterCheckBox.ControlPermissions.ApplyPermissionType()
        .HasStockFilterCheckBox.ControlPermissions.ApplyPermissionType()
        .IsNotZeroFilterCheckBox.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    ''' <summary>
    ''' Drawing is resumed inside Refresh, at the end of its Try block.
    ''' </summary>
    Public Overrides Sub ShowScreen()

      Me.Fields.Tabs.SuspendDrawing()

      ' this is a faster way of clearing the data caches
      ' by temporarily setting WFSV.IsSuppressEvents to True
      '(This does mean, however, that anything hooked onto the events won't be executed, so this needs to be taken into account across all screens)
      WFSV.IsSuppressEvents = True
      ' Events stay suppressed while the caches and the grid are cleared, so handlers attached to
      ' those changes do not run.
      SCREENDATA.CacheItem = Nothing
      FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = Nothing
      Grid_DATA.CacheItem = Nothing
      ' clear grids
      Me.Fields.Grid.Clear()
      ' Events are turned back on before Refresh, so changes made during the refresh raise their
      ' events as usual.
      WFSV.IsSuppressEvents = False

      Refresh()
      ' Initial control values are set after Refresh has loaded the data, and before the screen
      ' counts as initialised.
      Me.DataBinder.SetControlInitialValues()

      ' Set last, so the Refresh above ran with IsInitialised False. That forces both reloads and
      ' PostInitialise.
      Me.IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

      Try
        Me.Fields.Tabs.SuspendDrawing()
        ' The condition equals "not initialised, or dirty, or ScreenData invalid". For example,
        ' with IsInitialised True and IsDirty False, controls reload only if ScreenData is
        ' invalid. With IsDirty True they always reload.
        If Not (Me.IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not ScreenData.IsValid Then
          _dataBinder.RefreshControls()
        End If

        ' Uses the same rule as above, but checks filter panel data against the current Fields.
        If Not (Me.IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
          _dataBinder.RefreshMainFilters()
        End If

        ' Invalid filters always hide the content and return to the default tab. Valid filters
        ' show it only if IsFilterButtonClicked is set.
        If Not _dataBinder.Filters_IsValid() Then
          Me.IsContentShowing = False
          Me.Fields.Tabs.SelectDefaultTab()
        Else
          Me.IsContentShowing = Me.IsFilterButtonClicked
        End If
        Me.SetContentPanelVisibility(Me.IsContentShowing)

        ' PostInitialise runs only on a refresh before initialisation completes. A result that
        ' carries a message is thrown, so it reaches the ScreenDataException handler and aborts
        ' the screen.
        If Not Me.IsInitialised Then
          ' add user code
          Me.CustomMethodResult = _customMethods.PostInitialise()
          ' return custom method result
          If Me.CustomMethodResult.HasMessage Then
            Throw New ScreenDataException(Me.CustomMethodResult)
          End If
        End If

        ' Tab names that match no case are skipped. On Main, permissions refresh even while the
        ' content is hidden, but grids load only when it is showing. The report binds and displays
        ' only when the content is showing.
        Select Case Me.Fields.Tabs.SelectedTab
          Case "Main"
            If Me.IsContentShowing Then
              _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
            End If
            _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.NotSet)

          Case "Notes"
            _businessLogic.Notes_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.NotSet)

          Case "PickListItemReport"
            If Me.IsContentShowing Then
              _dataBinder.PickListItemReportTab_BindReport()
              _view.DisplayPickListItemReportReportPanel()
            End If
        End Select

        'Set the SubTitle
        Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle

        'make sure that the Filter Panel is scrolled to the beginning (else it looks silly!)
        Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

        ' refresh Business Layers state
        _businessLogic.RefreshState()

        ' select initial control if necessary
        Me.SelectInitialControl()

        ' refresh the Main Window menu items
        If RENNONOR.IsRefreshMenuCount Then
          CType(My.Forms.MainForm, MainForm).RefreshMenuItems()
        End If

        ' Collapses only when the content is showing and auto-collapse is on. Otherwise the filter
        ' panel is expanded, with the same visibility flag passed in.
        If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
          Base.App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
        Else
          App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
        End If

        ' Reached only when no exception occurred.
        Me.Fields.Tabs.ResumeDrawing()

      Catch ex As ScreenDataException
        SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, Nothing, ex)

      Finally
        ' Before reporting the error, clears the dirty flag and recomputes Main tab permissions.
        If Me.IsAbortAndClose Then
          Me.DataBinder.IsDirty = False
          Me.BusinessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.NotSet)
          CType(My.Forms.MainForm, MainForm).ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Depends on Initialise having created the View.
    ''' </summary>
    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen()
    End Function

    ''' <summary>
    ''' All key handling goes to BusinessLogic.
    ''' </summary>
    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' The guards allow this call before Initialise has created Fields or Tabs.
    ''' </summary>
    Public Overrides Sub SelectNext()
      If Me.Fields IsNot Nothing Then
        If Me.Fields.Tabs IsNot Nothing Then
          Me.Fields.Tabs.SelectNext()
        End If
      End If
    End Sub

    Public Overrides Sub SelectPrevious()
      If Me.Fields IsNot Nothing Then
        If Me.Fields.Tabs IsNot Nothing Then
          Me.Fields.Tabs.SelectPrevious()
        End If
      End If
    End Sub

    ''' <summary>
    ''' A set InitialControl takes priority. Otherwise focus goes to the first filter control.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      If Me.InitialControl IsNot Nothing Then
        Me.InitialControl.Focus()
        Me.InitialControl.Select()
      Else
        SelectFirstFilter()
      End If
    End Sub

    ''' <summary>
    ''' Moves only between tab stops, searches nested containers, and wraps from the last control
    ''' back to the first.
    ''' </summary>
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      Call Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    ''' <summary>
    ''' Starting the search from the content panel itself gives focus to its first tab stop. A
    ''' NonMaskedTextBox that receives focus then has its selection reset.
    ''' </summary>
    Friend Sub SelectFirstControl()
      Call Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      If TypeOf Me.Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
        CType(Me.Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If
    End Sub

    ''' <summary>
    ''' Searches forward in the expanded filter panel, starting after the collapse button, so focus
    ''' lands on the control that follows it and wraps if needed.
    ''' </summary>
    Friend Sub SelectFirstFilter()
      CType(ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' If the main form's dock has no content panel, nothing changes, including the collapse
    ''' button's permission.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
      With Me.Fields
        Dim layoutPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)

        If layoutPanel Is Nothing Then
          Exit Sub
        End If

        ' The collapse button is enabled while content shows and invisible while it is hidden, so
        ' the filter panel can only be collapsed when there is content to show.
        CType(layoutPanel, Control).Visible = isVisible
        If isVisible Then
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        Else
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Invisible
        End If
      End With
    End Sub

  End Class

  ''' <summary>
  ''' The flags are set only through the constructor. A default State has all four flags False.
  ''' </summary>
  Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property IsNotUnconfirmed As Boolean
    Public ReadOnly Property IsUnconfirmed As Boolean

    Public Sub New(Add As Boolean, Edit As Boolean, IsNotUnconfirmed As Boolean, IsUnconfirmed As Boolean)
      _Add = Add
      _Edit = Edit
      _IsNotUnconfirmed = IsNotUnconfirmed
      _IsUnconfirmed = IsUnconfirmed
    End Sub
  End Structure


  ''' <summary>
  ''' Keeps no reference after construction. It only attaches handlers, so they stay in place for as
  ''' long as the controls exist.
  ''' </summary>
  Public Class Controller

    Public Sub New(ByVal config As Configuration)

      With config

        ' wire up the events
        AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        ' Both cancel buttons share one handler.
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.NotesSaveButton.Click, AddressOf .BusinessLogic.NotesSaveButton_Click
        AddHandler .Fields.NotesCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.ConfirmPickListButton.Click, AddressOf .BusinessLogic.ConfirmPickListButton_Click
        AddHandler .Fields.DiscardPickListButton.Click, AddressOf .BusinessLogic.DiscardPickListButton_Click
        AddHandler .Fields.ViewStock_MovementButton.Click, AddressOf .BusinessLogic.VIEWSTOCK_MOVEMENTBUTTON_Click

        AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
        AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
        AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick

        ' Pressing Enter in the search box, product selector or any filter combo box also runs the
        ' filter button handler. The check boxes have no Enter handler.
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

        AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
        AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ProductIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ProductIDFilterSelector_TextChanged
        AddHandler .Fields.ProductIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ProductIDFilterSelector_Button_Click
        AddHandler .Fields.ProductIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ProductCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductCategoryIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ProductCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ProductSubCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductSubCategoryIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ProductSubCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.IsOrganicFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsOrganicFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.IsBiodynamicFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsBiodynamicFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.IsFineWineFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsFineWineFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.IsSparklingFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsSparklingFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.IsVegetarianFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVegetarianFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.IsVeganFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVeganFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.HasStockFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasStockFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.IsNotZeroFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotZeroFilterCheckBox_ToggleStateChanged

        ' NotesTextBox is the only input outside the filter panel with a change handler here.
        AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged

      End With

    End Sub
  End Class

End Namespace
