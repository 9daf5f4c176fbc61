' Drives the keyboard shortcuts, button permissions and the save and cancel flow of the supplier
' price import dialog, all through the shared Configuration held in _cfg. After initialisation
' both buttons get runtime permission R. The Save handler and the Alt+S and Alt+C shortcuts act
' only while the button's current permission is R. Saving runs the import through
' Main_PreSave_Action, which switches both buttons to RW while it works and back to R if it fails.
' Once the import has run, the handler closes or refreshes the dialog depending on the
' configuration's close and reset flags.
Imports System.Windows.Forms
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.BaseFormClasses

Namespace ExcelImport_SupplierPrice.Editor

  Public Class BusinessLogic

#Region " Screen Constants "

    ''' <summary>
    ''' Shared screen configuration that gives access to the form, its fields, the other logic
    ''' objects and the abort state; it is set once in the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region " Constructors "

    Sub New(config As Configuration)

      Me._cfg = config

    End Sub

#End Region

#Region " Event Procedures "

    ''' <summary>
    ''' Maps function keys and Alt keys to focus moves, button highlighting and button clicks;
    ''' because of the ElseIf chain, only the first matching key is handled.
    ''' </summary>
    Sub KeyDown(e As KeyEventArgs)

      Try

        With Me._cfg

          If e.KeyCode = Keys.F7 Then

            ' focus on previous control
            Me._cfg.SelectNextControl(Me._cfg.Screen.ActiveControl, False)

          ElseIf e.KeyCode = Keys.F8 Then

            ' focus on next control
            Me._cfg.SelectNextControl(Me._cfg.Screen.ActiveControl, True)

          ElseIf e.KeyCode = Keys.F12 Then

            Me._cfg.Fields.MainSaveButton.Highlight()

          ElseIf e.Alt = True And e.KeyCode = Keys.S Then

            ' Alt+S calls the same handler as a click, but only when the save button's current
            ' permission is R, so the shortcut cannot start a save the button would refuse; the
            ' handler then checks the permission again.
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.R Then
              .Fields.MainSaveButton.Select()
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If

          ElseIf e.KeyCode = Keys.F11 Then

            Me._cfg.Fields.MainCancelButton.Highlight()

          ElseIf e.Alt = True And e.KeyCode = Keys.C Then

            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.R Then
              .Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If

          End If

        End With

      Catch ex As ScreenDataException
        ' Screen data errors pass their own type, parameter text and user message, so the abort
        ' report keeps them; any other exception is reported as a custom screen code error.
        Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ex, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        Me._cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.Errors.CUSTOM_SCREEN_CODE_EXCEPTION, ex:=ex)

      Finally
        ' Runs whether or not an exception occurred, so an abort flagged by any handler called
        ' above also reaches the critical error path.
        If Me._cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me._cfg)
        End If
      End Try

    End Sub

#End Region

#Region " Refresh Control Permissions "

    ''' <summary>
    ''' Both flags are constants set to True, so the Else branch below is never taken and each call
    ''' leaves the save and cancel buttons with modal permission R; the arguments are not read.
    ''' </summary>
    Sub Main_RefreshControlPermissions(userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)

      With Me._cfg.Fields

        Const isMaintenanceAllowed As Boolean = True
        Const isEditAllowed As Boolean = True
        ' VB keeps a Static local per instance across calls; starting it as the opposite of
        ' isMaintenanceAllowed makes the first call enter the block and later calls skip it.
        Static wasMaintenanceAllowed As Boolean = Not isMaintenanceAllowed
        Dim maintenancePermissionType As Security.PermissionType
        Dim editPermissionType As Security.PermissionType

        ' only change permission settings when isMaintenanceAllowed has changed
        ' has to be static so value is from previous call to this method
        If isMaintenanceAllowed <> wasMaintenanceAllowed Then

          wasMaintenanceAllowed = isMaintenanceAllowed

          If isMaintenanceAllowed = True Then
            maintenancePermissionType = Security.PermissionType.W
            editPermissionType = Security.PermissionType.RW
          Else
            maintenancePermissionType = Security.PermissionType.R
            editPermissionType = Security.PermissionType.R
          End If

        End If

        If isMaintenanceAllowed = True AndAlso isEditAllowed = True Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.R
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.RW
        End If

        .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.R


      End With

    End Sub

#End Region

#Region " Main Cancel Button "

    ''' <summary>
    ''' Proceeds only when the save button's permission is R and the import in Main_PreSave_Action
    ''' succeeds; the validity flags are all True by then, so the outcome depends only on
    ''' IsCloseOnSave and IsResetOnSave.
    ''' </summary>
    Sub MainSaveButton_Click(sender As Object, e As EventArgs)

      Dim isPreSaveValid As Boolean = True
      Dim isSaveSuccessful As Boolean = True
      Dim isPostSaveValid As Boolean = False

      With Me._cfg.Fields

        If .MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.R Then
          Exit Sub
        End If

        'run prior to Main_PreSave(), to handle custom pre save actions
        If Not Me._cfg.BusinessLogic.Main_PreSave_Action() Then
          Exit Sub
        End If

        isPreSaveValid = True
        isPostSaveValid = True
        ' With both flags False, the screen is reinitialised here; with only IsResetOnSave True,
        ' it is reinitialised by the block below instead; with both True, the dialog result is set
        ' to OK and the block below still refreshes the screen.
        If isPreSaveValid And isSaveSuccessful Then
          If Me._cfg.IsCloseOnSave Then
            Me._cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
          ElseIf Me._cfg.IsResetOnSave = False Then
            Me._cfg.IsInitialised = False
            Me._cfg.Refresh()
          End If
        End If

        If isPreSaveValid And isSaveSuccessful And Me._cfg.IsResetOnSave Then
          Me._cfg.IsInitialised = False
          Me._cfg.Refresh()
        End If

      End With

    End Sub

    Sub CancelButton_Click(sender As Object, e As EventArgs)

      With Me._cfg.Fields

        ' Cancel does no permission check of its own; only the Alt+C shortcut checks before
        ' calling it.
        Me._cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel

      End With

    End Sub

