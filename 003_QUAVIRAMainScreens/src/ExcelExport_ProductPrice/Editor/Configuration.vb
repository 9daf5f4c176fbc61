' Holds the state of the export dialog and builds and connects its parts: Fields, CustomMethods,
' DataBinder, BusinessLogic, Controller and View. Initialise creates these once, in dependency
' order, and ShowScreen then sets the filter defaults and performs the first Refresh. Refresh
' loads and binds data only when the screen is uninitialised or the binder is dirty, then
' recomputes button permissions and sets focus. Screen, business logic and export code all reach
' each other through the properties of this class, and errors are routed through SetAbortAndClose
' to MainForm.ScreenCriticalError.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Settings

Namespace ExcelExport_ProductPrice.Editor

    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

#Region " Fields "

        Private _view As View

        Private _dataBinder As DataBinder

        Private _businessLogic As BusinessLogic

        Private _controller As Controller

        Private _customMethods As CustomMethods


        'Core properties

        Public Property IsInitialised As Boolean

        Public Property IsScreenTabFilterRefreshInProgress As Boolean

        Public Property MainTab_IsInitialised As Boolean

        Public Property SpawnParameters As SpawnParameters

        Friend Property CustomMethodResult As ICustomMethodResult

        Friend Property IsCloseOnSave As Boolean

        Friend Property IsResetOnSave As Boolean

        ''' <summary>
        ''' Returned as Object, so calls made through Screen such as ActiveControl and
        ''' SelectNextControl are late-bound against the dialog form.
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

        Friend ReadOnly Property Fields As Fields
            Get
                ' Narrows the base class's _fields to this screen's Fields type; it is Nothing
                ' until Initialise runs.
                Return CType(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' Compares the active control's Name with the text "CancelButton", so it depends
                ' on that exact control name.
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

#End Region

#Region " Ctor "

        Public Sub New()

            IsInitialised = False

            IsScreenTabFilterRefreshInProgress = False

            MainTab_IsInitialised = False

            ' By default a successful export closes the dialog rather than resetting or reloading
            ' it.
            IsCloseOnSave = True

            IsResetOnSave = False

        End Sub

#End Region

#Region " Baseclass overrides "

        ''' <summary>
        ''' Resets the initialised flags and abort state and sets the dialog size and titles. It
        ''' then creates each component only if it is still Nothing, so a repeat Initialise reuses
        ''' the existing objects.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParams As CloudStreet.WinForms.Interfaces.ISpawnParameters)

            Me.SpawnParameters = DirectCast(spawnParams, SpawnParameters)

            IsInitialised = False

            MainTab_IsInitialised = False

            ClearAbortAndClose()

            DialogWidth = 320

            DialogHeight = 226

            ScreenName = "ExcelExport_ProductPrice.Editor"

            ScreenTitle = "Export Product Prices"

            Try

                'Fields must be initialised before anything else
                If _fields Is Nothing Then _fields = New Fields(Me)

                'Custom methods initialised next
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

                'Data binder is initialised next
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)

                'The rest are in any order
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                ' Controller must come after BusinessLogic, because its constructor adds the
                ' button Click handlers through config.BusinessLogic and would otherwise reference
                ' Nothing.
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                _customMethods.Initialise()

            Catch sdEx As ScreenDataException
                SetAbortAndClose(sdEx.ErrorType, sdEx.Message, Nothing, sdEx.ParameterText, sdEx.UserErrorMessage, Nothing)

            Catch ex As Exception
                SetAbortAndClose(ScreenDataException.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

            Finally
                If IsAbortAndClose = True Then MainForm.ScreenCriticalError(Me)

            End Try

        End Sub

        ''' <summary>
        ''' Applies the current permission types to the progress text box, its label and the Save
        ''' button.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Fields

                .ExportProgressTextBox.ControlPermissions.ApplyPermissionType()
                .ExportProgressTextBox_Label.ControlPermissions.ApplyPermissionType()

                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

#End Region

