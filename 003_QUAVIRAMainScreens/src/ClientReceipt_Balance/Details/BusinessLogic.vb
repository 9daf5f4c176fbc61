' Drives a details screen that shows a client's unallocated receipts and unallocated sales orders
' in two grids, and reacts to keyboard accelerators, grid events, and the Save and Cancel buttons.
' Handlers keep no screen data of their own; they read and write everything through the
' Configuration given to the constructor, using its Fields, DataBinder and CustomMethods. A grid
' edit goes through the matching GridChanged method, which stores the row's validity and then
' calls Main_RefreshControlPermissions. That method works out a modal flag from the dirty state of
' the binder and both grids, locks or unlocks the surrounding windows, menus and controls when the
' flag changes, and decides whether Save and Cancel are available. Save and the adjustment dialog
' hand the real work to custom methods or another screen and reload the configuration afterwards,
' while failures in key handling and state refresh go to the abort-and-close path.
Option Explicit On
Imports CloudStreet
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.ClientReceipt_Balance.Details.Configuration

Namespace ClientReceipt_Balance.Details
''' <summary>
''' Apart from the shared configuration, this class keeps only two values: the State captured by
''' RefreshState and the last modal flag pushed to the main form.
''' </summary>
Public Class BusinessLogic

#Region "Constructors"

    'Configuration
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Every handler dereferences the stored configuration, so a Nothing argument only fails when
    ''' the first handler runs.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        Me._cfg = config
    End Sub

#End Region

#Region "Properties"

    'Read-only
    Private _currentState As State
    ''' <summary>
    ''' Holds the State assigned by the most recent RefreshState call and keeps the field's default
    ''' value until that method first runs.
    ''' </summary>
    Friend ReadOnly Property CurrentState() As State
        Get
            Return Me._currentState
        End Get
    End Property

#End Region

#Region "Handlers"

    ''' <summary>
    ''' Opens the adjustment editor dialog for the current ClientID and reloads the screen
    ''' afterwards only when the binder has no unsaved edits and the dialog either was not cancelled
    ''' or reported row-version validation. For example, a cancelled dialog without the row-version
    ''' flag leaves the screen untouched.
    ''' </summary>
    Public Sub MAIN_ADDCLIENTRECEIPT_ADJUSTMENTBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With Me._cfg.Fields
            Dim Result As CloudStreet.WinForms.Layout.Screens.ScreenResult = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(Screens.ClientReceipt_Adjustment.Editor.Configuration), New Screens.ClientReceipt_Adjustment.Editor.SpawnParameters() With {.ClientID = Me._cfg.Fields.ClientID})
            ' A reload here would overwrite pending edits, so a dirty screen keeps its data even
            ' after a successful adjustment.
            If Me._cfg.DataBinder.IsDirty = False Then
                If Result.Result <> DialogResult.Cancel OrElse Result.HasRowVersionValidation Then
                    Me._cfg.Refresh()
                End If
            End If
        End With

    End Sub
  
    ''' <summary>
    ''' Maps function keys and Alt shortcuts to focus moves and button actions. F11 and F12 only
    ''' move focus to the Cancel or Save button on the Main tab, while Alt+C and Alt+S also run the
    ''' click handler. Any exception is routed to abort-and-close.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            With Me._cfg
                'ACCELERATORS
                If e.KeyCode = System.Windows.Forms.Keys.F7 Then        'NEXT CONTROL
                    ' F7 and F8 differ only in the direction flag passed to SelectNextControl:
                    ' False here, True for F8.
                    Me._cfg.SelectNextControl(Me._cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = System.Windows.Forms.Keys.F8 Then    'PREVIOUS CONTROL
                    Me._cfg.SelectNextControl(Me._cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = System.Windows.Forms.Keys.F12 Then       'SAVE - MAIN TAB
                    If .Fields.Tabs.SelectedTab = "Main" Then
                        Me._cfg.Fields.MainSaveButton.Select()
                    End If
                ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.S Then       'ALT + S FOR SAVE - MAIN TAB
                    ' Alt+S repeats the Enabled check that MainSaveButton_Click makes itself, so
                    ' the shortcut cannot save while modal state or invalid grid data keeps the
                    ' button disabled.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                        If .Fields.Tabs.SelectedTab = "Main" Then           'MAIN TAB
                            .Fields.MainSaveButton.Select()
                            ' Passing Nothing for sender and event arguments is fine because
                            ' MainSaveButton_Click uses neither.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    End If
                ElseIf e.KeyCode = System.Windows.Forms.Keys.F11 Then       'CANCEL - MAIN TAB
                    If .Fields.Tabs.SelectedTab = "Main" Then
                        Me._cfg.Fields.MainCancelButton.Select()
                    End If
                ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.C Then       'ALT + C FOR CANCEL - MAIN TAB
                    ' Alt+C runs CancelButton_Click, which closes the screen when no ClientID is
                    ' loaded and reloads it otherwise.
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                        If .Fields.Tabs.SelectedTab = "Main" Then           'MAIN TAB
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End If
            End With

        Catch ex As Common.Structures.ScreenDataException
            ' Data errors keep their own error type and message. Any other exception is reported
            ' as a screen critical error.
            Me._cfg.SetAbortAndClose(CType(ex.ErrorType, QUAVIRA.Common.DAL.Constants.Enums.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As System.Exception
            Me._cfg.SetAbortAndClose(QUAVIRA.Common.DAL.Constants.Enums.ErrorType.ScreenCriticalError, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            ' The Finally runs after either Catch, so whenever a failure has set the abort flag,
            ' the screen critical error routine is called with this method's name.
            If Me._cfg.IsAbortAndClose = True Then
                MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientReceipt_Balance\ClientReceipt_Balance.Details\BusinessLogic.vb", System.Reflection.MethodInfo.GetCurrentMethod.Name)
            End If
        End Try
    End Sub

#Region "Refresh Grid"

    ''' <summary>
    ''' Each grid is initialised the first time this runs. Its data is reloaded when the
    ''' configuration is not yet initialised, when the grid has unsaved edits, or when its cached
    ''' data no longer reports valid. After a reload, the grid's dependency permission is set to
    ''' Enabled.
    ''' </summary>
    Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
        If Me._cfg.Fields.ClientReceipt_UnallocatedGrid.IsInitialised = False Then
            Me._cfg.Fields.ClientReceipt_UnallocatedGrid.Initialise()
        End If
        ' OrElse short-circuits, so the cached data's IsValid is only checked once the
        ' configuration is initialised and the grid is clean.
        If Me._cfg.IsInitialised = False OrElse Me._cfg.Fields.ClientReceipt_UnallocatedGrid.IsDirty OrElse ClientReceipt_UnallocatedGrid_DATA.IsValid() = False Then
            Me._cfg.DataBinder.Refresh_ClientReceipt_UnallocatedGrid()
            Me._cfg.Fields.ClientReceipt_UnallocatedGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        End If
        If Me._cfg.Fields.SalesOrder_UnallocatedGrid.IsInitialised = False Then
            Me._cfg.Fields.SalesOrder_UnallocatedGrid.Initialise()
        End If
        If Me._cfg.IsInitialised = False OrElse Me._cfg.Fields.SalesOrder_UnallocatedGrid.IsDirty OrElse SalesOrder_UnallocatedGrid_DATA.IsValid() = False Then
            Me._cfg.DataBinder.Refresh_SalesOrder_UnallocatedGrid()
            Me._cfg.Fields.SalesOrder_UnallocatedGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        End If
    End Sub

#End Region

#Region "On ..GridChanged"

    ''' <summary>
    ''' Runs for any change in the receipts grid and is also called directly from its
    ''' CellValueChanged handler, so the row's validity column is current before permissions are
    ''' recomputed. A Nothing row skips that update but still triggers the permission refresh.
    ''' </summary>
    Public Sub ClientReceipt_UnallocatedGrid_GridChanged(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)

        If row Is Nothing = False Then
            ' //Fill DataRow for IsValid
            row.Value(Me._cfg.Fields.ClientReceipt_UnallocatedGrid_Columns.COLUMN_ISVALID) = Me.ClientReceipt_UnallocatedGrid_RowIsValid(row)
        End If

        ' The Grid interaction type means that a modal switch locks the screen's text boxes, not
        ' the grids themselves.
        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Grid, Me._cfg.Fields.ClientReceipt_UnallocatedGrid.Name)
    End Sub
    ''' <summary>
    ''' Works like the receipts grid handler, but writes to the sales order grid's own validity
    ''' column and passes that grid's name.
    ''' </summary>
    Public Sub SalesOrder_UnallocatedGrid_GridChanged(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)

        If row Is Nothing = False Then
            ' //Fill DataRow for IsValid
            row.Value(Me._cfg.Fields.SalesOrder_UnallocatedGrid_Columns.COLUMN_ISVALID) = Me.SalesOrder_UnallocatedGrid_RowIsValid(row)
        End If

        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Grid, Me._cfg.Fields.SalesOrder_UnallocatedGrid.Name)
    End Sub
