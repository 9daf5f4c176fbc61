#Region " Imports "

Imports CloudStreet.Reporting.Printing
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Settings

Imports QUAVIRA.Common
Imports QUAVIRA.Common.Common
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Console.DataDictionary.Common
Imports QUAVIRA.Main.Panels.Main
Imports QUAVIRA.Main.Screens.Common
Imports QUAVIRA.Main.Screens.Common.Events
Imports QUAVIRA.Main.Screens.Common.Printer

Imports Telerik.WinControls.Primitives
Imports Telerik.WinControls

#End Region

Namespace PurchaseOrderCreditLine.Editor

    ''' <summary>
    ''' Ties the credit line editor together: it owns Fields, CustomMethods, DataBinder,
    ''' BusinessLogic, Controller and View, and the other layers reach one another through it.
    ''' Initialise must run before ShowScreen, because ShowScreen and Refresh use the layers that
    ''' Initialise creates.
    ''' </summary>
    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

        ' The view portion of the screen (visual layer)
        Private _view As View

        ' The data-binder for moving data between controls and the cache
        Private _dataBinder As DataBinder

        ' The business-logic layer (behaviour) of the screen
        Private _businessLogic As BusinessLogic

        ' The controller layer which deals with the user-interaction and handed it up to the business-logic
        Private _controller As Controller

        ' Any custom methods executed from the screen
        Private _customMethods As CustomMethods

        ' Indicates that the screen has been correctly initialised and is ready for preloading
        Public Property IsInitialised As Boolean = False

        ' Parameters supplied to the screen when it is first spawned. When the screen is activated from a menu, the 
        ' SpawnParameters is Nothing/Null
        Public Property SpawnParameters As SpawnParameters

        ' Called by CustomMethods to supply a result
        Friend Property CustomMethodResult As ICustomMethodResult

        ' Denotes that the screen is to close after a successful save
        Friend Property IsCloseOnSave As Boolean = True

        ' Denotes that the screen is to be reset for another data-entry on an Add-screen after a successful save
        Friend Property IsResetOnSave As Boolean = False

        ' Returns the form or screen on which the controls reside
        Friend ReadOnly Property Screen
            Get
                Return DialogForm
            End Get
        End Property

        ' Returns a reference to the BusinessLogic layer
        Friend ReadOnly Property BusinessLogic As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property

        ' Returns a reference to the DataBinder layer
        Friend ReadOnly Property DataBinder As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property

        ' Returns a reference to all the controls on the screen
        Friend ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property

        ' Indicates whether the cancel button is the active control
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' This compares by name, so it only works while the cancel button's active control
                ' is named exactly "CancelButton".
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        ' Returns a reference to the CustomMethods object
        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

        ' Initialises the screen
        Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

            ' Cast the spawnParameters parameter to the correct type and store it locally
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

            ' Denotes that the screen has yet to be preloaded and initialised
            Me.IsInitialised = False

            ' Set the gobal abort and close settings to defaults so that we don't lose the state from the last screen
            ClearAbortAndClose()

            ' Set the screen specific details
            Me.DialogWidth = 620
            Me.DialogHeight = 603
            Me.ScreenName = "PurchaseOrderCreditLine.Editor"
            Me.ScreenTitle = "Credit Item"

            ' Any failure while the layers are built goes to SetAbortAndClose. The Finally block
            ' then reports it, so the exception never reaches the caller.
            Try
                ' Create the controls
                If _fields Is Nothing Then
                    ' Each object is created only if it does not exist yet, so calling Initialise
                    ' again reuses the existing instances. In particular, the Controller is not
                    ' rebuilt, so its event handlers are not attached a second time.
                    _fields = New Fields(Me)
                End If

                ' Create the CustomMethods object
                If _customMethods Is Nothing Then
                    _customMethods = New CustomMethods(Me)
                End If

                ' Create the layers
                If _dataBinder Is Nothing Then
                    _dataBinder = New DataBinder(Me)
                End If

                If _businessLogic Is Nothing Then
                    _businessLogic = New BusinessLogic(Me)
                End If

                ' The Controller constructor reads Fields and BusinessLogic, so it must come after
                ' both of them.
                If _controller Is Nothing Then
                    _controller = New Controller(Me)
                End If

                If _view Is Nothing Then
                    _view = New View(Me)
                End If

                ' Initialise CustomMethods
                _customMethods.Initialise()

            Catch ex As ScreenDataException
                ' A ScreenDataException passes on its own error type, parameter text and user
                ' message.
                SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                ' Any other exception is reported as a generic ScreenError and keeps the exception
                ' object.
                SetAbortAndClose(ExceptionTypes.ScreenError, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' This runs on success as well, but only reports when a catch above set the abort
                ' flag. ClearAbortAndClose at the start of Initialise keeps an earlier screen's
                ' flag from triggering it.
                If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\PurchaseOrderCreditLine\PurchaseOrderCreditLine.Editor\Configuration.vb", "Initialise")
            End Try

        End Sub

        ' Applies the initial permissions to the screen
        Public Overrides Sub ApplyInitialPermissions()

            ' Permissions are applied one control at a time. A control or label added to Fields
            ' must also be listed here, or it gets no permission type from this method.
            With Me.Fields

                ' Controls and labels
                .CreditTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .CreditTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .NotesTextBox.ControlPermissions.ApplyPermissionType()
                .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
                .CurrencyCodeTextBox.ControlPermissions.ApplyPermissionType()
                .CurrencyCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .OrderDateTextBox.ControlPermissions.ApplyPermissionType()
                .OrderDateTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SupplierNameTextBox.ControlPermissions.ApplyPermissionType()
                .SupplierNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderLineIDSelector.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderLineIDSelector_Label.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderLineIDSelector_Button.ControlPermissions.ApplyPermissionType()
                .CreditItemPriceTextBox.ControlPermissions.ApplyPermissionType()
                .CreditItemPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
                .CreditItemQtyTextBox.ControlPermissions.ApplyPermissionType()
                .CreditItemQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .CreditLinePriceTextBox.ControlPermissions.ApplyPermissionType()
                .CreditLinePriceTextBox_Label.ControlPermissions.ApplyPermissionType()
                .OrderLineSummaryTextBox.ControlPermissions.ApplyPermissionType()
                .OrderLineSummaryTextBox_Label.ControlPermissions.ApplyPermissionType()

                ' Buttons
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                ' MainCancelButton is not in this list, so this method never applies a permission
                ' type to it.
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        ' Initialise data-binding and show the screen
        Public Overrides Sub ShowScreen()

            ' Initialise data-binding
            WFSV.IsSuppressEvents = True
            ' Events are suppressed while the cache items are reset, so clearing them does not
            ' fire the change handlers wired in Controller.
            SCREENDATA.CacheItem = Nothing
            ' The credit type combo's cached item is cleared as well, so no selection carries over
            ' from an earlier showing.
            SCREENDATA.CreditTypeIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False

            ' Refresh the business-logic and show the screen
            Refresh()

            ' Set the accept (default save/update) and cancel buttons
            Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
            ' With these set on the form, Enter clicks Save and Escape clicks Cancel.
            Me.DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl

            ' Set the control's initial values
            DataBinder.SetControlInitialValues()
            ' This is set only after the initial values are in place. Refresh treats IsInitialised
            ' = False as a reason to reload the controls, so the first Refresh always reloads
            ' them.
            Me.IsInitialised = True

        End Sub

        ' Refreshes the screen
        Public Overrides Sub Refresh()

            ' Uses the same abort-and-report pattern as Initialise.
            Try

                ' Refresh the screen data
                If Me.IsInitialised = False OrElse _dataBinder.IsDirty = True OrElse SCREENDATA.IsValid = False Then
                    ' The controls are reloaded on first show, when the binder is dirty, or when
                    ' the screen data is invalid. Otherwise the values currently in the controls
                    ' are kept.
                    _dataBinder.RefreshControls()
                End If

                ' Indicate that the screen is showing in content-state
                Me.IsContentShowing = True

                ' Refresh the business-logic and show the screen
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.ScreenRefreshed, Nothing)

                ' Set the sub-title text
                Me.Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

                ' Refresh the current state of the screen
                _businessLogic.RefreshState()

                ' Select the initial control and place the cursor at the end of existing data
                SelectInitialControl()

                ' Refresh the main menu if required
                If RENNONOR.IsRefreshMenuCount Then
                    ' The main menu is rebuilt only when RENNONOR.IsRefreshMenuCount is set, not on
                    ' every refresh.
                    My.Forms.MainForm.RefreshMenuItems()
                End If

            Catch ex As ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                SetAbortAndClose(ExceptionTypes.ScreenError, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\PurchaseOrderCreditLine\PurchaseOrderCreditLine.Editor\Configuration.vb", "Refresh")
            End Try

        End Sub

        ' Returns the screen view (called by the designer)
        Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel

            ' Return the screen view (the screen design is auto-generated from the binded fields)
            Return _view.CreateScreen

        End Function

        ' Called by the user when any keypress is generated by the system on the original control rather than an override.
        ' KeyDown is always called before KeyPress so setting WFSV.HandeledAt to "KeyDown" will always prevent the 
        ' KeyPress event from being called on the same control. In the case of ScreenKeyDown, the original key-press is
        ' always called and ScreenKeyDown has no influence over the return values from the Button_KeyPress event.
        ' On a KeyUp event, the KeyPress event handeled on the original control will be called. Setting WFSV.HandeledAt 
        ' to "KeyPress" will prevent the KeyUp event handeled at the control from being called. However, setting the same at
        ' ScreenKeyUp will not prevent the KeyUp handeled on the control from being called and hence ScreenKeyUp can mask 
        ' a key-press event. Using WFSV.HandeledAt = "KeyUp" will be sufficient to mask all key events at any level.
        ' A KeyDown event can be completely masked from all other override events by having WFSV.HandeledAt = "KeyPress".
        Public Overrides Sub KeyDown(key As KeyEventArgs)

            ' Call BusinessLogic layer
            _businessLogic.KeyDown(key)

        End Sub

        ' Selects the initial control
        Public Overrides Sub SelectInitialControl()

            ' An explicitly set InitialControl takes priority over the tab order.
            If Not InitialControl Is Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If

        End Sub

        ' Selects the next available control (or the first) if previously null
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' The arguments are tab stops only, nested child controls included, and wrap around
            ' from the last control back to the first.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub

        ' Selects the first available control (not button)
        Friend Sub SelectFirstControl()

            ' Select the next available control on the screen
            Screen.SelectNextControl(Screen, True, True, True, True)

            ' Position the cursor at the end of the text
            If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                ' Only a NonMaskedTextBox has its selection reset. Other control types keep
                ' whatever selection they take when focused.
                CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If

        End Sub

    End Class

End Namespace
