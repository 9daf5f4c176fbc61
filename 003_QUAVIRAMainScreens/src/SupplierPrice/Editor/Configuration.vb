' Hosts the supplier price editor dialog and builds its parts: the Fields, DataBinder,
' BusinessLogic, Controller and View objects each receive this configuration and reach one another
' through its properties. Initialise creates them, ShowScreen clears the cached screen data and
' runs Refresh, and Refresh reloads controls through the DataBinder before BusinessLogic applies
' permissions and state. The IsInitialised flag is shared with the DataBinder, which uses it to
' tell a first load from a later refresh. A ScreenDataException or other exception during
' Initialise or Refresh becomes an abort request that is reported to MainForm as a critical screen
' error.
Imports QUAVIRA.Main.Screens.SupplierPrice.Editor.Fields
Imports CloudStreet.WinForms
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings
Imports System.Windows.Forms

Namespace SupplierPrice.Editor
    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

#Region " Initialisation "
        ''' <summary>
        ''' Each part is created by Initialise only when the field is still Nothing, and is then
        ''' reused.
        ''' </summary>
        Dim _view As View
        Dim _dataBinder As DataBinder
        Dim _businessLogic As BusinessLogic
        Dim _controller As Controller

        ''' <summary>
        ''' False until ShowScreen finishes; while it is False, Refresh always reloads the controls
        ''' and DataBinder.RefreshControls clears them and takes the record ID from SpawnParameters.
        ''' </summary>
        Public Property IsInitialised As Boolean = False
        Public Property SpawnParameters As SpawnParameters
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
            Me.SpawnParameters = spawnParameters

            ' Resetting the flag and any earlier abort request makes the next Refresh behave as a
            ' first load.
            Me.IsInitialised = False
            ClearAbortAndClose()

            ' Set start and fit dialogues

            Me.DialogWidth = 520
            Me.DialogHeight = 318 + 53
            Me.ScreenName = "SupplierPrice.Editor"
            Me.ScreenTitle = "Supplier Price"

            ' Order matters: Controller's constructor attaches handlers to controls in Fields and
            ' to BusinessLogic methods, so both must exist before it, and the Nothing checks stop
            ' a repeated Initialise from building new objects and adding the handlers a second
            ' time.
            Try
                'Fields
                If _fields Is Nothing Then
                    _fields = New Fields(Me)
                End If
                'DataBinder
                If _dataBinder Is Nothing Then
                    _dataBinder = New DataBinder(Me)
                End If
                'BusinessLogic
                If _businessLogic Is Nothing Then
                    _businessLogic = New BusinessLogic(Me)
                End If
                'Controller
                If _controller Is Nothing Then
                    _controller = New Controller(Me)
                End If
                'View
                If _view Is Nothing Then
                    _view = New View(Me)
                End If

            Catch problem As Common.Structures.ScreenDataException
                SetAbortAndClose(problem.ErrorType, problem.Message, Nothing, problem.ParameterText, problem.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ProcResultErrorType.RunTime, exception:=ex)

            Finally
                ' Checked in Finally so an abort requested by either catch, or one already set
                ' inside the Try, is reported to MainForm.
                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Re-applies the permission type held by each editable control, its label, and the Save
        ''' and Delete buttons.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                .BatchPriceTextBox.ControlPermissions.ApplyPermissionType()
                .BatchPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
                .BatchSizeTextBox.ControlPermissions.ApplyPermissionType()
                .BatchSizeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .StockTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .StockTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .SupplierIDComboBox.ControlPermissions.ApplyPermissionType()
                .SupplierIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .ProductVolumeTextBox.ControlPermissions.ApplyPermissionType()
                .ProductVolumeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SupplierQuoteIDComboBox.ControlPermissions.ApplyPermissionType()
                .SupplierQuoteIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .CurrencyCodeTextBox.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Events are suppressed while the cached datasets are cleared; because Initialise left
        ''' IsInitialised False, the Refresh call then reloads every control before Save and Cancel
        ''' are bound to the dialog's Enter and Escape keys.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            ' Suppress the ScreenEvents
            WFSV.IsSuppressEvents = True

            ' Clear ScreenData
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.StockTypeIDComboBox_CACHEITEM = Nothing
            SCREENDATA.SupplierIDComboBox_CACHEITEM = Nothing
            SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM = Nothing

            ' Enable Screen Events
            WFSV.IsSuppressEvents = False

            ' Initialise Controls
            Me.Refresh()

            ' Set Buttons
            DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
            DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl

            ' Assign Control Initial Values
            Me.DataBinder.SetControlInitialValues()

            ' Initialised
            Me.IsInitialised = True
        End Sub

#End Region 'Initialisation

#Region " Refresh "

        ''' <summary>
        ''' Reloads controls, then applies permissions, the subtitle, state and focus in that order,
        ''' since permissions and state depend on the freshly loaded values.
        ''' </summary>
        Public Overrides Sub Refresh()
            ' Initialise wrapper
            Try
                ' Repopulate ScreenData
                If Not (Me.IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse
                   Not SCREENDATA.IsValid Then

                    ' Reached on a first load, when the form is dirty, or when SCREENDATA is
                    ' invalid; with IsInitialised True, IsDirty False and valid data the controls
                    ' keep their current values.
                    _dataBinder.RefreshControls()
                End If
                ' Set context showing flag (to stop F5 refresh from interfering with a screen)
                Me.IsContentShowing = True

                ' Configure Permissions
                Me._businessLogic.Main_RefreshControlPermissions(UserInteractionType.Initialise)

                ' SubTitle
                Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()

                ' Configure State
                Me._businessLogic.RefreshState()

                ' Select Control
                SelectInitialControl()

                ' Menu counts are refreshed only when the global flag asks for it.
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Catch problem As Common.Structures.ScreenDataException
                SetAbortAndClose(problem.ErrorType, problem.Message, Nothing, problem.ParameterText, problem.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ProcResultErrorType.RunTime, exception:=ex)

            Finally
                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

#End Region 'Refresh

#Region " Methods "
        ''' <summary>
        ''' Uses the View created in Initialise, so Initialise must have run first.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen
        End Function

        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' Focuses InitialControl when one is set; otherwise falls back to the first tab stop on
        ''' the dialog.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If Not (InitialControl Is Nothing) Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub
        Friend Sub SelectFirstControl()
            ' Starting the search from the form itself moves focus to the first tab-stop control
            ' in tab order, looking inside nested containers.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                DirectCast(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub
#End Region

#Region " Properties "
        ''' <summary>
        ''' The dialog form, typed as Object so the members called on it are resolved late at run
        ''' time.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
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
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' Compares by control name, so it is True only when the focused control is named
                ' exactly CancelButton.
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property
#End Region

    End Class

End Namespace