#End Region

#Region "On ..GridCellValueChanged"

    ''' <summary>
    ''' Updates validity and permissions first, then lets the custom method hook react to the edit
    ''' and stores its result on the configuration. A result marked as a data exception is thrown
    ''' and then logged by the Catch below, so in that case no message is shown and the edit stays
    ''' in the grid.
    ''' </summary>
    Public Sub ClientReceipt_UnallocatedGrid_CellValueChanged(ByVal sender As Object, ByVal column As CloudStreet.WinForms.Controls.Grids.GridColumn, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
        With Me._cfg.Fields
            ClientReceipt_UnallocatedGrid_GridChanged(sender, row)
            Try
                'Get a reference to the custom method result
                Me._cfg.CustomMethodResult = Me._cfg.CustomMethods.ClientReceipt_UnallocatedGrid_CellValueChanged(sender, column, row)

                'Throw exception
                If Me._cfg.CustomMethodResult.IsScreenDataException Then
                    ' The Catch just below catches this throw, so it ends in logging only and
                    ' never reaches the abort-and-close path that KeyDown uses.
                    Throw New QUAVIRA.Common.Structures.ScreenDataException(Me._cfg.CustomMethodResult)
                End If

                'Show message
                If Me._cfg.CustomMethodResult.HasMessage = True Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage, False)

            Catch ex As System.Exception
                'Log
                QUAVIRA.Main.MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientReceipt_Balance\ClientReceipt_Balance.Details\BusinessLogic.vb", System.Reflection.MethodInfo.GetCurrentMethod.Name)
            End Try
        End With

    End Sub
    ''' <summary>
    ''' Same sequence as the receipts grid handler, but it calls the sales order grid's GridChanged
    ''' and its own custom method hook.
    ''' </summary>
    Public Sub SalesOrder_UnallocatedGrid_CellValueChanged(ByVal sender As Object, ByVal column As CloudStreet.WinForms.Controls.Grids.GridColumn, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
        With Me._cfg.Fields
            SalesOrder_UnallocatedGrid_GridChanged(sender, row)
            Try
                'Get a reference to the custom method result
                Me._cfg.CustomMethodResult = Me._cfg.CustomMethods.SalesOrder_UnallocatedGrid_CellValueChanged(sender, column, row)

                'Throw exception
                If Me._cfg.CustomMethodResult.IsScreenDataException Then
                    Throw New QUAVIRA.Common.Structures.ScreenDataException(Me._cfg.CustomMethodResult)
                End If

                'Show message
                If Me._cfg.CustomMethodResult.HasMessage = True Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage, False)

            Catch ex As System.Exception
                'Log
                QUAVIRA.Main.MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientReceipt_Balance\ClientReceipt_Balance.Details\BusinessLogic.vb", System.Reflection.MethodInfo.GetCurrentMethod.Name)
            End Try
        End With

    End Sub

