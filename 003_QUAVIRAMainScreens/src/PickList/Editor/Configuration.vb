' Ties together the Pick List editor's parts: it holds the screen's Fields, DataBinder,
' BusinessLogic, Controller and View, and they all reach one another through it. Initialise
' creates those parts, and ShowScreen then runs the first load. Refresh reloads the controls only
' when needed, then recomputes the save and cancel permissions and the add or edit state, and sets
' focus. Key presses go to BusinessLogic. Every guarded step records its failure with
' SetAbortAndClose and hands the screen to MainForm.ScreenCriticalError.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Panels
Imports QUAVIRA
Imports QUAVIRA.Cache
Imports QUAVIRA.Cache.ITEM_INFOSTRUCT
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Enums.SCREENDATASTRUCT
Imports QUAVIRA.ZoomBase.Zoomables

Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports QUAVIRA.Common.Helpers.RENNONOR


Namespace PickList.Editor

    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

#Region "Constructors"

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        ''' <summary>
        ''' By default a successful save closes the dialog with OK instead of resetting the form;
        ''' BusinessLogic.MainSaveButton_Click reads both flags.
        ''' </summary>
        Public Sub New()
            Me.IsInitialised = False
            Me.IsCloseOnSave = True
            Me.IsResetOnSave = False
        End Sub

#End Region

#Region "Initialise"

        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            ' IsInitialised is cleared here so that the next Refresh always reloads the controls.
            Me.IsInitialised = False
            Me.ClearAbortAndClose()

            ' Dialog Width and Height
            Me.DialogWidth = 590
            Me.DialogHeight = 429

            'Screen Name used to update the title
            Me.ScreenName = "PickList.Editor"
            'title on the outside of the screen 
            Me.ScreenTitle = "Add Pick List"

            Try
                ' Each part is created only when missing, so a repeated Initialise reuses the
                ' existing objects along with any state they hold, such as the dirty flag that
                ' BusinessLogic remembers.
                If (_fields Is Nothing) Then _fields = New Fields(Me)
                If (_dataBinder Is Nothing) Then _dataBinder = New DataBinder(Me)
                If (_businessLogic Is Nothing) Then _businessLogic = New BusinessLogic(Me)
                If (_controller Is Nothing) Then _controller = New Controller(Me)
                If (_view Is Nothing) Then _view = New View(Me)

            Catch ex As ScreenDataException
                Me.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, parameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(StandardError.UnhandledException, exception:=ex)
            Finally
                ' Either catch above sets the abort flag, and this check then passes the screen to
                ' critical-error handling.
                If (Me.IsAbortAndClose) Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

#End Region

#Region "GUI Functions"

        ''' <summary>
        ''' Applies the stored permission to each location combo, the notes box, the suggestion
        ''' check box, their labels and the save button; the cancel button is not set here.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                .FromLocationIDComboBox.ControlPermissions.ApplyPermissionType()
                .FromLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .NotesTextBox.ControlPermissions.ApplyPermissionType()
                .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ToLocationIDComboBox.ControlPermissions.ApplyPermissionType()
                .ToLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .PopulateWithSuggestionCheckBox.ControlPermissions.ApplyPermissionType()
                .PopulateWithSuggestionCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()

            'Purpose: clears the cached screen data on the first load of the screen so that
            'the user does not see the previous user's data when the screen is loaded.

            WFSV.IsSuppressEvents = True

            ' -- Zoom Fields

            SCREENDATA.CacheItem = Nothing
            ' The screen's cached item and both location zoom cache items are cleared while
            ' IsSuppressEvents is True, so a new load starts without earlier selections.
            SCREENDATA.FromLocationIDComboBox_CACHEITEM = Nothing
            SCREENDATA.ToLocationIDComboBox_CACHEITEM = Nothing

            WFSV.IsSuppressEvents = False

            ' IsInitialised is still False at this point, so this Refresh always calls
            ' RefreshControls.
            Me.Refresh()

            Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
            Me.DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl

            ' The initial values are set after Refresh, and IsInitialised is set last. Later
            ' Refresh calls then reload controls only when the data is dirty or SCREENDATA is
            ' invalid.
            Me.DataBinder.SetControlInitialValues()
            Me.IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()

            Try
                'Set the control data
                If Me.IsInitialised = False OrElse _dataBinder.IsDirty OrElse (SCREENDATA.IsValid = False) Then
                    ' For example, after a save with IsCloseOnSave and IsResetOnSave both False,
                    ' BusinessLogic clears IsInitialised and calls Refresh, so the controls are
                    ' reloaded here.
                    _dataBinder.RefreshControls()
                End If

                Me.IsContentShowing = True

                ' -- Set Is Valid Variable
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Initial)

                ' -- Set states
                _businessLogic.RefreshState()

                ' Focus is set only after the permissions and the add or edit state have been
                ' applied.
                Me.SelectInitialControl()

                'record count refresh
                If (IsRefreshMenuCount) Then MainForm.RefreshMenuItems()

            Catch ex As ScreenDataException
                Me.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, parameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(StandardError.UnhandledException, exception:=ex)
            Finally
                If (Me.IsAbortAndClose) Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            ' F7 and F8 move focus backward and forward, F11 and F12 highlight cancel and save,
            ' and Alt+C and Alt+S click cancel and save.
            _businessLogic.KeyDown(key)
        End Sub

        ' -- M A N A G E   C O N T R O L   F O C U S

        Public Overrides Sub SelectInitialControl()
            ' A set InitialControl is both focused and selected; otherwise the first tab-stop
            ' control is chosen.
            If (Not Me.InitialControl Is Nothing) Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        ''' <summary>
        ''' Selects the next control in the control list.
        ''' </summary>
        Friend Shadows Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
            ' With wrap set, moving past the last tab stop returns to the first one, and moving
            ' back from the first goes to the last.
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        ''' <summary>
        ''' Makes the first control on the own tab index the current active control 
        ''' </summary>
        Friend Shadows Sub SelectFirstControl()

            ' Passing the screen itself as the start control selects its first tab stop; if that
            ' stop is a NonMaskedTextBox, its selection is reset.
            Me.Screen.SelectNextControl(Me.Screen, True, True, True, True)
            If (TypeOf Me.Screen.ActiveControl Is NonMaskedTextBox) Then
                DirectCast(Me.Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
            End If
        End Sub

#End Region

#Region "Helper Properties"

        Public Property IsInitialised As Boolean
        Public Property SpawnParameters As SpawnParameters
        Friend Property IsCloseOnSave As Boolean
        Friend Property IsResetOnSave As Boolean

        ''' <summary>
        ''' The DialogForm is returned typed as Object, so calls such as ActiveControl and
        ''' SelectNextControl on it are late bound.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return Me.DialogForm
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

        Friend Overloads ReadOnly Property Fields() As Fields
            Get
                ' Casts the base class's field store to this screen's Fields type.
                Return CType(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' True only when the active control's Name is exactly "CancelButton".
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#End Region
    End Class
End Namespace
