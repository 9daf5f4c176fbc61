' Wires together the move-stock editor: builds its fields, data binder, business logic, controller
' and view, sizes and titles the dialog, and drives its lifecycle. ShowScreen clears cached screen
' data, refreshes, binds Enter and Escape to Save and Cancel, records initial values and marks the
' screen initialised. Refresh reloads controls only when needed, then recomputes button
' permissions, state and initial focus. Key presses are handed to the business logic, and the
' navigation helpers move focus through the dialog's tab stops.
Namespace BrokingStock_Move.Editor
Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

#Region "Private Fields"

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#End Region

#Region "Properties"

    ''' <summary>
    ''' False until ShowScreen completes, and cleared again by a save that reloads; while it is
    ''' False, Refresh reloads controls from data.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters
    ''' <summary>
    ''' These defaults make a successful save close the dialog with OK rather than reload or reset
    ''' the screen.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

#End Region

#Region "Accessors"

    ''' <summary>
    ''' Typed as Object, so ActiveControl and SelectNextControl are resolved by late binding at run
    ''' time against the dialog form.
    ''' </summary>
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

    ''' <summary>
    ''' Shadows the base Fields to expose the editor's own Fields type over the same _fields
    ''' storage.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields As Fields
        Get
            Return DirectCast(_fields, Fields)
        End Get
    End Property

    ''' <summary>
    ''' Compares by control name, so it is True only when the focused control is named exactly
    ''' "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Me.Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Components are created only when absent, so calling this again keeps the existing instances
    ''' while resetting the spawn parameters, the abort state and the dialog settings. Each
    ''' component receives this configuration and reaches the others through it.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

        Me.SpawnParameters = spawnParameters

        IsInitialised = False

        ClearAbortAndClose()

        DialogWidth = 620
        DialogHeight = 400

        ScreenName = "BrokingStock_Move.Editor"
        ScreenTitle = "Move Broking Stock"
        Try

            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException

            SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            SetAbortAndClose(19, , ex)

        Finally

            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

        End Try

    End Sub

    ''' <summary>
    ''' Pushes each field's and label's configured permission onto its control, and also onto the
    ''' Save button.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Fields

            .ClientNameTextBox.ControlPermissions.ApplyPermissionType()
            .ClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .LocationNameTextBox.ControlPermissions.ApplyPermissionType()
            .LocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ProductFullNameTextBox.ControlPermissions.ApplyPermissionType()
            .ProductFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .StockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
            .StockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .StockQtyTextBox.ControlPermissions.ApplyPermissionType()
            .StockQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .LocationIDComboBox.ControlPermissions.ApplyPermissionType()
            .LocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .ToStockLocationIDComboBox.ControlPermissions.ApplyPermissionType()
            .ToStockLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()

            .MainSaveButton.ControlPermissions.ApplyPermissionType()


        End With

    End Sub

    Public Overrides Sub ShowScreen()
        ' Events are suppressed while the cache entries are cleared, so clearing them does not
        ' trigger the change handlers.
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.LocationIDComboBox_CACHEITEM = Nothing
        SCREENDATA.ToStockLocationIDComboBox_CACHEITEM = Nothing
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

        ' Refresh runs while IsInitialised is still False, so the controls are always loaded from
        ' data on first show.
        Refresh()

        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

        ' Initial values are recorded after Refresh has loaded the controls.
        DataBinder.SetControlInitialValues()

        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try

            ' Controls are reloaded when the screen is not initialised, has unsaved edits, or the
            ' cached screen data is invalid; otherwise the current values are kept.
            If Me.IsInitialised = False OrElse _dataBinder.IsDirty OrElse SCREENDATA.IsValid() = False Then _dataBinder.RefreshControls()

            IsContentShowing = True


            '3. Set Permissions (Form)
            _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)

            '4. Calculate current state
            _businessLogic.RefreshState()

            '5. select initial control
            SelectInitialControl()

            If QUAVIRA.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException

            SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            SetAbortAndClose(19, , ex)

        Finally

            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

        End Try

    End Sub

    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Focuses the configured initial control if there is one; otherwise it selects the first tab
    ''' stop.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As Windows.Forms.Control, ByVal isForward As Boolean)
        ' Wraps at both ends and includes nested containers, so F7 and F8 cycle through every tab
        ' stop.
        Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the form itself selects its first tab stop; if that is a NonMaskedTextBox,
        ' its text selection is then reset.
        Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        If TypeOf Me.Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            Dim txtBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox = CType(Me.Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox)
            txtBox.ResetSelection()
        End If

    End Sub

End Class
End Namespace