#End Region

#Region "On ..GridButtonClick"

    ''' <summary>
    ''' Only the edit button name is handled, and any other name falls through the Select Case
    ''' without doing anything. For the edit button, the sales order details screen opens for the
    ''' row's SalesOrderID, and nothing happens when that cell is Nothing.
    ''' </summary>
    Public Sub SalesOrder_UnallocatedGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
        With Me._cfg.Fields
            Select Case buttonName
                Case "SALESORDER_UNALLOCATEDGRID_EDITSALESORDERBUTTON"
                    If row.Value(Me._cfg.Fields.SalesOrder_UnallocatedGrid_Columns.SalesOrderID) Is Nothing Then Exit Sub
                    ' By this point the cell is not Nothing, and it is converted to a nullable
                    ' Int32 to match the spawn parameter's type.
                    CloudStreet.WinForms.Base.App.MainForm.OpenScreen(GetType(Main.Screens.SalesOrder.Details.Configuration), New Main.Screens.SalesOrder.Details.SpawnParameters() With {.SalesOrderID = CType(row.Value(Me._cfg.Fields.SalesOrder_UnallocatedGrid_Columns.SalesOrderID), System.Nullable(Of Int32))}, False)
            End Select
        End With
    End Sub

#End Region

#Region "On ..GridRowClick"

    ''' <summary>
    ''' A message appears only for a click in the error button column of a row whose error flag is
    ''' True. It shows the row's error text, or a fixed fallback when that text is empty.
    ''' </summary>
    Friend Sub ClientReceipt_UnallocatedGrid_RowClick(sender As Object, column As CloudStreet.WinForms.Controls.Grids.GridColumn, row As CloudStreet.WinForms.Controls.Grids.GridRow)
        With Me._cfg.Fields
            ' Display Error Message
            If column.Equals(.ClientReceipt_UnallocatedGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CType(row.Value(.ClientReceipt_UnallocatedGrid_Columns.COLUMN_ERRORFLAG), Boolean) Then
                ' In Visual Basic, a Nothing cell compared with an empty string counts as equal,
                ' so a missing error text also gives the fallback message.
                If row.Value(.ClientReceipt_UnallocatedGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(CType(row.Value(.ClientReceipt_UnallocatedGrid_Columns.COLUMN_ERRORTEXT), String), False)
                Else
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Same as the receipts grid row click, but it reads the sales order grid's error flag, text
    ''' and button columns.
    ''' </summary>
    Friend Sub SalesOrder_UnallocatedGrid_RowClick(sender As Object, column As CloudStreet.WinForms.Controls.Grids.GridColumn, row As CloudStreet.WinForms.Controls.Grids.GridRow)
        With Me._cfg.Fields
            ' Display Error Message
            If column.Equals(.SalesOrder_UnallocatedGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CType(row.Value(.SalesOrder_UnallocatedGrid_Columns.COLUMN_ERRORFLAG), Boolean) Then
                If row.Value(.SalesOrder_UnallocatedGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(CType(row.Value(.SalesOrder_UnallocatedGrid_Columns.COLUMN_ERRORTEXT), String), False)
                Else
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                End If
            End If
        End With
    End Sub

#End Region

#Region "On ..GridRowDoubleClick"

    ''' <summary>
    ''' A double-click behaves like the edit button. It forwards to the button handler when that
    ''' button is Enabled, or when it is AlwaysEnabled and is neither a data action nor modal.
    ''' </summary>
    Friend Sub SalesOrder_UnallocatedGrid_RowDoubleClick(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)
        With Me._cfg.Fields
            
            'AUTOMATIC ROWDOUBLECLICK FOR UPDATEBUTTON
            If (.SalesOrder_UnallocatedGrid_Columns.EditSalesOrderButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled OrElse (.SalesOrder_UnallocatedGrid_Columns.EditSalesOrderButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.AlwaysEnabled AndAlso Not .SalesOrder_UnallocatedGrid_Columns.EditSalesOrderButton.IsDataAction AndAlso Not .SalesOrder_UnallocatedGrid_Columns.EditSalesOrderButton.ControlPermissions.IsModal)) Then
                SalesOrder_UnallocatedGrid_ButtonClick(sender, "SALESORDER_UNALLOCATEDGRID_EDITSALESORDERBUTTON", row)
            End If
        End With
      End Sub

#End Region

#Region "RefreshControlPermissions"

    ''' <summary>
    ''' Stores the modal flag last pushed to the main form, so the broad permission changes below
    ''' run only when the flag changes, not on every grid event. It starts False, which matches a
    ''' screen with no pending edits.
    ''' </summary>
    Private _WasModal As Boolean = False
    ''' <summary>
    ''' The screen counts as modal when the binder or either grid is dirty. When that flag changes,
    ''' one permission value goes to the other windows, both menus, the controls that did not start
    ''' the interaction and the grid edit button, and a second value goes to the adjustment button.
    ''' Example: the first edit in the receipts grid turns the flag from False to True, so the text
    ''' boxes get AlwaysEnabled and the adjustment button gets AlwaysDisabled.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
        With Me._cfg.Fields
            'Check Modal StatePermissionType            
            Dim IsModal As Boolean = Me._cfg.DataBinder.IsDirty
            If Me._cfg.Fields.ClientReceipt_UnallocatedGrid.IsDirty = True Then IsModal = True
            If Me._cfg.Fields.SalesOrder_UnallocatedGrid.IsDirty = True Then IsModal = True
            'Check if GridData is valid - we will exclude SMARTGRIDS with parallel datasource - WE SET WITH DATABINDER.REFRESH_GRID() the VALIDATION
            Dim GridDataIsValid As Boolean = True
            ' Both grid checks always run, and a False from either one disables Save further down.
            If Not Me.ClientReceipt_UnallocatedGrid_IsValid() Then GridDataIsValid = False
            If Not Me.SalesOrder_UnallocatedGrid_IsValid() Then GridDataIsValid = False
            'Refresh PermissionTypes
            If IsModal <> Me._WasModal Then
                Dim ModalStatePermissionType As CloudStreet.WinForms.Security.PermissionType
                Dim MenuButtonPermissionType As CloudStreet.WinForms.Security.PermissionType
                'Save ModalState
                Me._WasModal = IsModal
                ' This class sets the main form's global modal flag only here, so the flag changes
                ' only on a transition.
                CloudStreet.WinForms.Base.App.MainForm.IsModal = IsModal
                If IsModal = True Then
                    ModalStatePermissionType = CloudStreet.WinForms.Security.PermissionType.AlwaysEnabled
                    MenuButtonPermissionType = CloudStreet.WinForms.Security.PermissionType.AlwaysDisabled
                Else
                    ModalStatePermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    MenuButtonPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                End If
                'Set all NON-ACTIVEWINDOWS
                CloudStreet.WinForms.Base.App.MainForm.SetNonActiveWindows(ModalStatePermissionType)
                'Set NON-ACTIVEWINDOW CONTROLS
                CloudStreet.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = ModalStatePermissionType
                CloudStreet.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = ModalStatePermissionType
                ' Which controls are updated depends on where the interaction came from. Grid
                ' events update the text boxes, TextBox events update both grids, and ALL updates
                ' both groups. Any other interaction type updates neither group.
                If userInteractionType = CloudStreet.WinForms.Constants.UserInteractionType.Grid Then
                    .ClientBalanceTextBox.ControlPermissions.ModalPermissionType = ModalStatePermissionType
                    .ClientNameTextBox.ControlPermissions.ModalPermissionType = ModalStatePermissionType
                    .UnallocatedInvoiceAmtTextBox.ControlPermissions.ModalPermissionType = ModalStatePermissionType
                    .UnallocatedReceiptAmtTextBox.ControlPermissions.ModalPermissionType = ModalStatePermissionType
                    .ClientReceiptTotalTextBox.ControlPermissions.ModalPermissionType = ModalStatePermissionType
                    .SalesOrderTotalTextBox.ControlPermissions.ModalPermissionType = ModalStatePermissionType
                Else
                    If userInteractionType = CloudStreet.WinForms.Constants.UserInteractionType.TextBox Then
                       .ClientReceipt_UnallocatedGrid.ControlPermissions.ModalPermissionType = ModalStatePermissionType
                        .SalesOrder_UnallocatedGrid.ControlPermissions.ModalPermissionType = ModalStatePermissionType
                    ElseIf userInteractionType = CloudStreet.WinForms.Constants.UserInteractionType.ALL Then 'ONLY FOR OnCloseScreen() OR OnControlLeave()
                       .ClientReceipt_UnallocatedGrid.ControlPermissions.ModalPermissionType = ModalStatePermissionType
                        .SalesOrder_UnallocatedGrid.ControlPermissions.ModalPermissionType = ModalStatePermissionType
                        .ClientBalanceTextBox.ControlPermissions.ModalPermissionType = ModalStatePermissionType
                        .ClientNameTextBox.ControlPermissions.ModalPermissionType = ModalStatePermissionType
                        .UnallocatedInvoiceAmtTextBox.ControlPermissions.ModalPermissionType = ModalStatePermissionType
                        .UnallocatedReceiptAmtTextBox.ControlPermissions.ModalPermissionType = ModalStatePermissionType
                        .ClientReceiptTotalTextBox.ControlPermissions.ModalPermissionType = ModalStatePermissionType
                        .SalesOrderTotalTextBox.ControlPermissions.ModalPermissionType = ModalStatePermissionType
                   End If
                End If
                'Set NON-ACTIVEWINDOW GRIDBUTTONS
                .Main_AddClientReceipt_AdjustmentButton.ControlPermissions.ModalPermissionType = MenuButtonPermissionType
                ' The grid's edit-order button gets the same value as the other controls, while
                ' the adjustment button above gets the menu value.
                .SalesOrder_UnallocatedGrid_Columns.EditSalesOrderButton.ControlPermissions.ModalPermissionType = ModalStatePermissionType
            End If
            'Check BaseControls (ForcedEnabled->Enabled, ForcedDisabled->Disabled or NULL)
            '(ALWAYSDISABLED IS FOR GRIDS AND CONTAINER ALLWAYS
            If IsModal AndAlso GridDataIsValid Then
                ' Save needs both pending edits and valid grids. For example, a dirty grid that
                ' contains a row whose validity column is False leaves Save AlwaysDisabled.
                .MainSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.AlwaysDisabled
            End If
            ' Without edits, Cancel stays usable only when no ClientID is loaded, because
            ' cancelling then closes the screen.
            If IsModal OrElse Not .ClientID.HasValue Then
                .MainCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
            Else
                .MainCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.AlwaysDisabled
            End If
            ' Both grids reapply their permissions on every call, not only when the modal flag
            ' changes.
            .ClientReceipt_UnallocatedGrid.ApplyPermissionType()
            .SalesOrder_UnallocatedGrid.ApplyPermissionType()
        End With
    End Sub

