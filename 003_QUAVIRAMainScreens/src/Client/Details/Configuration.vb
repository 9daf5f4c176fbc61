' Builds and drives the client details screen by creating its helper objects (fields, data binder,
' business logic, controller and view), each given a reference back to this object so they share
' its flags and data. Initialise must run first: it resets the flags, creates any missing helpers,
' selects the default tab and initialises the view. ShowScreen then discards cached data and grid
' rows with events suppressed, calls Refresh and records the controls' initial values. Refresh
' reloads controls only when needed, updates the selected tab, and then sets the subtitle, state,
' focus and tab counts. Any failure in Initialise or Refresh ends in the abort-and-close path.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Main.Screens.Client.Details.UserInteraction
Namespace Client.Details
Public Class Configuration

  Inherits CloudStreet.WinForms.Base.Configuration


  ''' <summary>
  ''' Helpers are created in Initialise only when still Nothing, so a later Initialise reuses the
  ''' same instances.
  ''' </summary>
  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller

#Region " State" 

  ''' <summary>
  ''' Stays False until the end of ShowScreen, so the Refresh that ShowScreen calls always reloads
  ''' the controls.
  ''' </summary>
  Public Property IsInitialised As Boolean = False
  ''' <summary>
  ''' True only while Refresh may be rebuilding the contact tab filters.
  ''' </summary>
  Public Property IsScreenTabFilterRefreshInProgress As Boolean = False

  ''' <summary>
  ''' While False, the next Refresh on the Contact tab rebuilds the filters even if the filter data
  ''' is still valid. Initialise sets it back to False.
  ''' </summary>
  Public Property ContactTab_IsInitialised As Boolean = False

#End Region ' State

  Public Property SpawnParameters As SpawnParameters

#Region " Objects"

  ''' <summary>
  ''' Has no As clause, so it returns Object and calls such as ActiveControl and SelectNextControl
  ''' on it are late bound. The content panel is looked up again on each access.
  ''' </summary>
  Friend ReadOnly Property Screen
    Get
      Return Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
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

  Friend ReadOnly Property Fields() As Fields
    Get
      Return _fields
    End Get
  End Property

#End Region ' Objects


#Region " Buttons"

  ''' <summary>
  ''' True only when the Name of the content panel's active control is exactly "CancelButton".
  ''' </summary>
  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

#End Region ' Buttons


