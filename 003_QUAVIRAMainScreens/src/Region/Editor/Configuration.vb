' Wires the region editor screen together and drives its lifecycle. Initialise sets the dialog
' size and names and creates the Fields, DataBinder, BusinessLogic, Controller and View only when
' they are missing, reusing them on later calls. ShowScreen clears the cached screen item,
' refreshes, binds Enter and Escape to Save and Cancel, loads initial values and only then marks
' the screen initialised. Refresh reloads controls when needed, then recalculates button
' permissions and state and sets focus; rendering goes to the View and key handling to
' BusinessLogic.
Imports QUAVIRA.Common.CONSTANTS.Databases
Imports QUAVIRA.Common.CONSTANTS.Functions
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.CONSTANTS
Imports QUAVIRA.Common.Structures

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings

Namespace Region.Editor

Public Class Configuration
    Inherits Base.Configuration

    Dim _view As View
    Dim _dataBinder As DataBinder
    Dim _businessLogic As BusinessLogic
    Dim _controller As Controller

#Region "Class Level Properties"

    Public Property IsInitialised() As Boolean = False
    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' Read by BusinessLogic.MainSaveButton_Click: by default a successful save closes the dialog
    ''' with OK; with IsCloseOnSave off the screen stays open on the saved record, and IsResetOnSave
    ''' reloads it after post-save processing.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Typed as Object, so members used on it such as ActiveControl and SelectNextControl are bound
    ''' late, at run time.
    ''' </summary>
    Friend ReadOnly Property Screen() As Object
        Get
            Return DialogForm
        End Get
    End Property

#End Region

#Region "Member Class Access"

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

    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            ' Matches the focused control by its Name alone.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

#End Region

#Region "Screen Handlers"

    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

        ' Cleared so the next Refresh reloads the controls; ShowScreen sets it again at the very
        ' end.
        IsInitialised = False

        ClearAbortAndClose()

        DialogWidth = 570
        DialogHeight = 313

        ScreenName = "Region.Editor"
        ScreenTitle = "Geo Tree Item"

        Try
            ' Ensure Fields are always valid.
            If _fields Is Nothing Then _fields = New Fields(Me)

            ' Ensure Class Level Data is always valid.
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            ' Each part receives this Configuration and reaches the others through it, as
            ' BusinessLogic does through Fields and DataBinder.
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

        Catch exScreen As ScreenDataException
            SetAbortAndClose(exScreen.ErrorType, exScreen.Message, Nothing, exScreen.ParameterText, exScreen.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            ' Halt the program execution if required.
            If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    ''' <summary>
    ''' Applies permission types to each field, its label, and the Save and Delete buttons; the
    ''' Cancel button is not included.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Fields

            .RegionCodeTextBox.ControlPermissions.ApplyPermissionType()
            .RegionCodeTextBox_Label.ControlPermissions.ApplyPermissionType()

            .RegionNameTextBox.ControlPermissions.ApplyPermissionType()
            .RegionNameTextBox_Label.ControlPermissions.ApplyPermissionType()

            .ParentRegionNameTextBox.ControlPermissions.ApplyPermissionType()
            .ParentRegionNameTextBox_Label.ControlPermissions.ApplyPermissionType()

            .RegionTypeNameTextBox.ControlPermissions.ApplyPermissionType()
            .RegionTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()

            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainDeleteButton.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

    Public Overrides Sub ShowScreen()

        ' Events are suppressed only while the cached screen item is cleared, and are enabled
        ' again before Refresh runs.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        WFSV.IsSuppressEvents = False
        ' This is where we "Refresh"
        Refresh()

        ' Tie in the buttons to allow us to fire the right events
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        ' With these set as the form's accept and cancel buttons, Enter presses the Save button
        ' control and Escape the Cancel button control.
        DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

        ' Runs after Refresh, which on a first show has already reloaded the controls because
        ' IsInitialised is still False.
        DataBinder.SetControlInitialValues()

        ' Activate Event based processing from this point on (post Initialisation) 
        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try
            With Fields

                ' Controls are reloaded on a first or reset show (IsInitialised False), when there
                ' are unsaved changes, or when the screen data is no longer valid; otherwise
                ' current values are kept.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                    _dataBinder.RefreshControls()
                End If

                Me.IsContentShowing = True

                ' Permissions are computed before RefreshState, which then reapplies them to Save
                ' and Delete.
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.ClassOperationStart)

                _businessLogic.RefreshState()

                SelectInitialControl()

                If Common.Helpers.RENNONOR.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

            End With

        Catch exScreen As ScreenDataException
            SetAbortAndClose(exScreen.ErrorType, exScreen.Message, Nothing, exScreen.ParameterText, exScreen.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            ' Halt the program execution if required.
            If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

#End Region

#Region "UI Rendering"

    Public Overrides Function GetScreenView() As LayoutPanel
        ' Here we delegate the mechanics of rendering the UI to a PLV
        Return _view.CreateScreen()
    End Function


#End Region

#Region "Delegate Event Handling"

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        ' Delegate Event Handling to the BUSP.
        _businessLogic.KeyDown(key)
    End Sub

#End Region


#Region "Initial Control Logic"

    Public Overrides Sub SelectInitialControl()

        If InitialControl IsNot Nothing Then
            ' See if we have assigned a specific control for the initial focus.
            ' If there is one then use it.
            InitialControl.Focus()
            ' Both focus and selection are set on the chosen control.
            InitialControl.Select()
        Else
            ' Otherwise default to the first control.
            SelectFirstControl()
        End If

    End Sub

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' Moves among tab stops, including those inside nested containers, and wraps past the last
        ' or first control, so F7 and F8 cycle endlessly.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()

        ' Starting from the screen itself selects its first tab stop; if that is a
        ' NonMaskedTextBox its selection is then reset.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        If TypeOf Screen.ActiveControl Is TextBoxes.NonMaskedTextBox Then
            CType(Screen.ActiveControl, TextBoxes.NonMaskedTextBox).ResetSelection()
        End If

    End Sub

#End Region

End Class
End Namespace
