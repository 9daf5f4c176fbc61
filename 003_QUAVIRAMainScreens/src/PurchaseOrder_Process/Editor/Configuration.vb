' Configuration hosts the purchase order processing dialog and coordinates its collaborators.
' Initialise builds Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View, each
' only while its field is still Nothing. ShowScreen clears cached SCREENDATA, runs Refresh, binds
' the Enter and Escape buttons and finally sets IsInitialised. Refresh has DataBinder reload the
' controls when needed, runs PostInitialise on the first pass, then applies permissions, the
' subtitle, state and initial focus. Failures in Initialise and Refresh go to SetAbortAndClose,
' and the Finally blocks report them through MainForm.ScreenCriticalError.
Imports System.ComponentModel
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Enums
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace PurchaseOrder_Process.Editor

  Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    ''' <summary>
    ''' Each collaborator is built at most once, because Initialise creates it only while its field
    ''' is Nothing, so a later Initialise reuses the same instances.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    ''' <summary>
    ''' The defaults are to close the dialog after a save and not reset it. Collaborating classes
    ''' can read these flags because they are Friend.
    ''' </summary>
    Public Sub New()
      IsCloseOnSave = True
      IsResetOnSave = False
    End Sub

    ''' <summary>
    ''' Initialise sets this False and ShowScreen sets it True at the end. RefreshControls and
    ''' Refresh use it to tell the first load, where fields are reset and PostInitialise runs, from
    ''' later refreshes.
    ''' </summary>
    Public Property IsInitialised As Boolean = False

#Region "Properties"

    Public Property SpawnParameters As SpawnParameters

    Friend Property CustomMethodResult As ICustomMethodResult = Nothing

    Friend Property IsCloseOnSave As Boolean
    Friend Property IsResetOnSave As Boolean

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

#End Region

#Region "Calculated Properties"

    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

#End Region

#Region "Custom Methods"

    Friend ReadOnly Property CustomMethods As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property

#End Region

#Region "ScreenHandling"

    Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

      ' Only this screen's own SpawnParameters type can be passed. Any other implementation fails
      ' the cast here, before the Try and its abort handling.
      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

      IsInitialised = False

      ' Clearing an earlier abort flag first means the Finally block below reacts only to failures
      ' raised during this initialisation.
      ClearAbortAndClose()

      ' Set the size of the dialog
      DialogWidth = 620
      DialogHeight = 371

      ScreenName = "PurchaseOrder_Process.Editor"
      ScreenTitle = "Purchase Order Processing"
      Try
        'initialise classes, controller and view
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

        ' Controller's constructor attaches handlers from Fields to BusinessLogic methods, so both
        ' must already exist here. Creating it only once also keeps those handlers from being
        ' attached twice on a repeat Initialise.
        If _controller Is Nothing Then
          _controller = New Controller(Me)
        End If

        If _view Is Nothing Then
          _view = New View(Me)
        End If

        _customMethods.Initialise()

      Catch ex As ScreenDataException
        ' A ScreenDataException passes its error type, parameter text and user message on to the
        ' abort. Any other exception is recorded as Undefined, with the exception itself attached.
        SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ErrorType.Undefined, , ex)
      Finally
        ' Any abort set above ends in a critical-error report to the main form, not in an
        ' exception thrown to the caller.
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()

      With Fields

        .DutyOnlySupplierIDSelector.ControlPermissions.ApplyPermissionType()
        .DutyOnlySupplierIDSelector_Label.ControlPermissions.ApplyPermissionType()
        .DutyOnlySupplierIDSelector_Button.ControlPermissions.ApplyPermissionType()
        .SupplierContactEmailTextBox.ControlPermissions.ApplyPermissionType()
        .SupplierContactEmailTextBox_Label.ControlPermissions.ApplyPermissionType()
        .IsConfirmCheckBox.ControlPermissions.ApplyPermissionType()
        .IsConfirmCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .SendPurchaseOrderCheckBox.ControlPermissions.ApplyPermissionType()
        .SendPurchaseOrderCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .CommTypeIDComboBox.ControlPermissions.ApplyPermissionType()
        .CommTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    Public Overrides Sub ShowScreen()

      'reset cached data on screen
      WFSV.IsSuppressEvents = True
      ' Events are suppressed so that clearing the cached purchase order and comm type data fires
      ' no change handlers.
      SCREENDATA.CacheItem = Nothing
      SCREENDATA.CommTypeIDComboBox_CACHEITEM = Nothing
      WFSV.IsSuppressEvents = False

      'refresh all data and define the initial state of the screen
      Refresh()

      'set the buttons on the form
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
      ' Enter triggers the save button and Escape the cancel button, through the standard WinForms
      ' AcceptButton and CancelButton.
      DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

      'set the format of the save button for a new entry
      Fields.MainSaveButton.Caption = "&Process"

      'Set the using the initial values from the config class
      DataBinder.SetControlInitialValues()

      ' This is set last so that the Refresh above still took its first-load path, with the field
      ' reset and PostInitialise.
      IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

      Try
#If Not Debug Then
        ' In Debug builds this inner Try is not compiled. Exceptions then propagate to the caller,
        ' though the outer Finally still runs its abort check.
        Try
#End If

#Region "Check Refresh Checks the screen data is pulled down a second time"

        ' Controls are reloaded on the first pass, when the binder is dirty, or when the cached
        ' screen data is no longer valid. Otherwise the current field values are kept.
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
          _dataBinder.RefreshControls()
        End If

#End Region

        IsContentShowing = True

        If Not IsInitialised Then

          ' A PostInitialise result that carries a message is turned into a ScreenDataException,
          ' so it takes the same abort path as a data-load failure.
          CustomMethodResult = _customMethods.PostInitialise()
          If CustomMethodResult.HasMessage Then
            Throw New ScreenDataException(CustomMethodResult)
          End If
        End If

        BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.None)

        Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle

        BusinessLogic.RefreshState()
        SelectInitialControl()

        If RENNONOR.IsRefreshMenuCount Then
          MainForm.RefreshMenuItems()
        End If

#If Not Debug Then
      Catch ex As ScreenDataException
      SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ErrorType.Undefined, , ex)
      End Try
#End If

      Finally
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try

    End Sub

    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
      BusinessLogic.KeyDown(key)
    End Sub
#End Region

#Region "Screen Specific Sub Routines"

    Public Overrides Sub SelectInitialControl()

      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        Me.SelectFirstControl()
      End If

    End Sub

    Friend Sub SelectNextControl(currentControl As Control, _
                                 isForward As Boolean)
      ' This moves through tab-stop controls, including those nested in containers, and wraps from
      ' the last control back to the first.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()

      ' Starting from the form itself, the next forward tab stop is the first focusable control on
      ' the screen.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

      'If this is a combobox or a textbox then ensure that the text is selected
      If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
        ' Only a NonMaskedTextBox gets ResetSelection; any other control type is just left
        ' focused.
        CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If

    End Sub

#End Region

  End Class

End Namespace
