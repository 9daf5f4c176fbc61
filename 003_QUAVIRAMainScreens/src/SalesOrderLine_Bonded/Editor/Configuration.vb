' Sets up and runs the editor dialog for one bonded sales order line, and lets its helper objects
' reach one another. Initialise creates the fields, custom methods, data binder, business logic,
' controller and view, passing each this configuration, and exposes them through Friend
' properties. ShowScreen must follow: it clears cached items, calls Refresh, wires the dialog
' buttons, sets initial control values and only then marks the screen initialised. Refresh reloads
' controls when needed and recomputes permissions, subtitle and state. Failures in Initialise or
' Refresh record an abort-and-close, and the main form is then told of a critical error.
Imports CloudStreet.WinForms.Constants
Imports QUAVIRA.Common.Constants

Namespace SalesOrderLine_Bonded.Editor

    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration


#Region " Structure variables "

        Private _view As View

        Private _dataBinder As DataBinder

        Private _businessLogic As BusinessLogic

        Private _controller As Controller

        Private _customMethods As CustomMethods


#End Region

#Region " Public methods "

        Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

            ' This cast sits outside the Try, so a spawn parameter of another type throws to the
            ' caller instead of taking the abort path.
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

            ' Reset so that any Refresh before ShowScreen finishes always reloads the controls.
            IsInitialised = False
            MyBase.ClearAbortAndClose()
            MyBase.DialogWidth = 620
            MyBase.DialogHeight = 690
            MyBase.ScreenName = "SalesOrderLine_Bonded.Editor"
            MyBase.ScreenTitle = "Sales Order Line (Bonded)"


            Try
                ' Each helper is created only when missing, so a repeated Initialise reuses the
                ' existing instances; custom methods are initialised only after all six exist.
                If MyBase._fields Is Nothing Then
                    MyBase._fields = New Fields(Me)
                End If

                If _customMethods Is Nothing Then
                    _customMethods = New CustomMethods(Me)
                End If

                If _dataBinder Is Nothing Then
                    _dataBinder = New DataBinder(Me)
                End If

                If _businessLogic Is Nothing Then
                    _businessLogic = New BusinessLogic(Me)
                End If

                If _controller Is Nothing Then
                    _controller = New Controller(Me)
                End If

                If _view Is Nothing Then
                    _view = New View(Me)
                End If

                _customMethods.Initialise()

            Catch ex As Common.Structures.ScreenDataException
                ' A screen data exception passes its own error type and texts into the abort; any
                ' other exception uses code 19 and passes the exception itself.
                MyBase.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                MyBase.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' Runs on success and on failure; the abort flag was cleared at the start, so only
                ' a failure from this call triggers the report.
                If MyBase.IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()

            ' Applies the configured permission type once to each editable input, read-only
            ' display and action button, labels included; the cancel button is not in this list.
            With Fields

                .BatchQtyTextBox.ControlPermissions.ApplyPermissionType()
                .BatchQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .BatchSizeTextBox.ControlPermissions.ApplyPermissionType()
                .BatchSizeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DeliveryRotationNoTextBox.ControlPermissions.ApplyPermissionType()
                .DeliveryRotationNoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DispatchRotationNoTextBox.ControlPermissions.ApplyPermissionType()
                .DispatchRotationNoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ExtraQtyTextBox.ControlPermissions.ApplyPermissionType()
                .ExtraQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ItemListPriceTextBox.ControlPermissions.ApplyPermissionType()
                .ItemListPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ItemPriceTextBox.ControlPermissions.ApplyPermissionType()
                .ItemPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ItemQtyTextBox.ControlPermissions.ApplyPermissionType()
                .ItemQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .LinePriceTextBox.ControlPermissions.ApplyPermissionType()
                .LinePriceTextBox_Label.ControlPermissions.ApplyPermissionType()
                .NotesTextBox.ControlPermissions.ApplyPermissionType()
                .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
                .RequestedQtyTextBox.ControlPermissions.ApplyPermissionType()
                .RequestedQtyTextBox_Label.ControlPermissions.ApplyPermissionType()

                '-Read Only Controls
                .DeliveryLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .DeliveryLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DiscPercentTextBox.ControlPermissions.ApplyPermissionType()
                .DiscPercentTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DispatchLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .DispatchLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ProductIDComboBox.ControlPermissions.ApplyPermissionType()
                .ProductIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .SaleByUserDisplayNameTextBox.ControlPermissions.ApplyPermissionType()
                .SaleByUserDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()

                '-Control Buttons
                .Main_EditPurchaseOrderLine_RotationNoButton.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        Public Overrides Sub ShowScreen()

            ' The cached items are cleared only while events are suppressed, and suppression is
            ' lifted before Refresh runs.
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True

            '-clean up data
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.ProductIDComboBox_CACHEITEM = Nothing

            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

            ' IsInitialised is still False here, so this first Refresh always reloads the
            ' controls.
            Refresh()

            ' On a standard form, Enter now presses the save button and Escape the cancel button.
            CType(MyBase.DialogForm, Global.System.Windows.Forms.Form).AcceptButton = Fields.MainSaveButton.ButtonControl
            CType(MyBase.DialogForm, Global.System.Windows.Forms.Form).CancelButton = Fields.MainCancelButton.ButtonControl

            DataBinder.SetControlInitialValues()

            ' Set last, so later Refresh calls can skip reloading clean, valid data.
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()
            Try
                ' The condition reduces to: not initialised, or the binder is dirty, or the screen
                ' data is invalid. For example, initialised, not dirty and valid skips the reload;
                ' initialised and dirty reloads.
                If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then
                    _dataBinder.RefreshControls()
                End If

                MyBase.IsContentShowing = True

                ' Permissions are recomputed as a data change with no triggering control.
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.DataChange, Nothing)

                'set screen subtitle
                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

                ' Recomputed after permissions and subtitle, on every refresh, whether or not the
                ' controls were reloaded.
                _businessLogic.RefreshState()

                '-Select the initial control
                SelectInitialControl()

                ' The menu items are refreshed only when the helper flag asks for it.
                If Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Catch ex As Common.Structures.ScreenDataException
                MyBase.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                MyBase.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If MyBase.IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
            End Try
        End Sub

        Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel

            ' The view builds the layout panel that the base class shows.
            Return _view.CreateScreen
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)

            ' All key handling is left to the business logic.
            _businessLogic.KeyDown(key)

        End Sub

        Public Overrides Sub SelectInitialControl()

            ' A preset initial control takes priority; otherwise focus goes to the first tab stop.
            If MyBase.InitialControl IsNot Nothing Then
                MyBase.InitialControl.Focus()
                MyBase.InitialControl.Select()
            Else
                SelectFirstControl()
            End If

        End Sub

#End Region

#Region " Friend methods "

        Friend Sub SelectNextControl(ByVal currentControl As Global.System.Windows.Forms.Control, ByVal isForward As Boolean)

            ' Moves through tab stops only, including nested containers, wrapping from the last
            ' control back to the first.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

        End Sub

        Friend Sub SelectFirstControl()

            ' Starting from the form itself selects its first tab stop.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

            ' When the first stop is a non-masked text box, its selection is reset.
            If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then

                CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If

        End Sub

#End Region

#Region " State "

        Public Property IsInitialised As Boolean = False

        Public Property SpawnParameters As SpawnParameters

        Friend Property CustomMethodResult As QUAVIRA.Common.Structures.ICustomMethodResult

        ''' <summary>
        ''' Typed as Object, so calls such as SelectNextControl and ActiveControl are late-bound on
        ''' the dialog form.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return MyBase.DialogForm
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
                Return CType(MyBase._fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' True only when the focused control's Name is exactly "CancelButton".
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property


        ''' <summary>
        ''' By default a save closes the dialog and does not reset it.
        ''' </summary>
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False
#End Region

    End Class
End Namespace
