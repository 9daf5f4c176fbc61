' Sets up and drives the client receipt reconciliation details screen. Initialise creates the
' Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View helpers, passing each one
' this configuration, and then initialises the custom methods and the view. ShowScreen clears the
' cached screen and grid data, calls Refresh, renames the save and cancel buttons, and only then
' marks the screen initialised. Refresh rebinds controls when needed, refreshes the Main tab grids
' and permissions, and runs the PostRefresh hook. Any failure in Initialise or Refresh sets the
' abort-and-close state and is reported through MainForm.ScreenCriticalError.
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants


Namespace ClientReceipt_Balance.Details


  Public Class Configuration

    Inherits CloudStreet.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods


    Public Sub New()
      ' Stays False until ShowScreen has finished its first Refresh.
      Me.IsInitialised = False
    End Sub


    Public Property IsInitialised As Boolean
    Public Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As QUAVIRA.Common.Structures.ICustomMethodResult


    ''' <summary>
    ''' Typed as Object, so members such as ActiveControl and SelectNextControl are resolved late on
    ''' the panel found by id.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
      Get
        Return MyBase.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
      End Get
    End Property

    Friend ReadOnly Property BusinessLogic As BusinessLogic
      Get
        Return _businessLogic
      End Get
    End Property

    Friend ReadOnly Property DataBinder As DataBinder
      Get
        Return _dataBinder
      End Get
    End Property

    Friend ReadOnly Property Fields As Fields
      Get
        Return _fields
      End Get
    End Property

    ''' <summary>
    ''' True only when the focused control inside the content panel is named "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property


    ''' <summary>
    ''' The abort state is cleared first, so the Finally block reports only failures from this call.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
      Me.SpawnParameters = spawnParameters

      Me.IsInitialised = False
      MyBase.ClearAbortAndClose()

      MyBase.ScreenName = "ClientReceipt_Balance.Details"
      MyBase.ScreenTitle = "Client Receipt Reconciliation"

      Try

        ' Each helper is built only while still Nothing, so calling Initialise again reuses the
        ' existing instances.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        ' Controller must come after Fields and BusinessLogic, because its constructor attaches
        ' handlers to their members.
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        _customMethods.Initialise()

        Fields.Tabs.SelectDefaultTab()

        _view.Initialise()

      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        ' A ScreenDataException carries its own error type and messages; every other exception is
        ' reported with code 19.
        MyBase.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        MyBase.SetAbortAndClose(code:=19, exception:=ex)
      Finally
        If MyBase.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub


    ''' <summary>
    ''' Only the controls listed here have their permission type applied.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Fields

        .ClientBalanceTextBox.ControlPermissions.ApplyPermissionType()
        .ClientBalanceTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ClientNameTextBox.ControlPermissions.ApplyPermissionType()
        .ClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .UnallocatedInvoiceAmtTextBox.ControlPermissions.ApplyPermissionType()
        .UnallocatedInvoiceAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
        .UnallocatedReceiptAmtTextBox.ControlPermissions.ApplyPermissionType()
        .UnallocatedReceiptAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ClientReceiptTotalTextBox.ControlPermissions.ApplyPermissionType()
        .ClientReceiptTotalTextBox_Label.ControlPermissions.ApplyPermissionType()
        .SalesOrderTotalTextBox.ControlPermissions.ApplyPermissionType()
        .SalesOrderTotalTextBox_Label.ControlPermissions.ApplyPermissionType()
        .Main_AddClientReceipt_AdjustmentButton.ControlPermissions.ApplyPermissionType()
        .MainTab.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()

      End With
    End Sub


    Public Overrides Sub ShowScreen()
      ' Drawing is resumed by the ResumeDrawing call inside Refresh.
      Fields.Tabs.SuspendDrawing()

      ' Events are suppressed while the caches and grids are cleared, then turned back on before
      ' Refresh reloads them.
      CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True

      SCREENDATA.CacheItem = Nothing

      ClientReceipt_UnallocatedGrid_DATA.CacheItem = Nothing
      Fields.ClientReceipt_UnallocatedGrid.Clear()
      SalesOrder_UnallocatedGrid_DATA.CacheItem = Nothing
      Fields.SalesOrder_UnallocatedGrid.Clear()

      CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

      Refresh()
      Fields.MainSaveButton.Caption = "Match"
      Fields.MainCancelButton.Caption = "Clear"
      DataBinder.SetControlInitialValues()
      ' Because this is set after Refresh, the first Refresh always rebinds the controls.
      Me.IsInitialised = True
    End Sub


    Public Overrides Sub Refresh()
      Try
        Fields.Tabs.SuspendDrawing()

        ' Controls are rebound unless the screen is initialised and clean. They are also rebound
        ' whenever SCREENDATA is invalid. For example, initialised, clean and valid skips the
        ' rebind, while initialised and dirty rebinds.
        If Not (Me.IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then
          _dataBinder.RefreshControls()
        End If

        ' This is set just above, so the check on the Main tab is always True at this point.
        MyBase.IsContentShowing = True

        ' Only the "Main" tab has grid and permission refresh logic; any other tab skips it.
        Select Case Fields.Tabs.SelectedTab
          Case "Main"
            If MyBase.IsContentShowing Then _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
            _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Refresh)
        End Select
        ' screen-specific operations
        Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

        ' A ScreenDataException result is rethrown so the Catch below aborts the screen; otherwise
        ' any message is shown in an OK box.
        CustomMethodResult = _customMethods.PostRefresh

        If CustomMethodResult.IsScreenDataException Then
          Throw New QUAVIRA.Common.Structures.ScreenDataException(CustomMethodResult)
        End If

        If CustomMethodResult.HasMessage Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage)
        End If

        _businessLogic.RefreshState()
        SelectInitialControl()
        If QUAVIRA.Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        Fields.Tabs.ResumeDrawing()

      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        MyBase.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        MyBase.SetAbortAndClose(code:=19, exception:=ex)
      Finally
        ' On abort, the dirty flag is cleared and permissions are recomputed before the critical
        ' error is reported.
        If MyBase.IsAbortAndClose Then
          DataBinder.IsDirty = False
          BusinessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Refresh)
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub


    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
    End Function


    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub


    ''' <summary>
    ''' Guards against calls made before Initialise has created Fields and its tabs.
    ''' </summary>
    Public Overrides Sub SelectNext()
      If Fields Is Nothing Then Exit Sub
      If Fields.Tabs Is Nothing Then Exit Sub
      Fields.Tabs.SelectNext()
    End Sub


    Public Overrides Sub SelectPrevious()
      If Fields Is Nothing Then Exit Sub
      If Fields.Tabs Is Nothing Then Exit Sub
      Fields.Tabs.SelectPrevious()
    End Sub


    ''' <summary>
    ''' Focuses the configured initial control, or falls back to the first tab-stop control in the
    ''' content panel.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      If MyBase.InitialControl IsNot Nothing Then
        MyBase.InitialControl.Focus()
        MyBase.InitialControl.Select()
      Else
        SelectFirstControl()
      End If
    End Sub


    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub


    Friend Sub SelectFirstControl()
      ' Starting from the panel itself, moving forward with wrap lands on its first tab-stop
      ' control. A NonMaskedTextBox then has its selection reset.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
        CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If
    End Sub


  End Class

End Namespace
