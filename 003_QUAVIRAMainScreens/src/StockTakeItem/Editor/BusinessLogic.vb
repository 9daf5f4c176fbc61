' Handles user interaction for the stocktake item editor dialog: keyboard shortcuts, field-change
' events, validity checks, save and cancel. Each field change marks the shared DataBinder dirty
' and then recalculates button permissions through Main_RefreshControlPermissions, which relies on
' Main_IsValid. Every guarded handler records a failure in the Configuration's abort-and-close
' state, and its Finally block then reports it through MainForm.ScreenCriticalError. Saving
' requires an Enabled save button and a passing DataBinder pre-save step. After that the dialog
' either returns OK or refreshes itself, depending on the Configuration's close and reset flags.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace StockTakeItem.Editor
  Public Class BusinessLogic

    ''' <summary>
    ''' The owning Configuration, which gives access to the fields, the data binder, the dialog form
    ''' and the abort-and-close state.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Rebuilt from GetState by RefreshState, and Nothing until RefreshState first runs.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState() As State
      Get
        Return _currentState
      End Get
    End Property

    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub


    ''' <summary>
    ''' F7 and F8 move focus backward and forward through tab-stop controls. F12 and F11 only
    ''' highlight the buttons. Alt+S and Alt+C act only when the button's current permission is
    ''' Enabled: they select the button, then call its handler with Nothing arguments, which neither
    ''' handler reads.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

      Try
        With _cfg
          If (e.KeyCode = Keys.F7) Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
          ElseIf (e.KeyCode = Keys.F8) Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
          ElseIf (e.KeyCode = Keys.F12) Then
            _cfg.Fields.MainSaveButton.Highlight()
          ElseIf (e.Alt And e.KeyCode = Keys.S) Then
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.MainSaveButton.Select()
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
          ElseIf (e.KeyCode = Keys.F11) Then
            _cfg.Fields.MainCancelButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.C Then
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
          End If
        End With
      Catch ex As ScreenDataException
        ' A ScreenDataException carries its own error type and user message. Any other exception
        ' is reported as a ScreenConfiguration error.
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorType.ScreenConfiguration, Nothing, ex)
      Finally
        ' This runs after either catch path and after normal completion, so the critical error is
        ' raised whenever the abort flag is set.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub


    ''' <summary>
    ''' Clears the stock location choice, then reloads the stock location list for the current
    ''' location. With no location, the combo's dependency permission drops to None and no list is
    ''' fetched.
    ''' </summary>
    Public Sub LocationID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          .StockLocationIDComboBox.SelectedValue = Nothing
          If .LocationID IsNot Nothing Then
            .StockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Modal
            ' The fetched list is kept in screen data. ShowScreen resets this cache item to
            ' Nothing before the first refresh.
            SCREENDATA.StockLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(Nothing, .LocationID)
            ' A failed fetch is thrown so that it reaches the ScreenDataException handler below
            ' and closes the screen.
            If Not SCREENDATA.StockLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.StockLocationIDComboBox_CACHEITEM)
            ' The suppression flag is raised only around Initialize and lowered straight after it.
            WFSV.IsSuppressEvents = True
            .StockLocationIDComboBox.Initialize(SCREENDATA.StockLocationIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)
            WFSV.IsSuppressEvents = False
          Else
            .StockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.None
          End If
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorType.ScreenConfiguration, Nothing, ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' This handler and the two SelectedValueChanged handlers below behave the same way: any edit
    ''' marks the form dirty, then save and cancel permissions are recalculated.
    ''' </summary>
    Public Sub ActualItemQtyTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields

          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.None)
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorType.ScreenConfiguration, Nothing, ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub ProductIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields

          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.None)
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorType.ScreenConfiguration, Nothing, ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub StockLocationIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields

          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.None)
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorType.ScreenConfiguration, Nothing, ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Save is enabled only when there are unsaved edits and Main_IsValid passes. For example, a
    ''' dirty form with all four values set enables Save, but a dirty form with no quantity, or a
    ''' clean form after Refresh, disables it. Cancel stays enabled in every case.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
      ' A Static local in an instance method keeps its value per instance across calls and starts
      ' False. The branch below therefore runs only when dirtiness changes, such as False to True
      ' on the first edit.
      Static main_IsDirtyLast As Boolean
      Dim fieldPermissionType As PermissionType
      Dim buttonPermissionType As PermissionType

      '-------------------------------------------------------------------------------------------------------------------------
      With _cfg.Fields
        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
        Dim isValid As Boolean = True
        If Not Main_IsValid() Then isValid = False

        If isDirty <> main_IsDirtyLast Then
          main_IsDirtyLast = isDirty
          If isDirty Then
            fieldPermissionType = PermissionType.None
            buttonPermissionType = PermissionType.Disabled
          Else
            fieldPermissionType = PermissionType.Modal
            buttonPermissionType = PermissionType.Modal
          End If
        End If

        If isDirty AndAlso isValid Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ' While edits exist the button reads "&Cancel", giving the Alt+C mnemonic; otherwise its
        ' default caption is restored.
        If isDirty Then .MainCancelButton.Caption = "&Cancel" Else .MainCancelButton.ResetCaption()
        .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

      End With
    End Sub

    ''' <summary>
    ''' Returns False at the first missing value: the stocktake ID, the quantity, the product or the
    ''' stock location. All four must be non-Nothing for the form to count as valid.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
      With _cfg.Fields
        If .StocktakeID Is Nothing Then Return False
        If .ActualItemQtyTextBox.Value Is Nothing Then Return False
        If .ProductIDComboBox.SelectedValue Is Nothing Then Return False
        If .StockLocationIDComboBox.SelectedValue Is Nothing Then Return False

        Return True
      End With
    End Function

    ''' <summary>
    ''' The first flag is True when StocktakeItemID is Nothing and the second is its opposite, so
    ''' exactly one of them is set.
    ''' </summary>
    Protected Function GetState() As State
      With _cfg.Fields
        Return New State(.StocktakeItemID Is Nothing, .StocktakeItemID IsNot Nothing)
      End With
    End Function

    ''' <summary>
    ''' Refresh calls this after Main_RefreshControlPermissions. Resetting and reapplying here makes
    ''' the save button show the modal permission that was just computed.
    ''' </summary>
    Public Sub RefreshState()

      Try
        With _cfg.Fields
          _currentState = GetState()
          .MainSaveButton.ControlPermissions.ResetState()
          .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorType.ScreenConfiguration, Nothing, ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' The Enabled check blocks saving through any caller, and a False result from Main_PreSave
    ''' stops the save before Main_Save runs. With the constructor defaults (IsCloseOnSave True,
    ''' IsResetOnSave False), a successful save sets DialogResult to OK.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      Dim IsSaveSuccess As Boolean = True
      Dim IsSaveClose As Boolean = True
      Dim IsSaved As Boolean = False

      With _cfg.Fields
        If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then Return
        If Not _cfg.DataBinder.Main_PreSave() Then Return

        IsSaveSuccess = _cfg.DataBinder.Main_Save()


        If IsSaveSuccess Then
          IsSaved = True
        End If
        If IsSaveSuccess And IsSaveClose Then

          If _cfg.IsCloseOnSave Then
            _cfg.DialogForm.DialogResult = DialogResult.OK
          ElseIf Not _cfg.IsResetOnSave Then
            ' Clearing IsInitialised makes Refresh reload the controls and rerun PostInitialise,
            ' as on the first showing.
            _cfg.IsInitialised = False
            _cfg.Refresh() '->To prevent the form from being set to Modified
          End If
        End If
        ' If both IsCloseOnSave and IsResetOnSave are True, the dialog gets OK and is also
        ' refreshed.
        If IsSaveSuccess And IsSaveClose AndAlso _cfg.IsResetOnSave Then
          _cfg.IsInitialised = False
          _cfg.Refresh() '->To prevent the form from being set to Modified
        End If

      End With
    End Sub

    ''' <summary>
    ''' Sets Cancel whether or not there are unsaved edits. The permission check happens only on the
    ''' Alt+C path in KeyDown.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields


        _cfg.DialogForm.DialogResult = DialogResult.Cancel


      End With

    End Sub

  End Class

End Namespace
