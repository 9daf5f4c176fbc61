' Runs the Supplier.Details screen by building its fields, data binder, business logic, controller
' and view, each given this configuration so they reach one another through its accessors.
' Initialise creates missing parts in dependency order, since the controller's constructor wires
' events from Fields to BusinessLogic. ShowScreen then clears cached data and grids, calls Refresh
' and records the controls' initial values. Refresh rebinds controls when needed, runs the
' selected tab's logic and updates the header and menus. A failure in Initialise or Refresh
' becomes an abort-and-close and is reported to MainForm as a critical screen error.
Imports CloudStreet.WinForms

Namespace Supplier.Details


    ''' <summary>
    ''' The state of the screen.
    ''' </summary> 
    Public Structure State
        ''' <summary>
        ''' Both flags are read-only and can be set only through the constructor, so a State value
        ''' cannot change once built.
        ''' </summary>
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
            Me.Add = Add
            Me.Edit = Edit
        End Sub
    End Structure

    ''' <summary>
    ''' The main configuration information for the screen.
    ''' </summary> 
    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration
        Public Property IsInitialised As Boolean = False
        Public Property SpawnParameters As SpawnParameters
        ''' <summary>
        ''' Can run more than once for the same configuration; existing parts are kept and only
        ''' state and the abort flag are reset.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As Interfaces.ISpawnParameters)

            Me.SpawnParameters = spawnParameters
            ' Stays False until ShowScreen finishes, so the first Refresh after Initialise always
            ' rebinds the controls.
            IsInitialised = False

            ' Clears any earlier abort, so the check in Finally reacts only to a failure in this
            ' call.
            ClearAbortAndClose()

            ScreenName = "Supplier.Details"
            ScreenTitle = "Supplier Details"

            Try

                'Initialise the components.
                If _fields Is Nothing Then
                    ' Each part is created only when missing, so a repeat Initialise does not
                    ' build a second Controller and wire every event handler twice.
                    _fields = New Fields(Me)
                End If

                If _dataBinder Is Nothing Then
                    _dataBinder = New DataBinder(Me)
                End If

                If _businessLogic Is Nothing Then
                    _businessLogic = New BusinessLogic(Me)
                End If

                ' The Controller must follow Fields and BusinessLogic, because its constructor
                ' subscribes through config.Fields and config.BusinessLogic.
                If _controller Is Nothing Then
                    _controller = New Controller(Me)
                End If

                If _view Is Nothing Then
                    _view = New View(Me)
                End If

                Fields.Tabs.SelectDefaultTab(True)

                'Set up the view.
                _view.Initialise()

            Catch ex As Common.Structures.ScreenDataException

                ' A ScreenDataException carries its own error type, parameter text and user
                ' message; any other exception is recorded as UnhandledError with the exception
                ' object.
                SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                SetAbortAndClose(CloudStreet.WinForms.Constants.AbortReason.UnhandledError, Nothing, ex, Nothing, Nothing)

            Finally
                ' Reached on success as well, but MainForm is told only when a catch above set the
                ' abort flag.
                If (IsAbortAndClose) Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Each control applies its own configured permission type; a control whose permissions
        ''' matter has to be listed here to have them applied at start.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Fields
                .AWRSCodeTextBox.ControlPermissions.ApplyPermissionType()
                .AWRSCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .BankAccountNoTextBox.ControlPermissions.ApplyPermissionType()
                .BankAccountNoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .BankAddressTextBox.ControlPermissions.ApplyPermissionType()
                .BankAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
                .BankNameTextBox.ControlPermissions.ApplyPermissionType()
                .BankNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .BankSortCodeTextBox.ControlPermissions.ApplyPermissionType()
                .BankSortCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ClientIDSelector.ControlPermissions.ApplyPermissionType()
                .ClientIDSelector_Label.ControlPermissions.ApplyPermissionType()
                .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
                .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
                .CurrencyIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
                .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .NotesTextBox.ControlPermissions.ApplyPermissionType()
                .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
                .OperationCountryIDComboBox.ControlPermissions.ApplyPermissionType()
                .OperationCountryIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .SageRefTextBox.ControlPermissions.ApplyPermissionType()
                .SageRefTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SupplierNameTextBox.ControlPermissions.ApplyPermissionType()
                .SupplierNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SupplierShortNameTextBox.ControlPermissions.ApplyPermissionType()
                .SupplierShortNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SupplierTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .SupplierTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .VATCountryIDComboBox.ControlPermissions.ApplyPermissionType()
                .VATCountryIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .VATNoTextBox.ControlPermissions.ApplyPermissionType()
                .VATNoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .Address1TextBox.ControlPermissions.ApplyPermissionType()
                .Address1TextBox_Label.ControlPermissions.ApplyPermissionType()
                .Address2TextBox.ControlPermissions.ApplyPermissionType()
                .Address3TextBox.ControlPermissions.ApplyPermissionType()
                .CountryTextBox.ControlPermissions.ApplyPermissionType()
                .CountryTextBox_Label.ControlPermissions.ApplyPermissionType()
                .PostcodeTextBox.ControlPermissions.ApplyPermissionType()
                .PostcodeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .TownTextBox.ControlPermissions.ApplyPermissionType()
                .TownTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DeleteButton.ControlPermissions.ApplyPermissionType()
                .Main_EditAddressButton.ControlPermissions.ApplyPermissionType()
                .Contact_AddContact_SupplierButton.ControlPermissions.ApplyPermissionType()
                .ContactLog_AddContactLog_SupplierButton.ControlPermissions.ApplyPermissionType()
                .MainTab.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .ContactTab.ControlPermissions.ApplyPermissionType()
                .ContactSaveButton.ControlPermissions.ApplyPermissionType()
                .ContactLogTab.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

        ''' <summary>
        ''' Rebinds the controls if needed, then refreshes the selected tab, the subtitle, the
        ''' state, the focus, the tab counts and, optionally, the menu counts.
        ''' </summary>
        Public Overrides Sub Refresh()

            Try
                ' Drawing stays suspended while controls and grids are updated and resumes at the
                ' end of the Try block.
                Fields.Tabs.SuspendDrawing()

                ' Rebinds when the screen is not yet initialised, when the data binder is dirty,
                ' or when SCREENDATA is not valid; for example, IsInitialised True, IsDirty False
                ' and a valid SCREENDATA skip the rebind and keep the current control values.
                If (Not (IsInitialised AndAlso Not _dataBinder.IsDirty)) OrElse (Not SCREENDATA.IsValid) Then
                    _dataBinder.RefreshControls()
                End If

                IsContentShowing = True

                ' Only the selected tab is refreshed: Main refreshes permissions, Contact reloads
                ' its grid and then permissions, and ContactLog reloads its grid.
                Select Case Fields.Tabs.SelectedTab
                    Case "Main"
                        _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Refresh)
                    Case "Contact"
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_ContactTab(Nothing, Nothing)
                        End If
                        _businessLogic.Contact_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Refresh)
                    Case "ContactLog"
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_ContactLogTab(Nothing, Nothing)
                        End If
                End Select

                ' The subtitle is read from the data binder after any rebind above.
                Fields.HeaderPanelSubTitleLabel.Caption = _dataBinder.GetScreenSubTitle()
                _businessLogic.RefreshState()
                SelectInitialControl()
                _businessLogic.ApplyTabCount()

                If (Common.Helpers.RENNONOR.IsRefreshMenuCount) Then
                    MainForm.RefreshMenuItems()
                End If
                Fields.Tabs.ResumeDrawing()

            Catch ex As Common.Structures.ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(CloudStreet.WinForms.Constants.AbortReason.UnhandledError, Nothing, ex, Nothing, Nothing)
            Finally

                ' After an abort, the dirty flag is cleared and the Main permissions are refreshed
                ' before MainForm is told.
                If IsAbortAndClose Then
                    _dataBinder.IsDirty = False
                    _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Refresh)
                    MainForm.ScreenCriticalError(Me)
                End If

            End Try

        End Sub

        ''' <summary>
        ''' Must follow Initialise, since it uses Fields and the data binder that Initialise
        ''' creates.
        ''' </summary>
        Public Overrides Sub ShowScreen()

            Fields.Tabs.SuspendDrawing()
            ' The flag is set only while caches and grids are cleared and is reset before Refresh,
            ' so the later reload runs with it cleared.
            Settings.WFSV.IsSuppressEvents = True

            'Clear the data.
            SCREENDATA.CacheItem = Nothing

            'Clear the combo boxes.
            SCREENDATA.CurrencyIDComboBox_CACHEITEM = Nothing
            SCREENDATA.OperationCountryIDComboBox_CACHEITEM = Nothing
            SCREENDATA.SupplierTypeIDComboBox_CACHEITEM = Nothing
            SCREENDATA.VATCountryIDComboBox_CACHEITEM = Nothing

            'Clear the grids on the tabs.
            ContactGrid_DATA.CacheItem = Nothing
            Fields.ContactGrid.Clear()
            ContactLogGrid_DATA.CacheItem = Nothing
            Fields.ContactLogGrid.Clear()

            Settings.WFSV.IsSuppressEvents = False

            ' On the first show IsInitialised is still False, so Refresh rebinds the controls from
            ' the cleared data.
            Refresh()
            ' Initial values are captured after Refresh has bound the controls, and only then is
            ' the screen marked initialised.
            _dataBinder.SetControlInitialValues()
            IsInitialised = True

        End Sub

        Public Overrides Function GetScreenView() As Layout.Panels.LayoutPanel
            Return _view.CreateScreen
        End Function

        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' Does nothing if Initialise has not yet created Fields or its tabs.
        ''' </summary>
        Public Overrides Sub SelectNext()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectNext()
            End If
        End Sub

        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectPrevious()
            End If
        End Sub

        ''' <summary>
        ''' Uses the configured InitialControl when one is set; otherwise falls back to the first
        ''' selectable control of the content panel.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()

            If (InitialControl IsNot Nothing) Then

                InitialControl.Focus()
                InitialControl.[Select]()

            Else
                SelectFirstControl()
            End If

        End Sub

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

            ' Moves through tab-stop controls, including nested ones, and wraps at the end.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)

        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the panel itself selects its first tab-stop control, searching nested
            ' children and wrapping.
            Screen.SelectNextControl(Screen, True, True, True, True)
            ' A NonMaskedTextBox that gains focus this way has its selection reset.
            If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

#Region "Accessors"

        ''' <summary>
        ''' Looks up the content panel by id on each call; the result is typed Object, so calls made
        ''' on it are late bound.
        ''' </summary>
        Friend ReadOnly Property Screen() As Object
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
        Friend ReadOnly Property Fields() As Fields
            Get
                Return _fields
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                ' True only when the focused control in the content panel is named "CancelButton".
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#End Region

#Region "Private Variables"

        ''' <summary>
        ''' Created once in Initialise and kept for the screen's lifetime.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

#End Region

    End Class


End Namespace
