' Provides the event handling, grid loading, permission switching and button-state logic for a
' details screen with six export tabs and an event-log tab. All work runs through the
' Configuration passed to the constructor, which supplies the fields, data binder, custom methods
' and abort handling. The three action buttons delegate to custom methods, and each tab's grid is
' initialised lazily and rebound only when it is dirty or its data cache is stale. Each tab's
' permission routine locks the menus, other windows, the other tabs and the action buttons when
' the binder has unsaved changes or the main form is locked, and it keeps a per-tab flag so it
' acts only when that mode changes. RefreshState turns three field flags into a State and disables
' the action buttons to match.
Option Explicit On
Option Strict On

Namespace SageExport.Details
    ''' <summary>
    ''' The class holds no screen data of its own. Apart from the cached State and the per-tab modal
    ''' flags, everything it reads or writes lives on the Configuration.
    ''' </summary>
    Public Class BusinessLogic

#Region "INIT"

        ''' <summary>
        ''' The configuration is stored as given, and every member below reads it without a null
        ''' check. So a Nothing argument only fails later, on the first event or refresh.
        ''' </summary>
        Public Sub New(config As [Configuration])
            _cfg = config
        End Sub

        ''' <summary>
        ''' The one shared context for this class: fields, data binder, custom methods, refresh and
        ''' the abort-and-close flag all come from here.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Stays unset until RefreshState first runs. After that it holds the flags that
        ''' RefreshState last used to decide which buttons to disable.
        ''' </summary>
        Private _currentState As State
        ''' <summary>
        ''' Exposes the last computed State without recomputing it. Callers that need current values
        ''' must call RefreshState first.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

