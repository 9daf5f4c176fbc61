' Sets up the supplier invoice editor dialog and acts as the hub that its helper objects receive.
' Initialise stores the spawn parameters, sets the dialog size and names, and then builds the
' fields, custom methods, data binder, business logic, controller and view in that order.
' ShowScreen then clears the cached screen data, refreshes, maps the dialog's Enter and Escape
' keys to the save and cancel buttons, and records initial values. Refresh reloads the controls
' only when needed, then reapplies permissions and state and moves focus. Exceptions in Initialise
' or Refresh become an abort-and-close request, which is reported as a critical screen error.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace SupplierInvoice.Editor

  Public Class Configuration

    Inherits CloudStreet.WinForms.Base.Configuration

#Region " Private Fields and Properties "

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Stays False until ShowScreen finishes. While it is False, DataBinder.RefreshControls clears
    ''' every field and applies the spawn defaults, so it marks the first load of the dialog.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As ICustomMethodResult
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

#End Region


#Region " Friend Properties "

    Friend ReadOnly Property Screen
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

    Friend Shadows ReadOnly Property Fields As Fields
      Get
        Return _fields
      End Get
    End Property

    ''' <summary>
    ''' Compares by control name with "CancelButton" rather than by reference to
    ''' Fields.MainCancelButton, so the result depends on how that control is named.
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


#End Region

#Region " Overrides "

    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
      Me.SpawnParameters = spawnParameters
      ' Resetting the flag makes the next Refresh treat the screen as new, and clearing any
      ' earlier abort state stops an old failure from closing the reopened dialog.
      IsInitialised = False
      ClearAbortAndClose()
      DialogWidth = 620
      DialogHeight = 545
      ScreenName = "SupplierInvoice.Editor"
      ScreenTitle = "Supplier Invoice"
      Try
        ' Each helper is created only when it is missing, so calling Initialise again reuses the
        ' same objects. The order matters because Controller's constructor reads Fields and
        ' BusinessLogic. Because Controller is built once, its event handlers are never added
        ' twice.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)
        _customMethods.Initialise()
      Catch ex As ScreenDataException
        SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        SetAbortAndClose(DataErrorTypes.General, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        ' Runs whether or not an exception was caught, so an abort set here or earlier is always
        ' reported.
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()

      With Fields

        .InvoiceDateDatePicker.ControlPermissions.ApplyPermissionType()
        .InvoiceDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
        .InvoiceNoTextBox.ControlPermissions.ApplyPermissionType()
        .InvoiceNoTextBox_Label.ControlPermissions.ApplyPermissionType()
        .NotesTextBox.ControlPermissions.ApplyPermissionType()
        .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
        .SupplierIDSelector.ControlPermissions.ApplyPermissionType()
        .SupplierIDSelector_Label.ControlPermissions.ApplyPermissionType()
        .SupplierIDSelector_Button.ControlPermissions.ApplyPermissionType()
        .TotalExcVATTextBox.ControlPermissions.ApplyPermissionType()
        .TotalExcVATTextBox_Label.ControlPermissions.ApplyPermissionType()
        .TotalIncVATTextBox.ControlPermissions.ApplyPermissionType()
        .TotalIncVATTextBox_Label.ControlPermissions.ApplyPermissionType()
        .TotalVATTextBox.ControlPermissions.ApplyPermissionType()
        .TotalVATTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CurrencyCodeTextBox.ControlPermissions.ApplyPermissionType()
        .CurrencyCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    Public Overrides Sub ShowScreen()
      ' Events are suppressed so that clearing the cache does not trigger change handlers. Because
      ' IsInitialised is still False at this point, the following Refresh always reloads the
      ' controls.
      WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      WFSV.IsSuppressEvents = False
      Refresh()
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
      DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
      ' Captured after Refresh so the date picker's initial value is the loaded or defaulted date.
      ' IsInitialised is set only afterwards.
      DataBinder.SetControlInitialValues()
      IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try
        ' Controls are reloaded unless the screen is initialised, not dirty and the screen data is
        ' valid. For example, initialised=True, dirty=False and valid=True skips the reload, while
        ' dirty=True or valid=False reloads and overwrites the fields.
        If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse
           Not SCREENDATA.IsValid() Then _dataBinder.RefreshControls()
        IsContentShowing = True
        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Initial, Nothing)
        _businessLogic.RefreshState()
        SelectInitialControl()
        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
      Catch ex As ScreenDataException
        SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        SetAbortAndClose(DataErrorTypes.General, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
      If Not InitialControl Is Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If
    End Sub

#End Region

#Region " Methods "

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    ''' <summary>
    ''' Starts the tab-order search from the form itself with wrap on, which lands on the first
    ''' tab-stop control. A NonMaskedTextBox there also has its text selection reset.
    ''' </summary>
    Friend Sub SelectFirstControl()
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
        CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If
    End Sub

#End Region

  End Class

End Namespace