#Region " Screen Overrides"

  Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
    Me.SpawnParameters = spawnParameters
    ' Both flags are reset so that the first Refresh after a new spawn reloads the controls and
    ' rebuilds the contact filters.
    Me.IsInitialised = False
    Me.ContactTab_IsInitialised = False
    ' Clears any earlier abort, so the IsAbortAndClose check in Finally reflects only this
    ' attempt.
    ClearAbortAndClose()
    ScreenName = "Client.Details"
    ScreenTitle = "Client Details"
    Try
      ' Fields is created first because SelectDefaultTab below reads it.
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)
      Fields.Tabs.SelectDefaultTab(True)
      _view.Initialise()
    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      ' A ScreenDataException passes on its own error type, parameter text and user message. Any
      ' other exception is passed whole as the third argument.
      SetAbortAndClose(ex.ErrorType, ex.Message, ,ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose( , ,ex)
    Finally
      ' Runs after either catch, so any abort recorded above is reported to the main form.
      If IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub


  ''' <summary>
  ''' Every field and its label get ApplyPermissionType, as do the buttons, the tabs and the contact
  ''' filter checkbox. A control added to Fields gets no permissions unless it is listed here.
  ''' </summary>
  Public Overrides Sub ApplyInitialPermissions()
    With Fields
      .ClientBalanceTextBox.ControlPermissions.ApplyPermissionType()
      .ClientBalanceTextBox_Label.ControlPermissions.ApplyPermissionType()
      .ClientNameTextBox.ControlPermissions.ApplyPermissionType()
      .ClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .ClientPriceGroupIDComboBox.ControlPermissions.ApplyPermissionType()
      .ClientPriceGroupIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .ClientShortNameTextBox.ControlPermissions.ApplyPermissionType()
      .ClientShortNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .ClientTypeIDComboBox.ControlPermissions.ApplyPermissionType()
      .ClientTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
      .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
      .IsWooCommerceCheckBox.ControlPermissions.ApplyPermissionType()
      .IsWooCommerceCheckBox_Label.ControlPermissions.ApplyPermissionType()
      .IsWooCommerceGuestCheckBox.ControlPermissions.ApplyPermissionType()
      .IsWooCommerceGuestCheckBox_Label.ControlPermissions.ApplyPermissionType()
      .IsWWAgencyCheckBox.ControlPermissions.ApplyPermissionType()
      .IsWWAgencyCheckBox_Label.ControlPermissions.ApplyPermissionType()
      .KeyContactEmailTextBox.ControlPermissions.ApplyPermissionType()
      .KeyContactEmailTextBox_Label.ControlPermissions.ApplyPermissionType()
      .KeyContactNameTextBox.ControlPermissions.ApplyPermissionType()
      .KeyContactNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .KeyContactPhoneTextBox.ControlPermissions.ApplyPermissionType()
      .KeyContactPhoneTextBox_Label.ControlPermissions.ApplyPermissionType()
      .MainPhoneTextBox.ControlPermissions.ApplyPermissionType()
      .MainPhoneTextBox_Label.ControlPermissions.ApplyPermissionType()
      .AccountManagerUIDComboBox.ControlPermissions.ApplyPermissionType()
      .AccountManagerUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .CreditDaysTextBox.ControlPermissions.ApplyPermissionType()
      .CreditDaysTextBox_Label.ControlPermissions.ApplyPermissionType()
      .CreditDaysGraceTextBox.ControlPermissions.ApplyPermissionType()
      .CreditDaysGraceTextBox_Label.ControlPermissions.ApplyPermissionType()
      .CreditFromTypeIDComboBox.ControlPermissions.ApplyPermissionType()
      .CreditFromTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .CreditLimitTextBox.ControlPermissions.ApplyPermissionType()
      .CreditLimitTextBox_Label.ControlPermissions.ApplyPermissionType()
      .CreditLimitGraceTextBox.ControlPermissions.ApplyPermissionType()
      .CreditLimitGraceTextBox_Label.ControlPermissions.ApplyPermissionType()
      .DefaultDeliveryMethodIDComboBox.ControlPermissions.ApplyPermissionType()
      .DefaultDeliveryMethodIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .DefaultMarginTextBox.ControlPermissions.ApplyPermissionType()
      .DefaultMarginTextBox_Label.ControlPermissions.ApplyPermissionType()
      .DeliveryDayOfWeekIDComboBox.ControlPermissions.ApplyPermissionType()
      .DeliveryDayOfWeekIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .DirectDebitScheduleTypeIDComboBox.ControlPermissions.ApplyPermissionType()
      .DirectDebitScheduleTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .DiscPercentTextBox.ControlPermissions.ApplyPermissionType()
      .DiscPercentTextBox_Label.ControlPermissions.ApplyPermissionType()
      .IsAllowedSalesCheckBox.ControlPermissions.ApplyPermissionType()
      .IsAllowedSalesCheckBox_Label.ControlPermissions.ApplyPermissionType()
      .IsSentStatementsCheckBox.ControlPermissions.ApplyPermissionType()
      .IsSentStatementsCheckBox_Label.ControlPermissions.ApplyPermissionType()
      .NotesTextBox.ControlPermissions.ApplyPermissionType()
      .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
      .PickListAndDispatchNotesTextBox.ControlPermissions.ApplyPermissionType()
      .PickListAndDispatchNotesTextBox_Label.ControlPermissions.ApplyPermissionType()
      .SageRefTextBox.ControlPermissions.ApplyPermissionType()
      .SageRefTextBox_Label.ControlPermissions.ApplyPermissionType()
      .VATNoTextBox.ControlPermissions.ApplyPermissionType()
      .VATNoTextBox_Label.ControlPermissions.ApplyPermissionType()
      .AddClientButton.ControlPermissions.ApplyPermissionType()
      .DeleteButton.ControlPermissions.ApplyPermissionType()
      .ViewSalesOrderLine_SalesAnalysisButton.ControlPermissions.ApplyPermissionType()
      .Address_AddAddress_ClientButton.ControlPermissions.ApplyPermissionType()
      .Contact_AddContactButton.ControlPermissions.ApplyPermissionType()
      .ContactLog_AddContactLog_ClientButton.ControlPermissions.ApplyPermissionType()
      .MainTab.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()
      .AccountDetailsTab.ControlPermissions.ApplyPermissionType()
      .AccountDetailsSaveButton.ControlPermissions.ApplyPermissionType()
      .AddressTab.ControlPermissions.ApplyPermissionType()
      .ContactTab.ControlPermissions.ApplyPermissionType()
      .ContactSaveButton.ControlPermissions.ApplyPermissionType()
      .ContactLogTab.ControlPermissions.ApplyPermissionType()
      .Contact_IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
    End With
  End Sub


  Public Overrides Sub ShowScreen()
    ' Drawing stays suspended until the end of Refresh, which resumes it only when it completes
    ' without an exception.
    Fields.Tabs.SuspendDrawing()
    ' Events are suppressed while the checkbox and grids are cleared. They are switched back on
    ' before Refresh so that its updates raise events normally.
    WFSV.IsSuppressEvents = True
    ' The cached screen data, combo box items and grid data are set to Nothing before Refresh
    ' runs.
    SCREENDATA.CacheItem = Nothing
    Fields.Contact_IsActiveFilterCheckBox.IsChecked = False
    SCREENDATA.ClientPriceGroupIDComboBox_CACHEITEM = Nothing
    SCREENDATA.ClientTypeIDComboBox_CACHEITEM = Nothing
    SCREENDATA.AccountManagerUIDComboBox_CACHEITEM = Nothing
    SCREENDATA.CreditFromTypeIDComboBox_CACHEITEM = Nothing
    SCREENDATA.DefaultDeliveryMethodIDComboBox_CACHEITEM = Nothing
    SCREENDATA.DeliveryDayOfWeekIDComboBox_CACHEITEM = Nothing
    SCREENDATA.DirectDebitScheduleTypeIDComboBox_CACHEITEM = Nothing
    AddressGrid_DATA.CacheItem = Nothing
    Fields.AddressGrid.Clear()
    ContactGrid_DATA.CacheItem = Nothing
    Fields.ContactGrid.Clear()
    ContactLogGrid_DATA.CacheItem = Nothing
    Fields.ContactLogGrid.Clear()
    WFSV.IsSuppressEvents = False
    Refresh()
    ' Initial values are captured after Refresh has filled the controls.
    Me.DataBinder.SetControlInitialValues()
    Me.IsInitialised = True
  End Sub


  Public Overrides Sub Refresh()
    Try
      Fields.Tabs.SuspendDrawing()
      ' Controls are skipped only when the screen is initialised, not dirty and SCREENDATA is
      ' valid. For example, with IsInitialised True and IsDirty True, Not (True AndAlso False) is
      ' True, so the controls reload.
      If Not (Me.IsInitialised AndAlso _dataBinder.IsDirty = False) OrElse Not SCREENDATA.IsValid() Then
        _dataBinder.RefreshControls()
      End If

      ' Set before the tab switch, so the IsContentShowing tests below pass unless a call in
      ' between clears the flag.
      Me.IsContentShowing = True
      ' Only the selected tab is refreshed, matched by its exact name. Any other name refreshes no
      ' tab.
      Select Case Fields.Tabs.SelectedTab
        Case "Main"
          _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.NotSet)
        Case "AccountDetails"
          _businessLogic.AccountDetails_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.NotSet)
        Case "Address"
          If Me.IsContentShowing Then _businessLogic.RefreshGrids_AddressTab(Nothing, Nothing)
        Case "Contact"
          Me.IsScreenTabFilterRefreshInProgress = True
          ' Filters are rebuilt on the first Contact visit after Initialise, or when
          ' TAB_CONTACT_FILTER_DATA is no longer valid for Fields.
          If Not Me.ContactTab_IsInitialised OrElse Not TAB_CONTACT_FILTER_DATA.IsValid(Fields) Then 
            _dataBinder.RefreshTabFilters_ContactTab()
          End If
          Me.IsScreenTabFilterRefreshInProgress = False
          If Me.IsContentShowing Then _businessLogic.RefreshGrids_ContactTab(Nothing, Nothing)
          _businessLogic.Contact_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.NotSet)
          ' Later Refresh calls rebuild the filters only when their data is invalid.
          Me.ContactTab_IsInitialised = True
        Case "ContactLog"
          If Me.IsContentShowing Then _businessLogic.RefreshGrids_ContactLogTab(Nothing, Nothing)
      End Select

      ' These steps run for every tab, after the tab-specific work.
      Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()
      _businessLogic.RefreshState()
      SelectInitialControl()
      _businessLogic.ApplyTabCount()
      ' The main form's menu items are refreshed only when RENNONOR.IsRefreshMenuCount is set.
      If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
      Fields.Tabs.ResumeDrawing()
    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      SetAbortAndClose(ex.ErrorType, ex.Message, ,ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose( , ,ex)
    Finally
      If IsAbortAndClose Then
        ' On abort, IsDirty is cleared and the Main tab permissions are reapplied before the
        ' critical error is reported, whichever tab was selected.
        Me.DataBinder.IsDirty = False
        Me.BusinessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.NotSet)
        MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub


  Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
    ' _view is only set by Initialise, so this depends on Initialise having run.
    Return _view.CreateScreen
  End Function


  Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
    ' All key handling is delegated to the business logic.
    _businessLogic.KeyDown(key)
  End Sub


  ''' <summary>
  ''' Moves to the next tab. It does nothing if Fields or Tabs is Nothing.
  ''' </summary>
  Public Overrides Sub SelectNext()
    If Fields IsNot Nothing Then
      If Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
    End If
  End Sub


  Public Overrides Sub SelectPrevious()
    If Fields IsNot Nothing Then
      If Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
    End If
  End Sub


  ''' <summary>
  ''' Focuses and selects InitialControl when one is set. Otherwise it falls back to the first
  ''' control on the content panel.
  ''' </summary>
  Public Overrides Sub SelectInitialControl()
    If Me.InitialControl IsNot Nothing Then
      Me.InitialControl.Focus()
      Me.InitialControl.Select
    Else
      SelectFirstControl()
    End If
  End Sub


  Friend Sub SelectNextControl(currentControl as Control, isForward as Boolean)
    ' The three True arguments limit the move to tab stops, include nested controls and wrap
    ' around at the end.
    Screen.SelectNextControl(currentControl, isForward, true, true, true)
  End Sub


  Friend Sub SelectFirstControl
    ' Starting from the panel itself selects its first tab-stop child. If that child is a
    ' NonMaskedTextBox, its selection is reset.
    Screen.SelectNextControl(Screen, True, true, true, true)
    If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then 
       CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End If
  End Sub


#End Region ' Screen Overrides


End Class


''' <summary>
''' Holds the add, edit and anonymous flags as read-only values set by the constructor. A default
''' State has all three False.
''' </summary>
Public Structure State

  Public ReadOnly Property Add As Boolean
  Public ReadOnly Property Edit As Boolean
  Public ReadOnly Property IsAnonymous As Boolean

  Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal IsAnonymous As Boolean)
    _Add = Add
    _Edit = Edit
    _IsAnonymous = IsAnonymous
  End Sub

End Structure
End Namespace