#Region "EVENTS"

        ''' <summary>
        ''' Any tab switch triggers a full configuration refresh. Each tab's own grid loading is
        ''' handled separately by the matching RefreshGrids_ method.
        ''' </summary>
        Friend Sub TabChanged(sender As Object, e As EventArgs)
            Me._cfg.Refresh()
        End Sub


        ''' <summary>
        ''' The button's work is done entirely by the custom method. This handler only stores its
        ''' result on the configuration and shows the result's message when there is one.
        ''' </summary>
        Public Sub QuickSyncButton_Click(sender As Object, e As EventArgs)
            With Me._cfg.Fields
                Try
                    ' The result is kept on the shared configuration, not in a local variable, so
                    ' it stays readable after the click finishes.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.QuickSyncButton_Click(sender, e)
                    ' A message box appears only when the custom method flags a message, so a
                    ' silent success shows nothing to the user.
                    If _cfg.CustomMethodResult.HasMessage Then
                        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If

                Catch ex As Exception
                    ' Exceptions from the custom method are logged and swallowed. Unlike KeyDown
                    ' and RefreshState, a failed button click does not set the abort flag or close
                    ' the screen.
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SageExport\SageExport.Details\BusinessLogic.vb", "QuickSyncButton_Click")

                End Try
            End With
        End Sub

        ''' <summary>
        ''' Follows the same delegate, store-result, optional-message and log-on-failure pattern as
        ''' the quick sync handler, using the full sync custom method.
        ''' </summary>
        Public Sub FullSyncButton_Click(sender As Object, e As EventArgs)
            With Me._cfg.Fields
                Try
                    _cfg.CustomMethodResult = _cfg.CustomMethods.FullSyncButton_Click(sender, e)
                    If _cfg.CustomMethodResult.HasMessage Then
                        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If

                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SageExport\SageExport.Details\BusinessLogic.vb", "FullSyncButton_Click")

                End Try
            End With
        End Sub

        ''' <summary>
        ''' Follows the same pattern again for the export custom method. Any change to how results
        ''' are shown or errors handled should be made in all three handlers alike.
        ''' </summary>
        Public Sub ExportToSageButton_Click(sender As Object, e As EventArgs)
            With Me._cfg.Fields
                Try
                    _cfg.CustomMethodResult = _cfg.CustomMethods.ExportToSageButton_Click(sender, e)
                    If _cfg.CustomMethodResult.HasMessage Then
                        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If

                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SageExport\SageExport.Details\BusinessLogic.vb", "ExportToSageButton_Click")

                End Try
            End With
        End Sub

        ''' <summary>
        ''' The key branches are empty, so a key press does nothing here. The try block still routes
        ''' any exception into the screen's abort-and-close handling.
        ''' </summary>
        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
            Try
                With Me._cfg
                    'Global Keys: DO NOT CHANGE
                    If e.KeyCode = System.Windows.Forms.Keys.F11 Then

                    ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.C Then

                    Else

                    End If

                End With

            Catch exp As QUAVIRA.Common.Structures.ScreenDataException
                ' A ScreenDataException passes its own error type, message, parameter text and
                ' user message through. This lets the close-out show the error the data layer
                ' reported.
                Me._cfg.SetAbortAndClose(exp.ErrorType, exp.Message, Nothing, exp.ParameterText, exp.UserErrorMessage)
            Catch exp As Exception
                ' Any other exception is recorded with the fixed error type 19 and the exception
                ' itself, leaving the message argument at its default.
                Me._cfg.SetAbortAndClose(19, , exp)
            Finally
                ' This reads the shared abort flag on the configuration, not whether this call set
                ' it. If the flag is already set when the method ends, the critical-error path
                ' runs here too.
                If Me._cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me._cfg, , "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SageExport\SageExport.Details\BusinessLogic.vb", "KeyDown")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' This is the loading pattern shared by every tab: the grid is initialised once on first
        ''' use, then rebound unless the cached data can be reused.
        ''' </summary>
        Public Sub RefreshGrids_Sage_ExportCustomerTab(sender As Object, e As EventArgs)
            ' Initialise runs only once per grid. Later tab visits skip it because IsInitialised
            ' is then true.
            If Not Me._cfg.Fields.Sage_ExportCustomerGrid.IsInitialised Then
                Me._cfg.Fields.Sage_ExportCustomerGrid.Initialise()
            End If

            ' Rebinding is skipped only when three conditions all hold: the screen is initialised,
            ' the grid has no pending edits, and the grid's data cache reports valid. For example,
            ' the first visit before the configuration is initialised always rebinds, even if the
            ' cache is valid.
            If Me._cfg.IsInitialised AndAlso Not Me._cfg.Fields.Sage_ExportCustomerGrid.IsDirty AndAlso _
                Sage_ExportCustomerGrid_DATA.IsValid() Then
                ' Do notihng
            Else
                ' The rebind goes through the data binder, which loads this grid's data. The
                ' permission on the next line is set only after a rebind.
                Me._cfg.DataBinder.Refresh_Sage_ExportCustomerGrid()
                ' After each rebind the grid's dependency permission is reset to updateable.
                ' Without this step, a reloaded grid would keep whatever dependency permission it
                ' had before.
                Me._cfg.Fields.Sage_ExportCustomerGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.UpdateableData
            End If
        End Sub

        ''' <summary>
        ''' Follows the same initialise-once and rebind-unless-clean-and-valid pattern for the
        ''' supplier grid.
        ''' </summary>
        Public Sub RefreshGrids_Sage_ExportSupplierTab(sender As Object, e As EventArgs)
            If Not Me._cfg.Fields.Sage_ExportSupplierGrid.IsInitialised Then
                Me._cfg.Fields.Sage_ExportSupplierGrid.Initialise()
            End If

            If Me._cfg.IsInitialised AndAlso Not Me._cfg.Fields.Sage_ExportSupplierGrid.IsDirty AndAlso _
                Sage_ExportSupplierGrid_DATA.IsValid() Then
                ' Do notihng
            Else
                Me._cfg.DataBinder.Refresh_Sage_ExportSupplierGrid()
                Me._cfg.Fields.Sage_ExportSupplierGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.UpdateableData
            End If
        End Sub

        ''' <summary>
        ''' Follows the same pattern for the sales invoice grid.
        ''' </summary>
        Public Sub RefreshGrids_Sage_ExportSalesInvoiceTab(sender As Object, e As EventArgs)
            If Not Me._cfg.Fields.Sage_ExportSalesInvoiceGrid.IsInitialised Then
                Me._cfg.Fields.Sage_ExportSalesInvoiceGrid.Initialise()
            End If

            If Me._cfg.IsInitialised AndAlso Not Me._cfg.Fields.Sage_ExportSalesInvoiceGrid.IsDirty AndAlso _
                Sage_ExportSalesInvoiceGrid_DATA.IsValid() Then
                ' Do notihng
            Else
                Me._cfg.DataBinder.Refresh_Sage_ExportSalesInvoiceGrid()
                Me._cfg.Fields.Sage_ExportSalesInvoiceGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.UpdateableData
            End If
        End Sub

        ''' <summary>
        ''' Follows the same pattern for the client receipt grid.
        ''' </summary>
        Public Sub RefreshGrids_Sage_ExportClientReceiptTab(sender As Object, e As EventArgs)
            If Not Me._cfg.Fields.Sage_ExportClientReceiptGrid.IsInitialised Then
                Me._cfg.Fields.Sage_ExportClientReceiptGrid.Initialise()
            End If

            If Me._cfg.IsInitialised AndAlso Not Me._cfg.Fields.Sage_ExportClientReceiptGrid.IsDirty AndAlso _
                Sage_ExportClientReceiptGrid_DATA.IsValid() Then
                ' Do notihng
            Else
                Me._cfg.DataBinder.Refresh_Sage_ExportClientReceiptGrid()
                Me._cfg.Fields.Sage_ExportClientReceiptGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.UpdateableData
            End If
        End Sub

        ''' <summary>
        ''' Follows the same pattern for the supplier invoice grid.
        ''' </summary>
        Public Sub RefreshGrids_Sage_ExportSupplierInvoiceTab(sender As Object, e As EventArgs)
            If Not Me._cfg.Fields.Sage_ExportSupplierInvoiceGrid.IsInitialised Then
                Me._cfg.Fields.Sage_ExportSupplierInvoiceGrid.Initialise()
            End If

            If Me._cfg.IsInitialised AndAlso Not Me._cfg.Fields.Sage_ExportSupplierInvoiceGrid.IsDirty AndAlso _
                Sage_ExportSupplierInvoiceGrid_DATA.IsValid() Then
                ' Do notihng
            Else
                Me._cfg.DataBinder.Refresh_Sage_ExportSupplierInvoiceGrid()
                Me._cfg.Fields.Sage_ExportSupplierInvoiceGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.UpdateableData
            End If
        End Sub

        ''' <summary>
        ''' Follows the same pattern for the journal grid.
        ''' </summary>
        Public Sub RefreshGrids_Sage_ExportJournalTab(sender As Object, e As EventArgs)
            If Not Me._cfg.Fields.Sage_ExportJournalGrid.IsInitialised Then
                Me._cfg.Fields.Sage_ExportJournalGrid.Initialise()
            End If

            If Me._cfg.IsInitialised AndAlso Not Me._cfg.Fields.Sage_ExportJournalGrid.IsDirty AndAlso _
                Sage_ExportJournalGrid_DATA.IsValid() Then
                ' Do notihng
            Else
                Me._cfg.DataBinder.Refresh_Sage_ExportJournalGrid()
                Me._cfg.Fields.Sage_ExportJournalGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.UpdateableData
            End If
        End Sub

        ''' <summary>
        ''' Follows the same pattern for the event-log grid, which is also the only grid here with a
        ''' row button and double-click handling.
        ''' </summary>
        Public Sub RefreshGrids_EventLogTab(sender As Object, e As EventArgs)
            If Not Me._cfg.Fields.EventLog_SageGrid.IsInitialised Then
                Me._cfg.Fields.EventLog_SageGrid.Initialise()
            End If

            If Me._cfg.IsInitialised AndAlso Not Me._cfg.Fields.EventLog_SageGrid.IsDirty AndAlso _
                EventLog_SageGrid_DATA.IsValid() Then
                ' Do notihng
            Else
                Me._cfg.DataBinder.Refresh_EventLog_SageGrid()
                Me._cfg.Fields.EventLog_SageGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.UpdateableData
            End If
        End Sub

        ''' <summary>
        ''' Handles buttons embedded in event-log grid rows by matching the column button's name.
        ''' Any other button name falls through the Select and does nothing.
        ''' </summary>
        Public Sub EventLog_SageGrid_ButtonClick(sender As Object, buttonName As String, row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With Me._cfg.Fields
                Select Case buttonName
                    Case Fields.EventLog_SageGrid_Columns.EditEventLogButton.Name
                        ' A row with no EventLogID value opens nothing, so blank or placeholder
                        ' rows cannot launch the editor.
                        If row(Fields.EventLog_SageGrid_Columns.EventLogID) Is Nothing Then
                        Else
                            Dim sps As New Screens.EventLog.Editor.SpawnParameters()
                            ' The row's ID is cast to a nullable Integer and passed through the
                            ' spawn parameters. This tells the editor which event-log entry to
                            ' open.
                            sps.EventLogID = CType(row(Fields.EventLog_SageGrid_Columns.EventLogID), Integer?)

                            ' The editor opens as a dialog, so this call blocks until it closes
                            ' and returns its result.
                            Dim result As CloudStreet.WinForms.Layout.Screens.ScreenResult = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(Screens.EventLog.Editor.Configuration), sps)

                            ' The screen refreshes whenever the dialog was not cancelled. It also
                            ' refreshes after a cancel if row-version validation was flagged, so a
                            ' concurrency conflict still reloads current data.
                            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                                Me._cfg.Refresh()
                            End If
                        End If

                End Select
            End With
        End Sub

        ''' <summary>
        ''' A double-click acts as a shortcut for the edit button. It reuses the button-click
        ''' handler, so the same ID check and dialog flow apply.
        ''' </summary>
        Friend Sub EventLog_SageGrid_RowDoubleClick(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With Me._cfg.Fields
                ' The shortcut is allowed when the edit button is updateable, or when it is
                ' read-only but is not a data action and not modal. In either case the row's
                ' IsNotQueued value must also be true. Under Visual Basic conversion, a Nothing
                ' IsNotQueued value converts to False, so such rows are not opened.
                If (Fields.EventLog_SageGrid_Columns.EditEventLogButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.UpdateableData OrElse _
                    (Fields.EventLog_SageGrid_Columns.EditEventLogButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly AndAlso _
                     Not Fields.EventLog_SageGrid_Columns.EditEventLogButton.IsDataAction AndAlso _
                     Not Fields.EventLog_SageGrid_Columns.EditEventLogButton.ControlPermissions.IsModal)) AndAlso _
                    CBool(row(Fields.EventLog_SageGrid_Columns.IsNotQueued)) Then
                    ' The button's column name is passed so the Select in the click handler
                    ' matches the edit case.
                    Me.EventLog_SageGrid_ButtonClick(sender, Fields.EventLog_SageGrid_Columns.EditEventLogButton.Name, row)
                End If

            End With
        End Sub

#End Region

#Region "GRIDS"


#End Region

#Region "PERMISSIONS"

        ''' <summary>
        ''' This remembers the last modal state applied for the customer tab. It starts False, so on
        ''' the first call a clean, unlocked screen changes nothing.
        ''' </summary>
        Dim isModalSage_ExportCustomer As Boolean
        ''' <summary>
        ''' Switches the whole application between normal and locked-down mode for this tab. The
        ''' screen becomes modal when the binder holds unsaved changes or the main form is locked.
        ''' </summary>
        Public Sub Sage_ExportCustomer_RefreshControlPermissions(userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
            With Me._cfg.Fields
                ' The dirty flag is read from the whole data binder, not from one grid. An edit
                ' anywhere on the screen therefore makes it modal.
                Dim isModal As Boolean = Me._cfg.DataBinder.IsDirty
                If MainForm.IsLocked Then
                    isModal = True
                End If

                ' Returning early when the mode is unchanged avoids resetting menus and windows on
                ' every call. For example, a second call while still dirty finds True equal to
                ' True and returns at once.
                If isModal = isModalSage_ExportCustomer Then
                    ' No State-Changes at all..
                    Exit Sub
                Else
                    ' Set new state
                    isModalSage_ExportCustomer = isModal
                    ' This sets the application-wide modal flag on the main form, so it affects
                    ' more than this screen.
                    CloudStreet.WinForms.Base.App.MainForm.IsModal = isModal

                    ' Local Variables
                    Dim modalPermissionType As CloudStreet.WinForms.Security.PermissionType
                    Dim modalPermissionTypeSecuredData As CloudStreet.WinForms.Security.PermissionType
                    ' Modal mode makes the surrounding UI read-only and removes the action buttons
                    ' entirely (None). Non-modal mode restores both to updateable.
                    If isModal Then
                        ' Modal
                        modalPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                        modalPermissionTypeSecuredData = CloudStreet.WinForms.Security.PermissionType.None
                    Else
                        ' Non Modal
                        modalPermissionType = CloudStreet.WinForms.Security.PermissionType.UpdateableData
                        modalPermissionTypeSecuredData = CloudStreet.WinForms.Security.PermissionType.UpdateableData
                    End If

                    ' MainForm / MenuBar
                    CloudStreet.WinForms.Base.App.MainForm.SetNonActiveWindows(modalPermissionType)
                    ' The left and top menus get the same modal permission as other windows. While
                    ' edits are pending, navigation menus are read-only.
                    CloudStreet.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                    CloudStreet.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType


                    ' Screen / Tab
                    Me.SetScreenTabModalPermissionType("Sage_ExportCustomer", modalPermissionType)

                    ' Screen / Controls
                    .QuickSyncButton.ControlPermissions.ModalPermissionType = modalPermissionTypeSecuredData
                    ' The three action buttons use the secured-data permission. While the screen
                    ' is modal they are hidden or disabled, not just made read-only.
                    .FullSyncButton.ControlPermissions.ModalPermissionType = modalPermissionTypeSecuredData
                    .ExportToSageButton.ControlPermissions.ModalPermissionType = modalPermissionTypeSecuredData

                End If
            End With
        End Sub
        ''' <summary>
        ''' This is the supplier tab's own cached modal state. It is kept separate from the other
        ''' tabs' flags, so each tab detects its own changes.
        ''' </summary>
        Dim isModalSage_ExportSupplier As Boolean
        ''' <summary>
        ''' Follows the same logic as the customer routine, excluding the supplier tab from the tab
        ''' lock.
        ''' </summary>
        Public Sub Sage_ExportSupplier_RefreshControlPermissions(userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
            With Me._cfg.Fields
                Dim isModal As Boolean = Me._cfg.DataBinder.IsDirty
                If MainForm.IsLocked Then
                    isModal = True
                End If

                If isModal = isModalSage_ExportSupplier Then
                    ' No State-Changes at all..
                    Exit Sub
                Else
                    ' Set new state
                    isModalSage_ExportSupplier = isModal
                    CloudStreet.WinForms.Base.App.MainForm.IsModal = isModal

                    ' Local Variables
                    Dim modalPermissionType As CloudStreet.WinForms.Security.PermissionType
                    Dim modalPermissionTypeSecuredData As CloudStreet.WinForms.Security.PermissionType
                    If isModal Then
                        ' Modal
                        modalPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                        modalPermissionTypeSecuredData = CloudStreet.WinForms.Security.PermissionType.None
                    Else
                        ' Non Modal
                        modalPermissionType = CloudStreet.WinForms.Security.PermissionType.UpdateableData
                        modalPermissionTypeSecuredData = CloudStreet.WinForms.Security.PermissionType.UpdateableData
                    End If

                    ' MainForm / MenuBar
                    CloudStreet.WinForms.Base.App.MainForm.SetNonActiveWindows(modalPermissionType)
                    CloudStreet.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                    CloudStreet.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType


                    ' Screen / Tab
                    Me.SetScreenTabModalPermissionType("Sage_ExportSupplier", modalPermissionType)

                    ' Screen / Controls
                    .QuickSyncButton.ControlPermissions.ModalPermissionType = modalPermissionTypeSecuredData
                    .FullSyncButton.ControlPermissions.ModalPermissionType = modalPermissionTypeSecuredData
                    .ExportToSageButton.ControlPermissions.ModalPermissionType = modalPermissionTypeSecuredData


                End If
            End With
        End Sub
        ''' <summary>
        ''' This is the cached modal state for the sales invoice tab.
        ''' </summary>
        Dim isModalSage_ExportSalesInvoice As Boolean
        ''' <summary>
        ''' Follows the same modal switch, excluding the sales invoice tab from the tab lock.
        ''' </summary>
        Public Sub Sage_ExportSalesInvoice_RefreshControlPermissions(userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
            With Me._cfg.Fields
                Dim isModal As Boolean = Me._cfg.DataBinder.IsDirty
                If MainForm.IsLocked Then
                    isModal = True
                End If

                If isModal = isModalSage_ExportSalesInvoice Then
                    ' No State-Changes at all..
                    Exit Sub
                Else
                    ' Set new state
                    isModalSage_ExportSalesInvoice = isModal
                    CloudStreet.WinForms.Base.App.MainForm.IsModal = isModal

                    ' Local Variables
                    Dim modalPermissionType As CloudStreet.WinForms.Security.PermissionType
                    Dim modalPermissionTypeSecuredData As CloudStreet.WinForms.Security.PermissionType
                    If isModal Then
                        ' Modal
                        modalPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                        modalPermissionTypeSecuredData = CloudStreet.WinForms.Security.PermissionType.None
                    Else
                        ' Non Modal
                        modalPermissionType = CloudStreet.WinForms.Security.PermissionType.UpdateableData
                        modalPermissionTypeSecuredData = CloudStreet.WinForms.Security.PermissionType.UpdateableData
                    End If

                    ' MainForm / MenuBar
                    CloudStreet.WinForms.Base.App.MainForm.SetNonActiveWindows(modalPermissionType)
                    CloudStreet.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                    CloudStreet.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType


                    ' Screen / Tab
                    Me.SetScreenTabModalPermissionType("Sage_ExportSalesInvoice", modalPermissionType)

                    ' Screen / Controls
                    .QuickSyncButton.ControlPermissions.ModalPermissionType = modalPermissionTypeSecuredData
                    .FullSyncButton.ControlPermissions.ModalPermissionType = modalPermissionTypeSecuredData
                    .ExportToSageButton.ControlPermissions.ModalPermissionType = modalPermissionTypeSecuredData

                End If
            End With
        End Sub
        ''' <summary>
        ''' This is the cached modal state for the client receipt tab.
        ''' </summary>
        Dim isModalSage_ExportClientReceipt As Boolean
        ''' <summary>
        ''' Follows the same modal switch, excluding the client receipt tab from the tab lock.
        ''' </summary>
        Public Sub Sage_ExportClientReceipt_RefreshControlPermissions(userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
            With Me._cfg.Fields
                Dim isModal As Boolean = Me._cfg.DataBinder.IsDirty
                If MainForm.IsLocked Then
                    isModal = True
                End If

                If isModal = isModalSage_ExportClientReceipt Then
                    ' No State-Changes at all..
                    Exit Sub
                Else
                    ' Set new state
                    isModalSage_ExportClientReceipt = isModal
                    CloudStreet.WinForms.Base.App.MainForm.IsModal = isModal

                    ' Local Variables
                    Dim modalPermissionType As CloudStreet.WinForms.Security.PermissionType
                    Dim modalPermissionTypeSecuredData As CloudStreet.WinForms.Security.PermissionType
                    If isModal Then
                        ' Modal
                        modalPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                        modalPermissionTypeSecuredData = CloudStreet.WinForms.Security.PermissionType.None
                    Else
                        ' Non Modal
                        modalPermissionType = CloudStreet.WinForms.Security.PermissionType.UpdateableData
                        modalPermissionTypeSecuredData = CloudStreet.WinForms.Security.PermissionType.UpdateableData
                    End If

                    ' MainForm / MenuBar
                    CloudStreet.WinForms.Base.App.MainForm.SetNonActiveWindows(modalPermissionType)
                    CloudStreet.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                    CloudStreet.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType


                    ' Screen / Tab
                    Me.SetScreenTabModalPermissionType("Sage_ExportClientReceipt", modalPermissionType)

                    ' Screen / Controls
                    .QuickSyncButton.ControlPermissions.ModalPermissionType = modalPermissionTypeSecuredData
                    .FullSyncButton.ControlPermissions.ModalPermissionType = modalPermissionTypeSecuredData
                    .ExportToSageButton.ControlPermissions.ModalPermissionType = modalPermissionTypeSecuredData

                End If
            End With
        End Sub
        ''' <summary>
        ''' This is the cached modal state for the supplier invoice tab.
        ''' </summary>
        Dim isModalSage_ExportSupplierInvoice As Boolean
        ''' <summary>
        ''' Follows the same modal switch, excluding the supplier invoice tab from the tab lock.
        ''' </summary>
        Public Sub Sage_ExportSupplierInvoice_RefreshControlPermissions(userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
            With Me._cfg.Fields
                Dim isModal As Boolean = Me._cfg.DataBinder.IsDirty
                If MainForm.IsLocked Then
                    isModal = True
                End If

                If isModal = isModalSage_ExportSupplierInvoice Then
                    ' No State-Changes at all..
                    Exit Sub
                Else
                    ' Set new state
                    isModalSage_ExportSupplierInvoice = isModal
                    CloudStreet.WinForms.Base.App.MainForm.IsModal = isModal

                    ' Local Variables
                    Dim modalPermissionType As CloudStreet.WinForms.Security.PermissionType
                    Dim modalPermissionTypeSecuredData As CloudStreet.WinForms.Security.PermissionType
                    If isModal Then
                        ' Modal
                        modalPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                        modalPermissionTypeSecuredData = CloudStreet.WinForms.Security.PermissionType.None
                    Else
                        ' Non Modal
                        modalPermissionType = CloudStreet.WinForms.Security.PermissionType.UpdateableData
                        modalPermissionTypeSecuredData = CloudStreet.WinForms.Security.PermissionType.UpdateableData
                    End If

                    ' MainForm / MenuBar
                    CloudStreet.WinForms.Base.App.MainForm.SetNonActiveWindows(modalPermissionType)
                    CloudStreet.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                    CloudStreet.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType


                    ' Screen / Tab
                    Me.SetScreenTabModalPermissionType("Sage_ExportSupplierInvoice", modalPermissionType)

                    ' Screen / Controls
                    .QuickSyncButton.ControlPermissions.ModalPermissionType = modalPermissionTypeSecuredData
                    .FullSyncButton.ControlPermissions.ModalPermissionType = modalPermissionTypeSecuredData
                    .ExportToSageButton.ControlPermissions.ModalPermissionType = modalPermissionTypeSecuredData

                End If
            End With
        End Sub
        ''' <summary>
        ''' This is the cached modal state for the journal tab.
        ''' </summary>
        Dim isModalSage_ExportJournal As Boolean
        ''' <summary>
        ''' Follows the same modal switch, excluding the journal tab from the tab lock.
        ''' </summary>
        Public Sub Sage_ExportJournal_RefreshControlPermissions(userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
            With Me._cfg.Fields
                Dim isModal As Boolean = Me._cfg.DataBinder.IsDirty
                If MainForm.IsLocked Then
                    isModal = True
                End If

                If isModal = isModalSage_ExportJournal Then
                    ' No State-Changes at all..
                    Exit Sub
                Else
                    ' Set new state
                    isModalSage_ExportJournal = isModal
                    CloudStreet.WinForms.Base.App.MainForm.IsModal = isModal

                    ' Local Variables
                    Dim modalPermissionType As CloudStreet.WinForms.Security.PermissionType
                    Dim modalPermissionTypeSecuredData As CloudStreet.WinForms.Security.PermissionType
                    If isModal Then
                        ' Modal
                        modalPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                        modalPermissionTypeSecuredData = CloudStreet.WinForms.Security.PermissionType.None
                    Else
                        ' Non Modal
                        modalPermissionType = CloudStreet.WinForms.Security.PermissionType.UpdateableData
                        modalPermissionTypeSecuredData = CloudStreet.WinForms.Security.PermissionType.UpdateableData
                    End If

                    ' MainForm / MenuBar
                    CloudStreet.WinForms.Base.App.MainForm.SetNonActiveWindows(modalPermissionType)
                    CloudStreet.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                    CloudStreet.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType


                    ' Screen / Tab
                    Me.SetScreenTabModalPermissionType("Sage_ExportJournal", modalPermissionType)

                    ' Screen / Controls
                    .QuickSyncButton.ControlPermissions.ModalPermissionType = modalPermissionTypeSecuredData
                    .FullSyncButton.ControlPermissions.ModalPermissionType = modalPermissionTypeSecuredData
                    .ExportToSageButton.ControlPermissions.ModalPermissionType = modalPermissionTypeSecuredData

                End If
            End With
        End Sub
        ''' <summary>
        ''' This is the cached modal state for the event-log tab.
        ''' </summary>
        Dim isModalEventLog As Boolean
        ''' <summary>
        ''' Unlike the export-tab routines, this one does not exit early. The event-log grid's
        ''' permissions are reapplied on every call, even when the modal state is unchanged.
        ''' </summary>
        Public Sub EventLog_RefreshControlPermissions(userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
            With Me._cfg.Fields
                Dim isModal As Boolean = Me._cfg.DataBinder.IsDirty
                If MainForm.IsLocked Then
                    isModal = True
                End If

                ' No Exit Sub here, so control continues to the grid's ApplyPermissionType call
                ' below the If block.
                If isModal = isModalEventLog Then
                    ' No State-Changes at all..
                Else
                    ' Set new state
                    isModalEventLog = isModal
                    CloudStreet.WinForms.Base.App.MainForm.IsModal = isModal

                    ' Local Variables
                    Dim modalPermissionType As CloudStreet.WinForms.Security.PermissionType
                    Dim modalPermissionTypeSecuredData As CloudStreet.WinForms.Security.PermissionType
                    If isModal Then
                        ' Modal
                        modalPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                        modalPermissionTypeSecuredData = CloudStreet.WinForms.Security.PermissionType.None
                    Else
                        ' Non Modal
                        modalPermissionType = CloudStreet.WinForms.Security.PermissionType.UpdateableData
                        modalPermissionTypeSecuredData = CloudStreet.WinForms.Security.PermissionType.UpdateableData
                    End If

                    ' MainForm / MenuBar
                    CloudStreet.WinForms.Base.App.MainForm.SetNonActiveWindows(modalPermissionType)
                    CloudStreet.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                    CloudStreet.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType


                    ' Screen / Tab
                    Me.SetScreenTabModalPermissionType("EventLog", modalPermissionType)

                    ' Screen / Controls
                    .QuickSyncButton.ControlPermissions.ModalPermissionType = modalPermissionTypeSecuredData
                    .FullSyncButton.ControlPermissions.ModalPermissionType = modalPermissionTypeSecuredData
                    .ExportToSageButton.ControlPermissions.ModalPermissionType = modalPermissionTypeSecuredData

                    ' Only this tab also locks the row edit button. It gets the general modal
                    ' permission, read-only when modal, so row-level editing follows the screen's
                    ' modal state.
                    Fields.EventLog_SageGrid_Columns.EditEventLogButton.ControlPermissions.ModalPermissionType = modalPermissionType
                End If
                ' This runs on every call and pushes the current permissions, including the edit
                ' button's, into the grid.
                .EventLog_SageGrid.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Applies one permission to every tab except the one named. Tabs are matched by exact
        ''' string, so a name that matches none (for example a typo) applies the permission to all
        ''' seven tabs, including the caller's.
        ''' </summary>
        Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, permissionType As CloudStreet.WinForms.Security.PermissionType)
            With Me._cfg.Fields
                ' The excluded tab keeps its own permission. A user with unsaved edits can stay on
                ' the current tab while the other tabs are locked.
                If excludeScreenTab <> "Sage_ExportCustomer" Then
                    .Sage_ExportCustomerTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "Sage_ExportSupplier" Then
                    .Sage_ExportSupplierTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "Sage_ExportSalesInvoice" Then
                    .Sage_ExportSalesInvoiceTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "Sage_ExportClientReceipt" Then
                    .Sage_ExportClientReceiptTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "Sage_ExportSupplierInvoice" Then
                    .Sage_ExportSupplierInvoiceTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "Sage_ExportJournal" Then
                    .Sage_ExportJournalTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "EventLog" Then
                    .EventLogTab.ControlPermissions.ModalPermissionType = permissionType
                End If
            End With
        End Sub

#End Region

#Region "STATE MANAGEMENT"

        ''' <summary>
        ''' Builds a State from three field flags, each passed through ExactMatch against True. The
        ''' argument order must match State's constructor, since the flags are positional.
        ''' </summary>
        Protected Function GetState() As State
            With Me._cfg.Fields     ' LegacyBinding: False

                ' The flags are passed in this order: pending task list, all pending, critical
                ' error. RefreshState reads them back by name from the result.
                Return New State( _
                    QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(.HasPendingTaskList, True), _
                    QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(.IsAllPending, True), _
                    QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(.IsCriticalError, True) _
                    )
            End With
        End Function

        ''' <summary>
        ''' Recomputes the State, then rebuilds state-based permissions in three phases: reset every
        ''' tab and button, restrict buttons by flag, then apply all of them. Any exception ends in
        ''' the abort-and-close path.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With Me._cfg.Fields     ' LegacyBinding: False
                    ' The State is stored before the rules below run, so CurrentState already
                    ' shows the new flags even if a later step throws.
                    Me._currentState = Me.GetState()

                    ' Generic ScreenTabStatePermissionTypes

                    .Sage_ExportCustomerTab.ControlPermissions.ResetState()

                    ' Tabs are reset and reapplied, but no state rule below restricts them. Any
                    ' leftover state restriction on a tab is cleared on each refresh.
                    .Sage_ExportSupplierTab.ControlPermissions.ResetState()

                    .Sage_ExportSalesInvoiceTab.ControlPermissions.ResetState()

                    .Sage_ExportClientReceiptTab.ControlPermissions.ResetState()

                    .Sage_ExportSupplierInvoiceTab.ControlPermissions.ResetState()

                    .Sage_ExportJournalTab.ControlPermissions.ResetState()

                    .EventLogTab.ControlPermissions.ResetState()

                    ' Control Specific KeywordStatePermissionTypes
                    .QuickSyncButton.ControlPermissions.ResetState()
                    ' Resetting first is required because the rules below only ever set None.
                    ' Without the reset, a button disabled once would stay disabled after its flag
                    ' cleared.
                    .FullSyncButton.ControlPermissions.ResetState()
                    .ExportToSageButton.ControlPermissions.ResetState()


                    ' Quick sync is removed by any of the three flags. For example, with only
                    ' IsCriticalError true, this button and the export button become None.
                    If Me._currentState.HasPendingTaskList Then
                        .QuickSyncButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.None
                    End If
                    If Me._currentState.IsAllPending Then
                        .QuickSyncButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.None
                    End If
                    If Me._currentState.IsCriticalError Then
                        .QuickSyncButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.None
                    End If

                    ' Full sync is removed only by a pending task list or all-pending. A critical
                    ' error alone leaves it at its reset state, unlike the other two buttons.
                    If Me._currentState.HasPendingTaskList Then
                        .FullSyncButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.None
                    End If
                    If Me._currentState.IsAllPending Then
                        .FullSyncButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.None
                    End If

                    ' Export is removed by the same three flags as quick sync. Because each rule
                    ' only sets None, the order of the checks does not matter.
                    If Me._currentState.HasPendingTaskList Then
                        .ExportToSageButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.None
                    End If
                    If Me._currentState.IsAllPending Then
                        .ExportToSageButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.None
                    End If
                    If Me._currentState.IsCriticalError Then
                        .ExportToSageButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.None
                    End If


                    ' Control Specific permissions

                    .QuickSyncButton.ControlPermissions.ApplyPermissionType()
                    ' State changes take effect only when ApplyPermissionType runs. Buttons and
                    ' tabs all come after the state rules so they pick up the final values.
                    .FullSyncButton.ControlPermissions.ApplyPermissionType()
                    .ExportToSageButton.ControlPermissions.ApplyPermissionType()

                    .Sage_ExportCustomerTab.ControlPermissions.ApplyPermissionType()

                    .Sage_ExportSupplierTab.ControlPermissions.ApplyPermissionType()

                    .Sage_ExportSalesInvoiceTab.ControlPermissions.ApplyPermissionType()

                    .Sage_ExportClientReceiptTab.ControlPermissions.ApplyPermissionType()

                    .Sage_ExportSupplierInvoiceTab.ControlPermissions.ApplyPermissionType()

                    .Sage_ExportJournalTab.ControlPermissions.ApplyPermissionType()

                    .EventLogTab.ControlPermissions.ApplyPermissionType()

                End With
            Catch excp As QUAVIRA.Common.Structures.ScreenDataException
                ' Data-layer errors carry their own error type and user message into the
                ' abort-and-close handling, as in KeyDown.
                Me._cfg.SetAbortAndClose(excp.ErrorType, excp.Message, Nothing, excp.ParameterText, excp.UserErrorMessage)
            Catch excp As Exception
                Me._cfg.SetAbortAndClose(19, , excp)
            Finally
                ' This checks the shared abort flag on the configuration. A flag already set
                ' before this refresh also leads to the critical-error call here.
                If Me._cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me._cfg, , "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SageExport\SageExport.Details\BusinessLogic.vb", "RefreshState")
                End If
            End Try
        End Sub
#End Region

    End Class

End Namespace
