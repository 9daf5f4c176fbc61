' Sets up and drives the Add Unlisted Stock dialog. Initialise sets the dialog size and titles and
' creates the Fields, DataBinder, BusinessLogic, Controller and View objects, which all share this
' configuration. ShowScreen clears the cached screen data and runs Refresh. It then hooks the save
' and cancel buttons to Enter and Escape, and only after that marks the screen initialised.
' Refresh reloads controls through the DataBinder when needed, then reapplies permissions, state
' and focus, and turns any exception into an abort through SetAbortAndClose.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace Stock_Add.Editor
  Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    Private _view As QUAVIRA.Main.Screens.Stock_Add.Editor.View
    Private _dataBinder As QUAVIRA.Main.Screens.Stock_Add.Editor.DataBinder
    Private _businessLogic As QUAVIRA.Main.Screens.Stock_Add.Editor.BusinessLogic
    Private _controller As QUAVIRA.Main.Screens.Stock_Add.Editor.Controller

    Public Sub New()
      ' By default a successful save closes the dialog rather than resetting it for another entry.
      IsInitialised = False
      IsCloseOnSave = True
      IsResetOnSave = False
    End Sub

    Public Property IsInitialised As Boolean
    Public Property SpawnParameters As SpawnParameters

    Friend Property IsCloseOnSave As Boolean
    Friend Property IsResetOnSave As Boolean

    Friend ReadOnly Property Screen() As Object
      Get
        Return DialogForm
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
        Return CType(_fields, Fields)
      End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

      ' Both flags are cleared first so that an earlier abort cannot carry over into this run.
      IsInitialised = False
      ClearAbortAndClose()

      Try
        DialogWidth = 620
        DialogHeight = 458
        ScreenName = "Stock_Add.Editor"
        ScreenTitle = "Add Unlisted Stock"

        ' Fields is created first, and Controller comes after BusinessLogic because its
        ' constructor attaches BusinessLogic handlers to Fields controls. The Is Nothing checks
        ' make a repeated Initialise reuse the existing objects.
        If _fields Is Nothing Then _fields = New QUAVIRA.Main.Screens.Stock_Add.Editor.Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New QUAVIRA.Main.Screens.Stock_Add.Editor.DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New QUAVIRA.Main.Screens.Stock_Add.Editor.BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New QUAVIRA.Main.Screens.Stock_Add.Editor.Controller(Me)
        If _view Is Nothing Then _view = New QUAVIRA.Main.Screens.Stock_Add.Editor.View(Me)

      Catch ex As ScreenDataException
        ' A ScreenDataException brings its own error type and messages, while any other exception
        ' is passed on whole with error type 19.
        SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

      Finally
        ' The Finally block runs whether or not an exception was caught, so an abort flagged by
        ' either handler reaches the main form's critical-error path.
        If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
      With Fields
      .LocationIDComboBox.ControlPermissions.ApplyPermissionType()
      .LocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .ProductIDComboBox.ControlPermissions.ApplyPermissionType()
      .ProductIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .StockQtyTextBox.ControlPermissions.ApplyPermissionType()
      .StockQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
      .NotesTextBox.ControlPermissions.ApplyPermissionType()
      .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
      .StockLocationIDComboBox.ControlPermissions.ApplyPermissionType()
      .StockLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Overrides Sub ShowScreen()

      ' Events are suppressed while the cached items are cleared so that clearing them does not
      ' fire the BusinessLogic handlers. Because IsInitialised is still False, the Refresh that
      ' follows resets the fields and reloads the lists.
      WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      SCREENDATA.LocationIDComboBox_CACHEITEM = Nothing
      SCREENDATA.ProductIDComboBox_CACHEITEM = Nothing
      SCREENDATA.StockLocationIDComboBox_CACHEITEM = Nothing
      WFSV.IsSuppressEvents = False

      Me.Refresh()

      ' Enter then triggers the save button and Escape the cancel button, as with the standard
      ' form AcceptButton and CancelButton.
      Screen.AcceptButton = Fields.MainSaveButton.ButtonControl
      Screen.CancelButton = Fields.MainCancelButton.ButtonControl
      DataBinder.SetControlInitialValues()
      ' This is set only after the first refresh, so later refreshes keep the user's entries
      ' instead of reapplying the spawn defaults.
      IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try
        ' The empty Then branch means controls reload unless the screen is initialised, clean and
        ' SCREENDATA is valid. For example, a first show (not initialised) or an edited screen
        ' (dirty) both reload.
        If (IsInitialised AndAlso Not _dataBinder.IsDirty) AndAlso SCREENDATA.IsValid Then
        Else
          _dataBinder.RefreshControls()
        End If

        IsContentShowing = True

        _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Main_Refresh, Nothing)
        _businessLogic.RefreshState()
        SelectInitialControl()

        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
      Catch ex As ScreenDataException
        SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

      Finally
        If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
      End Try

    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If
    End Sub

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
      ' Starting from the form itself picks its first tab stop; if that is a NonMaskedTextBox, its
      ' selection is reset.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End Sub

  End Class

End Namespace
