' Acts as the entry point and hub of the till reconciliation details screen, built on the
' framework base Configuration. Initialise creates the Fields, CustomMethods, DataBinder,
' BusinessLogic, Controller and View helpers, each only if it is still Nothing, and passes this
' instance to each one. The Controller then routes control events to BusinessLogic. ShowScreen
' clears the cached screen data and calls Refresh. Refresh reloads the controls, runs the
' post-initialise custom method on the first pass, refreshes permissions and state, and then picks
' the focused control. Once Refresh is done, ShowScreen sets the controls' initial values and
' marks the screen initialised. Failures in Initialise or Refresh set the base abort state and are
' reported through MainForm.ScreenCriticalError.
Option Explicit On

Namespace TillReconciliation.Details

  Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    ' The View, BusinessLogic and Controller classes are partials to contain the code.
    ' This class, called Configuration provides the public interface to the screen
    ' implementing the required Interface so it fits into the menuing system. It also
    ' creates all the others, passing the Configuration instance through, they in turn
    ' return control here by way of public (Friend) methods and components

    Private _view As View
    ''' <summary>
    ''' These helpers are created once by Initialise and reused after that. The getters below return
    ''' them as they are, so they are Nothing until Initialise has run.
    ''' </summary>
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods


    Sub New()
      MyBase.New()
      ' The flag stays False until ShowScreen completes, so the first Refresh always reloads the
      ' controls and runs PostInitialise.
      IsInitialised = False
    End Sub


#Region "Properties"

    Public Property IsInitialised As Boolean
    Public Property SpawnParameters As SpawnParameters
    ''' <summary>
    ''' Holds the result of the last PostInitialise call. Refresh turns a result that carries a
    ''' message into a ScreenDataException.
    ''' </summary>
    Friend Property CustomMethodResult As QUAVIRA.Common.Structures.ICustomMethodResult

    Friend ReadOnly Property Screen As Object
      Get
        ' Looks up the content panel by its id. It is returned as Object, so calls on it such as
        ' ActiveControl and SelectNextControl are late-bound, which this file allows because it
        ' does not set Option Strict On.
        Return MyBase.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
        ' Fields is stored in the base class field _fields and cast back to this screen's Fields
        ' type. It is Nothing before Initialise.
        Return CType(_fields, Fields)
      End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        ' Compares the name of the panel's focused control with the literal "CancelButton".
        Return Screen.ActiveControl().Name = "CancelButton"
      End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property

#End Region

#Region "Screen specific public Methods"

#End Region