#End Region

#Region " Screen Post Initialise Branches "

    ''' <summary>
    ''' Puts both buttons at R after initialisation, which is the state the save handler and the Alt
    ''' shortcuts require.
    ''' </summary>
    Friend Sub PostInitialise_Action()
      With Me._cfg.Fields
        .MainSaveButton.ControlPermissions.RuntimePermissionType = Security.PermissionType.R
        .MainCancelButton.ControlPermissions.RuntimePermissionType = Security.PermissionType.R
      End With
    End Sub

#End Region

#Region " Screen Pre Save Branches "

    ''' <summary>
    ''' Returns the import's Success flag; the hourglass is shown only around the import call. The
    ''' buttons are set to RW and applied before the import runs, and are put back to R only on
    ''' failure, so after a success they stay RW.
    ''' </summary>
    Friend Function Main_PreSave_Action() As Boolean

      With Me._cfg.Fields

        MousePointerHelper.ShowUIHourGlass()

        .MainSaveButton.ControlPermissions.RuntimePermissionType = Security.PermissionType.RW
        .MainCancelButton.ControlPermissions.RuntimePermissionType = Security.PermissionType.RW
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainCancelButton.ControlPermissions.ApplyPermissionType()

        Dim result = Me._cfg.CustomMethods.Import()

        MousePointerHelper.HideUIHourGlass()

        ' A failure without a message returns False silently, leaving the dialog open with both
        ' buttons back at R.
        If result.Success = False Then
          If result.HasMessage Then
            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserMessage, False)
          End If
          .MainSaveButton.ControlPermissions.RuntimePermissionType = Security.PermissionType.R
          .MainCancelButton.ControlPermissions.RuntimePermissionType = Security.PermissionType.R
          .MainSaveButton.ControlPermissions.ApplyPermissionType()
          .MainCancelButton.ControlPermissions.ApplyPermissionType()
        End If

        Return result.Success

      End With

    End Function

#End Region

#Region " Screen Post Save Branches "

#End Region

  End Class

End Namespace
