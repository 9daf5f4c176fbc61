' Builds and drives the Confirm Order Delivery dialog. Initialise creates one Fields, DataBinder,
' BusinessLogic, Controller and View, each given this object, so they share its fields, cached
' screen data and abort state. ShowScreen then calls Refresh, which reloads controls through the
' DataBinder and updates permissions and state through BusinessLogic. Only after that does it mark
' the screen initialised. Initialise must run before ShowScreen, Refresh or GetScreenView, because
' they use those members. Errors in setup or refresh become an abort-and-close request reported
' through MainForm.ScreenCriticalError.
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Styles
Imports System.Windows.Forms
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers

Namespace PurchaseOrder_DeliveryCheckIn.Editor

Public Class Configuration
  Inherits CloudStreet.WinForms.Base.Configuration

#Region " Properties "

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller

  ''' <summary>
  ''' Stays False through the first Refresh, so DataBinder.RefreshControls clears the fields and
  ''' loads from SpawnParameters; set True only at the end of ShowScreen.
  ''' </summary>
  Public Property IsInitialised As Boolean = False                          'Default to False
  Public Property SpawnParameters As SpawnParameters

  Friend Property IsCloseOnSave As Boolean = True                           'Default to True
  Friend Property IsResetOnSave As Boolean = False                          'Default to False

  Friend ReadOnly Property Screen
    Get
      Return Me.DialogForm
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
  ''' True only when the focused control's Name is exactly "CancelButton".
  ''' </summary>
  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      Return (Screen.ActiveControl.Name = "CancelButton")
    End Get
  End Property

#End Region

  Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

    Me.SpawnParameters = spawnParameters
    Me.IsInitialised = False
    ' Clears any abort flag left from an earlier run, so the Finally check below reacts only to
    ' this call.
    ClearAbortAndClose()

    DialogWidth = 620
    DialogHeight = 255
    ScreenName = "PurchaseOrder_DeliveryCheckIn.Editor"
    ScreenTitle = "Confirm Order Delivery"

    Try
      ' Each helper is built only while still Nothing, so a repeat Initialise keeps the existing
      ' instances.
      If _fields Is Nothing Then
        _fields = New Fields(Me)
      End If

      If _dataBinder Is Nothing Then
        _dataBinder = New DataBinder(Me)
      End If

      If _businessLogic Is Nothing Then
        _businessLogic = New BusinessLogic(Me)
      End If

      ' Created after Fields and BusinessLogic because its constructor hooks BusinessLogic
      ' handlers to the Fields buttons.
      If _controller Is Nothing Then
        _controller = New Controller(Me)
      End If

      If _view Is Nothing Then
        _view = New View(Me)
      End If
    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      ' Screen data errors bring their own error type and user message; any other exception is
      ' passed whole with code 19.
      SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      ' Runs with or without an exception, so an abort flagged by any called code is reported too.
      If IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me, Nothing)
      End If
    End Try

  End Sub

  Public Overrides Sub ApplyInitialPermissions()

    With Fields
      .PurchaseOrderNoTextTextBox.ControlPermissions.ApplyPermissionType()
      .PurchaseOrderNoTextTextBox_Label.ControlPermissions.ApplyPermissionType()
      .SupplierNameTextBox.ControlPermissions.ApplyPermissionType()
      .SupplierNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()
    End With

  End Sub

  Public Overrides Sub ShowScreen()
    ' Refresh below runs with IsInitialised still False, so the DataBinder resets the fields and
    ' loads the order afresh.
    WFSV.IsSuppressEvents = True
    SCREENDATA.CacheItem = Nothing
    WFSV.IsSuppressEvents = False
    Refresh()
    ' Enter triggers Confirm and Esc triggers Cancel through the form's accept and cancel buttons.
    DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
    DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
    Fields.MainSaveButton.Caption = "Confirm"
    _dataBinder.SetControlInitialValues()
    Me.IsInitialised = True
  End Sub

  Public Overrides Sub Refresh()

    Try

      ' Reloads unless the screen is initialised, clean and SCREENDATA is valid: the first call
      ' always reloads, and a later call with unsaved edits reloads too, replacing them.
      If (Not (Me.IsInitialised AndAlso Not _dataBinder.IsDirty)) OrElse Not SCREENDATA.IsValid() Then
        _dataBinder.RefreshControls()
      End If

      IsContentShowing = True

      _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)
      _businessLogic.RefreshState()

      SelectInitialControl()

      If RENNONOR.IsRefreshMenuCount Then
        MainForm.RefreshMenuItems()
      End If

    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me, Nothing)
      End If
    End Try

  End Sub

  Public Overrides Function GetScreenView() As LayoutPanel
    Return _view.CreateScreen
  End Function

  Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

  Public Overrides Sub SelectInitialControl()
    If (InitialControl IsNot Nothing) Then
      InitialControl.Focus()
      InitialControl.Select()
    Else
      SelectFirstControl()
    End If
  End Sub

  Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
    Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SelectFirstControl()
    ' Starting from the form itself with wrap on selects its first tab-stop control, including
    ' nested ones.
    Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    If TypeOf (Screen.ActiveControl) Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
      DirectCast(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End If
  End Sub

End Class

End Namespace
