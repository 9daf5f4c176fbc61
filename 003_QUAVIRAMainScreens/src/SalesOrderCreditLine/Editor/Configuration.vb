Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports QUAVIRA.Common.Instances
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers

Namespace SalesOrderCreditLine.Editor
  Partial Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    Property IsInitialised As Boolean = False
    Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As ICustomMethodResult
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    Friend ReadOnly Property Screen As Object
      Get
        Return DialogForm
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

    ' Used to enabled the Cancel button only when the screen is active to avoid interference
    ' with the main menu when pressing esc.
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
    ''' Sets up the screen for the spawn parameters. Any failure aborts the screen and reports it to
    ''' the main form rather than throwing.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
      Me.SpawnParameters = spawnParameters

      ' Reset so the next Refresh takes the first-time path: controls are bound and PostInitialise
      ' runs.
      IsInitialised = False

      ' Clears any abort left from an earlier run, so the Finally block does not report a stale
      ' error.
      ClearAbortAndClose()

      DialogWidth = 620
      DialogHeight = 690

      ScreenName = "SalesOrderCreditLine.Editor"
      ScreenTitle = "Credit Line"

      Try
        ' Each part is built only once and reused if Initialise runs again, so event handlers are
        ' not attached twice.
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

        ' Must come after Fields and BusinessLogic: the Controller constructor reads both to
        ' attach handlers.
        If _controller Is Nothing Then
          _controller = New Controller(Me)
        End If

        If _view Is Nothing Then
          _view = New View(Me)
        End If

        _customMethods.Initialise()

      Catch ex As ScreenDataException
        SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(19, Nothing, ex)
      Finally
        ' Runs for both catch paths, so every failure reaches MainForm exactly once per call.
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Each field and its label get their own permission. The cancel button is not in this list, so
    ''' its state is not changed here.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

      With Fields

        .CreditTypeIDComboBox.ControlPermissions.ApplyPermissionType()
        .CreditTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .NotesTextBox.ControlPermissions.ApplyPermissionType()
        .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
        .PrivateNotesTextBox.ControlPermissions.ApplyPermissionType()
        .PrivateNotesTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ClientNameTextBox.ControlPermissions.ApplyPermissionType()
        .ClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .OrderDateTimeTextBox.ControlPermissions.ApplyPermissionType()
        .OrderDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
        .SalesOrderLineIDSelector.ControlPermissions.ApplyPermissionType()
        .SalesOrderLineIDSelector_Label.ControlPermissions.ApplyPermissionType()
        .SalesOrderLineIDSelector_Button.ControlPermissions.ApplyPermissionType()
        .CreditItemPriceTextBox.ControlPermissions.ApplyPermissionType()
        .CreditItemPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CreditItemQtyTextBox.ControlPermissions.ApplyPermissionType()
        .CreditItemQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CreditLinePriceExcVATTextBox.ControlPermissions.ApplyPermissionType()
        .CreditLinePriceExcVATTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CreditLinePriceIncVATTextBox.ControlPermissions.ApplyPermissionType()
        .CreditLinePriceIncVATTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CreditLinePriceVATTextBox.ControlPermissions.ApplyPermissionType()
        .CreditLinePriceVATTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ProductFullNameTextBox.ControlPermissions.ApplyPermissionType()
        .ProductFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .RotationNoUnboundComboBox.ControlPermissions.ApplyPermissionType()
        .RotationNoUnboundComboBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    Public Overrides Sub ShowScreen()

      ' Events are suppressed so clearing the cached items does not fire field handlers on a
      ' screen that is not yet bound.
      WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      SCREENDATA.CreditTypeIDComboBox_CACHEITEM = Nothing
      WFSV.IsSuppressEvents = False

      ' IsInitialised is still False here, so this refresh always binds the controls and runs
      ' PostInitialise.
      Refresh()

      ' Enter triggers Save and Esc triggers Cancel.
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
      DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

      DataBinder.SetControlInitialValues()

      ' Set last, so any refresh before this point is treated as the first one.
      IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

      Try

        'For all screens they are 3 scenarios:
        '    1) The screen has just been shown. In FormsManager.vb, ShowNextScreen will pick up the fact that its IsContentShowing is false and the screen will then be shown via the call to ScreenConfig.ShowScreen inside FormsManager.vb.
        '       The screen will not therefore refresh several times unnecessarily.
        '    2.a) Sometimes the screen needs to refresh. The calls to this should be largely automated by the Show functionality.
        '         In this scenario the screen needs to be made dirty and then call FormsManager.ShowNextSceen so bind the new screen which will result in Refresh in this
        '         layer being called iff form is back IsContentShowing, other the screen will be bound later.
        '    2.b) We don't need to go through the form to reshow so we can just call ScreenConfig.Refresh(). However, this has a re-entrancy problem:
        '         What if a value in the refresh causes a value to change whilst the refresh is not yet over?
        '         Then that other value will end up changing a second time before this refresh completes and the screen value will end up changing twice.
        '         To solve this we set the dirty flag to false at the start of the refresh and any value change that happens as a result of setting a control value
        '         during the refresh should make IsDirty true again such that the refresh will be called again.
        '  2.c) Most refreshes are called via 2.a, even though they are within the form, but 2.b is needed too for e.g. include in batch. Otherwise, going in as a 2.a
        '       then we don't really know what we won't be making the screen dirty from outside the form and in 1) we need the refresh to happen that is hidden inside the form

        'If i) the screen is dirty via refresh being called from inside the form or ii) we are not initialised on the first time into refresh then:
        If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then
          ' Skipped only when already initialised, not dirty and the screen data is valid.
          _dataBinder.RefreshControls()
        End If

        IsContentShowing = True

        If Not IsInitialised Then
          ' Runs on the first refresh only. A result with a message is turned into a
          ' ScreenDataException so the screen aborts.
          CustomMethodResult = _customMethods.PostInitialise()
          If CustomMethodResult.HasMessage Then
            Throw New ScreenDataException(CustomMethodResult)
          End If
        End If

        ' Permissions and state are worked out after the controls are bound, so they reflect the
        ' current values.
        _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Screen, Nothing)

        _businessLogic.RefreshState()

        SelectInitialControl()

        If RENNONOR.IsRefreshMenuCount Then
          MainForm.RefreshMenuItems()
        End If

      Catch ex As ScreenDataException
        SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(19, Nothing, ex)
      Finally
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try

    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs) 'Supress Eventargs warning
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
      ' An explicitly set InitialControl wins; otherwise focus goes to the first tab stop.
      If Me.InitialControl IsNot Nothing Then
        Me.InitialControl.Focus()
        Me.InitialControl.Select()
      Else
        Me.SelectFirstControl()
      End If
    End Sub

    Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
      ' Only tab-stop controls, searching nested containers and wrapping at the ends.
      Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstControl()
      ' Starting from the form itself selects its first tab-stop control.
      Screen.SelectNextControl(Screen, True, True, True, True)
      ' Clears any preselected text so typing does not overwrite the whole value.
      If TypeOf (Screen.ActiveControl) Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
        DirectCast(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If
    End Sub

  End Class
End Namespace