#End Region

#End Region

#Region "Validation Code"

    ''' <summary>
    ''' Returns True straight away when the grid is AlwaysDisabled or has no data table. Otherwise
    ''' it looks for any row whose validity column is not True. If no such row exists and the grid
    ''' is dirty, the result is the validity of the current row instead. Example: three rows all
    ''' marked True in a dirty grid give the current row's check, which fails only when there is no
    ''' current row.
    ''' </summary>
    Public Function ClientReceipt_UnallocatedGrid_IsValid() As Boolean
        With Me._cfg.Fields
            If Me._cfg.Fields.ClientReceipt_UnallocatedGrid.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.AlwaysDisabled OrElse Me._cfg.Fields.ClientReceipt_UnallocatedGrid.Data Is Nothing Then Return True
            ' Any stops at the first row it finds whose validity flag is False.
            Dim GridIsInvalid As Boolean = System.Linq.Enumerable.Any(Of System.Data.DataRow)(System.Data.DataTableExtensions.AsEnumerable(.ClientReceipt_UnallocatedGrid.Data), Function(row) Not CBool(System.Data.DataRowExtensions.Field(Of Boolean?)(row, Fields.ClientReceipt_UnallocatedGrid_Columns.COLUMN_ISVALID.ColumnName)))
            If GridIsInvalid = False AndAlso .ClientReceipt_UnallocatedGrid.IsDirty Then
                Return Me.ClientReceipt_UnallocatedGrid_RowIsValid(.ClientReceipt_UnallocatedGrid.CurrentRow(True))
            Else
                Return Not GridIsInvalid
            End If
        End With
    End Function

    ''' <summary>
    ''' Any row that is given counts as valid, and only a missing row counts as invalid. GridChanged
    ''' writes this value into the row's validity column.
    ''' </summary>
    Public Function ClientReceipt_UnallocatedGrid_RowIsValid(ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow) As Boolean
        With Me._cfg.Fields
            If row Is Nothing Then Return False
            Return True
        End With
    End Function

    ''' <summary>
    ''' Follows the same rules as the receipts grid check, using the sales order grid's permissions,
    ''' data table and validity column.
    ''' </summary>
    Public Function SalesOrder_UnallocatedGrid_IsValid() As Boolean
        With Me._cfg.Fields
            If Me._cfg.Fields.SalesOrder_UnallocatedGrid.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.AlwaysDisabled OrElse Me._cfg.Fields.SalesOrder_UnallocatedGrid.Data Is Nothing Then Return True
            Dim GridIsInvalid As Boolean = System.Linq.Enumerable.Any(Of System.Data.DataRow)(System.Data.DataTableExtensions.AsEnumerable(.SalesOrder_UnallocatedGrid.Data), Function(row) Not CBool(System.Data.DataRowExtensions.Field(Of Boolean?)(row, Fields.SalesOrder_UnallocatedGrid_Columns.COLUMN_ISVALID.ColumnName)))
            If GridIsInvalid = False AndAlso .SalesOrder_UnallocatedGrid.IsDirty Then
                Return Me.SalesOrder_UnallocatedGrid_RowIsValid(.SalesOrder_UnallocatedGrid.CurrentRow(True))
            Else
                Return Not GridIsInvalid
            End If
        End With
    End Function

    ''' <summary>
    ''' Matches the receipts row check: True for any row that is given, False for Nothing.
    ''' </summary>
    Public Function SalesOrder_UnallocatedGrid_RowIsValid(ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow) As Boolean
        With Me._cfg.Fields
            If row Is Nothing Then Return False
            Return True
        End With
    End Function

