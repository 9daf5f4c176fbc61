' Runs the setup, display and refresh cycle of the "Add Sales Order" dialog. Initialise builds the
' screen's helper objects once and hands each this configuration so they can reach one another
' through its properties. ShowScreen clears the cached combo box items, calls Refresh, wires the
' Enter and Esc keys and then marks the screen initialised. Until that flag is set, Refresh treats
' every call as the first one: it reloads the controls and runs the custom post-initialise step.
' Errors in Initialise and Refresh are turned into an abort-and-close state and reported through
' MainForm.ScreenCriticalError.
Option Explicit On

Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Utilities
Imports System.Windows.Forms.DialogResult
Imports System.Windows.Forms
Imports QUAVIRA.Main.Utilities

Namespace SalesOrder.Editor

    Public Class Configuration

#Region " Initialisation "

        Inherits CloudStreet.WinForms.Base.Configuration
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods


#End Region

#Region " Screen Initialisation "
        ''' <remarks>
        ''' Override to initialise configuration events and classes.</remarks>
        ''' <exception cref="ScreenDataException"></exception>
        Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            ' Resetting the flag makes the next Refresh take its first-time path again, reloading
            ' the controls and running PostInitialise.
            IsInitialised = False

            ' Clears any earlier abort so that the Finally block only reports a failure from this
            ' run.
            ClearAbortAndClose()

            DialogWidth = 620
            DialogHeight = 429
            ScreenName = "SalesOrder.Editor"
            ScreenTitle = "Add Sales Order"

            Try
                ' Each helper is only created when missing, so a repeat Initialise reuses the
                ' existing instances and only reruns CustomMethods.Initialise.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                ' The Controller constructor wires events using config.Fields and
                ' config.BusinessLogic, so both must already be set by the lines above.
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                _customMethods.Initialise()

            Catch ex As ScreenDataException
                ' A ScreenDataException carries its own error type, parameter text and user
                ' message into the abort state. Any other exception below is recorded as a generic
                ' TryCatchError.
                SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                SetAbortAndClose(ErrorType.TryCatchError, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\Configuration.vb", "Initialise")
            End Try

        End Sub
#End Region


#Region " Permissions Initialisation "
        ''' <summary>
        ''' Each selector is covered together with its label and, where it has one, its button.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            ' Do this here using ApplyPermissionType
            '  else Visible and Read Only will come up with their True values and show.

            With Fields
                .ClientIDSelector.ControlPermissions.ApplyPermissionType()
                .ClientIDSelector_Label.ControlPermissions.ApplyPermissionType()
                .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
                .SaleByUIDComboBox.ControlPermissions.ApplyPermissionType()
                .SaleByUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .StockTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .StockTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .SellingClientIDSelector.ControlPermissions.ApplyPermissionType()
                .SellingClientIDSelector_Label.ControlPermissions.ApplyPermissionType()
                .SellingClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
                .DeliveryLocationIDComboBox.ControlPermissions.ApplyPermissionType()
                .DeliveryLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .DispatchLocationIDComboBox.ControlPermissions.ApplyPermissionType()
                .DispatchLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .OrderContactIDComboBox.ControlPermissions.ApplyPermissionType()
                .OrderContactIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .SaleLocationIDComboBox.ControlPermissions.ApplyPermissionType()
                .SaleLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With

        End Sub
#End Region

#Region " Screen Generation "
        ''' <summary>
        ''' Called after the Databinding has set the screen.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            ' The cache clears are bracketed by setting WFSV.IsSuppressEvents to True and then
            ' back to False.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.SaleByUIDComboBox_CACHEITEM = Nothing
            SCREENDATA.StockTypeIDComboBox_CACHEITEM = Nothing
            SCREENDATA.DeliveryLocationIDComboBox_CACHEITEM = Nothing
            SCREENDATA.DispatchLocationIDComboBox_CACHEITEM = Nothing
            SCREENDATA.OrderContactIDComboBox_CACHEITEM = Nothing
            SCREENDATA.SaleLocationIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False

            '  This does the full Refresh
            Refresh()

            '  Set Enter / Esc buttons
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            ' With these set, Enter on the dialog clicks the save button and Esc clicks the cancel
            ' button, as standard WinForms behaviour.
            DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl


            DataBinder.SetControlInitialValues()

            ' Set last, so any Refresh during ShowScreen still takes the first-time path. Later
            ' Refresh calls skip PostInitialise.
            IsInitialised = True

        End Sub

#End Region


#Region " Screen Refresh "
        ''' <summary>
        ''' Full refresh of screen Called by Business Logic Refresh Event handlers
        ''' </summary>
        Public Overrides Sub Refresh()
            '  This refreshes the current state.
            Try
                ' Controls are reloaded unless the screen is initialised, not dirty and has valid
                ' data. For example: initialised, clean and valid skips the reload; initialised
                ' but dirty reloads; not initialised always reloads; invalid data always reloads.
                If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then
                    _dataBinder.RefreshControls()
                End If
                IsContentShowing = True

                If Not IsInitialised Then
                    ' This sets the control values from the Custom method on the first refresh
                    CustomMethodResult = _customMethods.PostInitialise()
                    If CustomMethodResult.HasMessage Then
                        ' A post-initialise result that carries a message aborts the screen
                        ' through the ScreenDataException handler below.
                        Throw New ScreenDataException(CustomMethodResult)
                    End If
                End If

                '  Set permissions and enabled
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Operation, Nothing)

                '  Set the screen state
                _businessLogic.RefreshState()

                '  Sets the Initial Control
                SelectInitialControl()

                '  Sort out the menus (icons)
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Catch ex As ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                SetAbortAndClose(ErrorType.TryCatchError, Nothing, ex, Nothing, Nothing, Nothing)

            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\Configuration.vb", "Refresh")

            End Try

        End Sub