#Region "Public Interface Methods"

    Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

      ' The parameters are cast to this screen's own SpawnParameters type, so any other
      ' ISpawnParameters implementation fails the cast here.
      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
      IsInitialised = False
      ' Clearing the abort state first means the Finally block below reacts only to failures
      ' raised during this call.
      MyBase.ClearAbortAndClose()

      ' SetScreenTitle
      ScreenName = "TillReconciliation.Details"
      ScreenTitle = "Till Reconciliation Details"

      Try

        ' Build Objects if need be

        If _fields Is Nothing Then _fields = New Fields(Me)
        ' Fields and CustomMethods are built before the other helpers so that their constructors
        ' can reach them through this instance.
        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        ' Controller must come after BusinessLogic and Fields, because its constructor attaches
        ' BusinessLogic handlers to Fields controls. The Nothing guard also stops a repeated
        ' Initialise from attaching those handlers a second time.
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        ' This is okay to do after createing view because it actually builds the Fields class
        _customMethods.Initialise()

        ' MUST create tab pages manually
        Fields.Tabs.SelectDefaultTab(True)
        ' The View is initialised only after the default tab has been selected.
        _view.Initialise()

      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        ' A ScreenDataException carries its own error type, message, parameter text and user
        ' message, and all of them are passed on to the abort state.
        MyBase.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        ' Any other exception is recorded under code 19 together with the exception itself.
        MyBase.SetAbortAndClose(19, , ex)
      Finally
        ' Any abort set during initialisation is reported to the main form as a critical screen
        ' error.
        If MyBase.IsAbortAndClose() Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub

    ''' <summary>
    ''' Each listed control applies its own permission type. A control added to the screen needs a
    ''' line here to take part in this step.
    ''' </summary>
    Overrides Sub ApplyInitialPermissions()

      With Fields

        .CardExpectedBalanceTextBox.ControlPermissions.ApplyPermissionType()
        .CardReceiptsTextBox.ControlPermissions.ApplyPermissionType()
        .CardsActualBalanceTextBox.ControlPermissions.ApplyPermissionType()
        .CardsWriteOffTextBox.ControlPermissions.ApplyPermissionType()
        .CashActualBalanceTextBox.ControlPermissions.ApplyPermissionType()
        .CashActualBalanceTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CashBankedTextBox.ControlPermissions.ApplyPermissionType()
        .CashBankedTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CashExpectedBalanceTextBox.ControlPermissions.ApplyPermissionType()
        .CashExpectedBalanceTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CashFloatBalanceTextBox.ControlPermissions.ApplyPermissionType()
        .CashFloatBalanceTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CashFromSafeTextBox.ControlPermissions.ApplyPermissionType()
        .CashFromSafeTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CashOpeningBalanceTextBox.ControlPermissions.ApplyPermissionType()
        .CashOpeningBalanceTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CashReceiptsTextBox.ControlPermissions.ApplyPermissionType()
        .CashReceiptsTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CashSpentTextBox.ControlPermissions.ApplyPermissionType()
        .CashSpentTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CashToSafeTextBox.ControlPermissions.ApplyPermissionType()
        .CashToSafeTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CashWriteOffTextBox.ControlPermissions.ApplyPermissionType()
        .CashWriteOffTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ChequeReceiptsTextBox.ControlPermissions.ApplyPermissionType()
        .ChequeReceiptsTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ChequesActualBalanceTextBox.ControlPermissions.ApplyPermissionType()
        .ChequesBankedTextBox.ControlPermissions.ApplyPermissionType()
        .ChequesExpectedBalanceTextBox.ControlPermissions.ApplyPermissionType()
        .ChequesExpectedBalanceTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ChequesFloatBalanceTextBox.ControlPermissions.ApplyPermissionType()
        .ChequesOpeningBalanceTextBox.ControlPermissions.ApplyPermissionType()
        .ChequesOpeningBalanceTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ChequesWriteOffTextBox.ControlPermissions.ApplyPermissionType()
        .NotesTextBox.ControlPermissions.ApplyPermissionType()
        .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
        .SafeFloatBalanceTextBox.ControlPermissions.ApplyPermissionType()
        .SafeFloatBalanceTextBox_Label.ControlPermissions.ApplyPermissionType()
        .SafeOpeningBalanceTextBox.ControlPermissions.ApplyPermissionType()
        .SafeOpeningBalanceTextBox_Label.ControlPermissions.ApplyPermissionType()
        .AddedDateTimeTextBox.ControlPermissions.ApplyPermissionType()
        .AddedDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ConfirmedDateTimeTextBox.ControlPermissions.ApplyPermissionType()
        .ConfirmedDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
        .LocationNameTextBox.ControlPermissions.ApplyPermissionType()
        .LocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .PrevDateTimeTextBox.ControlPermissions.ApplyPermissionType()
        .PrevDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
        .TotalReceiptsTextBox.ControlPermissions.ApplyPermissionType()
        .TotalReceiptsTextBox_Label.ControlPermissions.ApplyPermissionType()
        .TotalSalesTextBox.ControlPermissions.ApplyPermissionType()
        .TotalSalesTextBox_Label.ControlPermissions.ApplyPermissionType()
        .VouchersRedeemedTextBox.ControlPermissions.ApplyPermissionType()
        .VouchersRedeemedTextBox_Label.ControlPermissions.ApplyPermissionType()
        .VouchersSoldTextBox.ControlPermissions.ApplyPermissionType()
        .VouchersSoldTextBox_Label.ControlPermissions.ApplyPermissionType()

        ' Footer Buttons
        .DeleteButton.ControlPermissions.ApplyPermissionType()
        .ConfirmTillReconciliationButton.ControlPermissions.ApplyPermissionType()

        .MainTab.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .DetailsTab.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    ''' <summary>
    ''' Runs in this order: clear the cached item, run Refresh while IsInitialised is still False,
    ''' set the initial control values, and then mark the screen initialised.
    ''' </summary>
    Overrides Sub ShowScreen()
      Fields.Tabs.SuspendDrawing()
      ' The suppress flag is raised only around clearing the cached item and is lowered again
      ' before Refresh, so Refresh and the binder run with events enabled.
      CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
      Refresh()
      ' This runs after Refresh has reloaded the controls, so the initial values come from the
      ' freshly bound data.
      DataBinder.SetControlInitialValues()
      IsInitialised = True
    End Sub

    '
    ' Called directly after a call to Show, performs all the refresh acitivities such as resetting Controls, potentially on Screen initialise (and only there)
    ' retrieving data from the server, reloading the Controls if that happens
    '
    Overrides Sub Refresh()
      Try
        Fields.Tabs.SuspendDrawing()

        ' Dirty is set by Data Binder when it changes the value of a control
        If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then
          ' Controls reload when the screen is not yet initialised, when the binder is dirty, or
          ' when the screen data is invalid. For example, with IsInitialised True, IsDirty False
          ' and valid data, the condition is False and the controls keep their current values.
          _dataBinder.RefreshControls()
        End If

        MyBase.IsContentShowing = True

        If Not IsInitialised Then
          ' PostInitialise runs only on the first Refresh of an initialisation. A result with a
          ' message aborts through the ScreenDataException catch below.
          CustomMethodResult = _customMethods.PostInitialise()
          If CustomMethodResult.HasMessage Then Throw New QUAVIRA.Common.Structures.ScreenDataException(CustomMethodResult)
        End If

        ' The Details tab's amounts are edited under the Main permissions, so both tabs refresh them.
        Select Case Fields.Tabs.SelectedTab
          Case "Main", "Details"
            ' Other tab names skip this permission refresh.
            _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Refresh, Nothing)
        End Select

        ' The subtitle is refreshed on every pass, so it follows any data the binder has just
        ' reloaded.
        Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
        _businessLogic.RefreshState()
        ' Focus is set only after permissions and state are applied, so the selection reflects the
        ' final enabled state.
        SelectInitialControl()
        ' When that helper's flag is set, the main form's menu items are rebuilt as well.
        If QUAVIRA.Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        ' Drawing resumes only on the success path.
        Fields.Tabs.ResumeDrawing()

      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        ' Both catches map errors the same way as Initialise does.
        MyBase.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        MyBase.SetAbortAndClose(19, , ex)
      Finally
        If MyBase.IsAbortAndClose Then
          ' Reset this so the Screen doesn't show an Error on activating, close cased by cache/general DB functions are not an error
          DataBinder.IsDirty = False
          ' Permissions are refreshed again before the critical error is reported, because a
          ' failure may have skipped the refresh above.
          BusinessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Refresh, Nothing)
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
      ' The layout panel comes entirely from the View, which Initialise must already have created.
      Return _view.CreateScreen()
    End Function

    Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
      ' Key handling is passed on to BusinessLogic unchanged.
      _businessLogic.KeyDown(key)
    End Sub

    Overrides Sub SelectNext()
      ' The guard makes tab navigation a no-op before Initialise has built Fields.
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
        Fields.Tabs.SelectNext()
      End If
    End Sub

    Overrides Sub SelectPrevious()
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
        Fields.Tabs.SelectPrevious()
      End If
    End Sub

    '
    ' Setting focus to the control then selecting it is better than not setting the
    ' focus at all.
    '
    Overrides Sub SelectInitialControl()
      If MyBase.InitialControl IsNot Nothing Then
        MyBase.InitialControl.Focus()
        MyBase.InitialControl.Select()
      Else
        SelectFirstControl()
      End If
    End Sub

    '
    ' Will select the next control (given the internal Screen object current control at present
    '
    Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
      ' The search moves only through tab-stop controls, includes nested children, and wraps
      ' around at the end of the panel.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
      ' Passing the panel itself as the starting control makes the search land on its first
      ' tab-stop control.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      ' The type check is needed because ResetSelection exists only on NonMaskedTextBox, and other
      ' controls are left as they are.
      If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
        CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If
    End Sub


#End Region

  End Class

End Namespace