#End Region

#Region "State Management"

    ''' <summary>
    ''' Builds the state only from whether a ClientID is loaded. The first argument is True when
    ''' there is none and the second when there is one, so exactly one of them is True.
    ''' </summary>
    Protected Function GetState() As State
        With Me._cfg.Fields
            Return New State(Not .ClientID.HasValue, .ClientID.HasValue)
        End With
    End Function
    ''' <summary>
    ''' Captures a fresh State, resets the state permissions of the main tab and the adjustment
    ''' button, and disables the adjustment button outright when the state's Add flag is True. It
    ''' then applies those permissions. Failures take the same abort-and-close route as KeyDown.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With Me._cfg.Fields
                'Get BaseState
                Me._currentState = Me.GetState()
                'ResetState
                .MainTab.ControlPermissions.ResetState()
                .Main_AddClientReceipt_AdjustmentButton.ControlPermissions.ResetState()
                'Set State
                If Me._currentState.Add = True Then
                    .Main_AddClientReceipt_AdjustmentButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.AlwaysDisabled
                End If
                'Apply PermissionType
                .Main_AddClientReceipt_AdjustmentButton.ControlPermissions.ApplyPermissionType()
                ' Apply runs after the reset and the Add override, so the override is what the
                ' controls end up with.
                .MainTab.ControlPermissions.ApplyPermissionType()
            End With
        Catch ex As Common.Structures.ScreenDataException
            Me._cfg.SetAbortAndClose(CType(ex.ErrorType, QUAVIRA.Common.DAL.Constants.Enums.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As System.Exception
            Me._cfg.SetAbortAndClose(QUAVIRA.Common.DAL.Constants.Enums.ErrorType.ScreenCriticalError, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If Me._cfg.IsAbortAndClose = True Then
                MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientReceipt_Balance\ClientReceipt_Balance.Details\BusinessLogic.vb", System.Reflection.MethodInfo.GetCurrentMethod.Name)
            End If
        End Try
    End Sub

#End Region

#Region "DML"

    ''' <summary>
    ''' Returns without doing anything unless Save is currently Enabled and the binder's pre-save
    ''' step succeeds. The Main_Save custom hook does the saving; any message it returns is shown,
    ''' and its Success flag decides whether the screen reloads.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim IsSaveSuccess As Boolean = True
        Dim IsContinue As Boolean = True
        Dim IsRollbackRow As Boolean = False
        With Me._cfg.Fields
            'Only if button isn't enabled, do nothing
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> CloudStreet.WinForms.Security.PermissionType.Enabled Then Exit Sub
            'Execute PreSave
            If Me._cfg.DataBinder.Main_PreSave = False Then Exit Sub
            Try
                'Get a reference to the custom method result
                Me._cfg.CustomMethodResult = Me._cfg.CustomMethods.Main_Save()

                'Show message
                If Me._cfg.CustomMethodResult.HasMessage = True Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage, False)

                'Set IsSaveSuccess
                IsSaveSuccess = Me._cfg.CustomMethodResult.Success

                'Set IsRollbackRow
                If IsSaveSuccess = True Then
                    IsRollbackRow = True
                End If

            Catch ex As System.Exception
                'Log
                QUAVIRA.Main.MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientReceipt_Balance\ClientReceipt_Balance.Details\BusinessLogic.vb", System.Reflection.MethodInfo.GetCurrentMethod.Name)
                ' Returning here skips the reload, so an exception thrown by the hook never
                ' reloads over the user's edits.
                Exit Sub
            End Try
            If IsSaveSuccess = True AndAlso IsContinue = True Then
                ' The configuration reloads only when Main_Save reported success; an unsuccessful
                ' result leaves the edited data on screen.
                Me._cfg.Refresh()
            End If
        End With
    End Sub

    ''' <summary>
    ''' With no ClientID, the screen closes after the binder is marked clean and permissions are
    ''' recomputed with ALL, which reaches every control group. With a ClientID, both grids reset
    ''' their counts and the screen reloads from the configuration.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With Me._cfg.Fields
            'CLOSE WINDOW
            If .ClientID Is Nothing Then
                ' Clearing IsDirty first lets the next refresh compute a non-modal state, unless a
                ' grid is still dirty.
                Me._cfg.DataBinder.IsDirty = False
                Me.Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ALL)
                CloudStreet.WinForms.Base.App.MainForm.CloseScreen(Me._cfg)
            Else
                .ClientReceipt_UnallocatedGrid.ResetCounts()
                .SalesOrder_UnallocatedGrid.ResetCounts()
                Me._cfg.Refresh()
            End If
        End With
    End Sub

#End Region

#Region "Form Actions"

    ''' <summary>
    ''' When focus leaves the receipts grid while it is invalid, a current row that is still a new
    ''' row gets deleted. Existing rows are kept even when they are invalid.
    ''' </summary>
    Friend Sub ClientReceipt_UnallocatedGrid_Leave(sender As Object, e As EventArgs)
        With Me._cfg.Fields
            If Not Me.ClientReceipt_UnallocatedGrid_IsValid() Then
                ' The Nothing check has to come first, because AndAlso then stops before IsNewRow
                ' is read on a missing row.
                If .ClientReceipt_UnallocatedGrid.CurrentRow(False) IsNot Nothing AndAlso .ClientReceipt_UnallocatedGrid.CurrentRow(False).IsNewRow Then
                    .ClientReceipt_UnallocatedGrid.DeleteCurrentRow()
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Same clean-up as the receipts grid, but for a new row left in the sales order grid while
    ''' that grid is invalid.
    ''' </summary>
    Friend Sub SalesOrder_UnallocatedGrid_Leave(sender As Object, e As EventArgs)
        With Me._cfg.Fields
            If Not Me.SalesOrder_UnallocatedGrid_IsValid() Then
                If .SalesOrder_UnallocatedGrid.CurrentRow(False) IsNot Nothing AndAlso .SalesOrder_UnallocatedGrid.CurrentRow(False).IsNewRow Then
                    .SalesOrder_UnallocatedGrid.DeleteCurrentRow()
                End If
            End If
        End With
    End Sub

#End Region

End Class
End Namespace