#End Region

#Region " Screen Display "
        Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()

        End Function

#End Region

#Region " Screen Diagnostics Handlers "
        ''' <summary>
        ''' Accepts Key events and passes them to Business Logic
        ''' </summary>
        ''' <param name="key"></param>
        ''' <remarks>Good for setting debug break points on key input</remarks>
        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub
#End Region

#Region " Screen Tools "
        Public Overrides Sub SelectInitialControl()
            ' This selects the control that has been set to be active initially
            '  else it selects the first control
            If InitialControl IsNot Nothing Then
                ' Focus is given first and then Select is called, so the chosen control both gets
                ' focus and becomes the active selection.
                InitialControl.Focus()
                InitialControl.Select()

            Else
                SelectFirstControl()

            End If

        End Sub


        Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)
            ' Only tab-stop controls are visited, nested containers are searched, and the search
            ' wraps past the last control back to the first.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

        End Sub


        Friend Sub SelectFirstControl()
            '  Move to the next Tab Stop control
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            ' Starting the search from the form itself selects the first tab-stop control in tab
            ' order. If that control is a text box, its contents are then selected.
            If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                '  Select the text box contents
                CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If

        End Sub


        ''' <summary>
        ''' The property is typed as Object, so member calls on it, such as SelectNextControl and
        ''' ActiveControl, are resolved at run time.
        ''' </summary>
        Friend ReadOnly Property Screen() As Object
            '  Return the current screen form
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
                Return CType(_fields, Fields)
            End Get
        End Property


        Friend ReadOnly Property IsCancelButtonActive As Boolean
            '  Return True if the cancel button is the active control.
            Get
                ' This compares the control's Name text, not its identity, so it is only True when
                ' the focused control is named exactly "CancelButton".
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#End Region


#Region " Screen Methods Properties "

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

        ''' <summary>
        ''' Set by ShowScreen after the first refresh and reset by Initialise. Refresh uses it to
        ''' tell the first call from later ones.
        ''' </summary>
        Public Property IsInitialised As Boolean = False

        Public Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' Holds the result of the last PostInitialise call made by Refresh.
        ''' </summary>
        Friend Property CustomMethodResult As ICustomMethodResult

        ''' <summary>
        ''' These default to closing the screen after a save and not resetting it.
        ''' </summary>
        Friend Property IsCloseOnSave As Boolean = True

        Friend Property IsResetOnSave As Boolean = False

#End Region

    End Class

End Namespace