#Region " Screen show "

        Public Overrides Sub ShowScreen()

            ' Events stay suppressed while the filter defaults are assigned, so setting them
            ' raises no handlers before the first load.
            WFSV.IsSuppressEvents = True

            'Set the filter property default values

            Fields.Main_ClientTypeIDFilter = Nothing
            Fields.Main_DBSearchTextFilter = Nothing
            Fields.Main_IsBiodynamicFilter = False
            Fields.Main_IsOrganicFilter = False
            Fields.Main_IsSparklingFilter = False
            Fields.Main_ProducerIDFilter = Nothing
            Fields.Main_ProductCategoryIDFilter = Nothing
            Fields.Main_ProductSubCategoryIDFilter = Nothing
            Fields.Main_ProductIDFilter = Nothing
            Fields.Main_ProductTypeIDFilter = Nothing
            Fields.Main_StockTypeIDFilter = Nothing
            Fields.Main_SupplierIDFilter = Nothing
            Fields.Main_IsFineWineFilter = False

            WFSV.IsSuppressEvents = False

            ' IsInitialised is still False from Initialise at this point, so this Refresh loads
            ' and binds the data and runs PostInitialise_Action.
            Refresh()

            ' Enter triggers Save As and Escape triggers Close through the form's accept and
            ' cancel buttons.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

            DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

            'Set the button captions
            Fields.MainSaveButton.Caption = "Save As"

            Fields.MainCancelButton.Caption = "Close"

            DataBinder.SetControlInitialValues()

            ' Set last, so only later Refresh calls treat the screen as loaded.
            IsInitialised = True

        End Sub

#End Region

#Region " Refresh "

        ''' <summary>
        ''' Each step is guarded so a repeat call redoes only what is needed. A first run or dirty
        ''' binder reloads the controls, and an uninitialised or invalid main filter reloads the tab
        ''' filters. The permissions and focus are always refreshed.
        ''' </summary>
        Public Overrides Sub Refresh()

            Try

                'Load data and then bind the data to the controls
                If (IsInitialised = False OrElse _dataBinder.IsDirty) Then _dataBinder.RefreshControls()

                IsContentShowing = True

                'Initialise the save buttons and other controls not associated with the dataset content
                If (IsInitialised = False) Then _businessLogic.PostInitialise_Action()

                ' The in-progress flag is True only for the duration of the filter tab refresh.
                IsScreenTabFilterRefreshInProgress = True
                If MainTab_IsInitialised = False OrElse TAB_MAIN_FILTER_DATA.IsValid(Fields) = False Then _dataBinder.RefreshTabFilters_MainTab()
                IsScreenTabFilterRefreshInProgress = False
                ' Recomputes Save and Cancel permissions after every refresh, not just the first
                ' one.
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.SaveOnExit)
                MainTab_IsInitialised = True


                SelectInitialControl()

                'Refresh menu counts
                If Common.Helpers.RENNONOR.IsRefreshMenuCount = True Then MainForm.RefreshMenuItems()

            Catch sdEx As ScreenDataException
                SetAbortAndClose(sdEx.ErrorType, sdEx.Message, Nothing, sdEx.ParameterText, sdEx.UserErrorMessage, Nothing)

            Catch ex As Exception
                SetAbortAndClose(ScreenDataException.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)

            Finally
                If IsAbortAndClose = True Then MainForm.ScreenCriticalError(Me)

            End Try

        End Sub

#End Region

#Region "Get Screen Control"
        Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

#End Region

#Region " Key down "

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

#End Region

#Region "Navigation"

        ''' <summary>
        ''' Focuses the initial control if one is set, otherwise the first control in the tab order.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()

            ' A control explicitly chosen as the initial control takes priority over tab order.
            If Not (InitialControl Is Nothing) Then

                InitialControl.Focus()

                InitialControl.Select()

            Else

                'Default to the first tab order control 

                SelectFirstControl()

            End If

        End Sub

        ''' <summary>
        ''' Moves the focus from the control passed into the routine to the next or previous control which can receive the focus.
        ''' </summary>
        ''' <param name="currentControl"></param>
        ''' <param name="isForward"></param>
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Searches only tab-stop controls, including nested ones, and wraps from the last
            ' control to the first or from the first to the last.
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        ''' <summary>
        ''' Focuses the first control on the screen.  If it is a text box, its selection is reset.
        ''' </summary>
        Friend Sub SelectFirstControl()

            ' Starting from the form itself with forward True lands on the first tab-stop control
            ' in order.
            Screen.SelectNextControl(ctl:=Screen,
                                     forward:=True,
                                     tabStopOnly:=True,
                                     nested:=True,
                                     wrap:=True)

            ' Only a NonMaskedTextBox gets its selection reset; other control types are left as
            ' focused.
            If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then

                CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()

            End If

        End Sub

#End Region

    End Class

End Namespace
