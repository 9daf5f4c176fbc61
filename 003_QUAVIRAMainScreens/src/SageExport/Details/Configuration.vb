' Holds the Sage export details screen together. Initialise builds the Fields, CustomMethods,
' DataBinder, BusinessLogic, Controller and View helpers, passes this object to each of them, then
' runs custom setup, selects the default tab and sets up the view. ShowScreen empties every grid
' and its cached data while events are suppressed, then calls Refresh and the initial databind,
' and only then marks the screen initialised. Refresh rebinds controls only before initialisation
' or when the binder is dirty, reloads the grids of the selected tab and applies the custom
' post-refresh result. Errors in Initialise and Refresh become an abort-and-close request, which
' the main form reports as a critical error.
Namespace SageExport.Details
Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    ''' <summary>
    ''' These helpers are created once in Initialise. The Is Nothing checks keep the same instances
    ''' when Initialise runs again, so the handlers the Controller attached to them are not wired a
    ''' second time.
    ''' </summary>
    Private _view As QUAVIRA.Main.Screens.SageExport.Details.View
    Private _dataBinder As QUAVIRA.Main.Screens.SageExport.Details.DataBinder
    Private _businessLogic As QUAVIRA.Main.Screens.SageExport.Details.BusinessLogic
    Private _controller As QUAVIRA.Main.Screens.SageExport.Details.Controller
    Private _customMethods As QUAVIRA.Main.Screens.SageExport.Details.CustomMethods

    ''' <summary>
    ''' Stays False until ShowScreen finishes. Refresh uses it to force a full control rebind on the
    ''' first pass.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' Holds the latest PostRefresh result, which Refresh uses to decide whether to throw or to
    ''' show a message.
    ''' </summary>
    Friend Property CustomMethodResult As QUAVIRA.Common.Structures.ICustomMethodResult

    ''' <summary>
    ''' Typed as Object, so the ActiveControl and SelectNextControl calls made on it are resolved
    ''' late-bound at run time.
    ''' </summary>
    Friend ReadOnly Property Screen() As Object
        Get
            Return Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing)
        End Get
    End Property

    Friend ReadOnly Property BusinessLogic() As QUAVIRA.Main.Screens.SageExport.Details.BusinessLogic
        Get
            Return Me._businessLogic
        End Get
    End Property

    Friend ReadOnly Property DataBinder() As QUAVIRA.Main.Screens.SageExport.Details.DataBinder
        Get
            Return Me._dataBinder
        End Get
    End Property

    ''' <summary>
    ''' Shadows the base Fields by casting the base _fields to this screen's Fields type. It is
    ''' Nothing until Initialise creates it.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields() As QUAVIRA.Main.Screens.SageExport.Details.Fields
        Get
            Return DirectCast(Me._fields, QUAVIRA.Main.Screens.SageExport.Details.Fields)
        End Get
    End Property

    ''' <summary>
    ''' True only when the focused control on the content panel is named exactly CancelButton.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            Return Me.Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods() As QUAVIRA.Main.Screens.SageExport.Details.CustomMethods
        Get
            Return Me._customMethods
        End Get
    End Property

    Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

        Me.SpawnParameters = spawnParameters
        ' Resetting this flag makes a re-initialised screen rebind its controls on the next
        ' Refresh. Clearing the abort request means the Finally check only sees errors from this
        ' run.
        Me.IsInitialised = False
        Me.ClearAbortAndClose()

        Me.ScreenName = "SageExport.Details"
        Me.ScreenTitle = "Sage Sync"

        Try
            ' The order matters. The Controller constructor attaches handlers to Fields controls
            ' and BusinessLogic methods, so both must already exist when it is created.
            If Me._fields Is Nothing Then Me._fields = New QUAVIRA.Main.Screens.SageExport.Details.Fields(Me)
            If Me._customMethods Is Nothing Then Me._customMethods = New QUAVIRA.Main.Screens.SageExport.Details.CustomMethods(Me)
            If Me._dataBinder Is Nothing Then Me._dataBinder = New QUAVIRA.Main.Screens.SageExport.Details.DataBinder(Me)
            If Me._businessLogic Is Nothing Then Me._businessLogic = New QUAVIRA.Main.Screens.SageExport.Details.BusinessLogic(Me)
            If Me._controller Is Nothing Then Me._controller = New QUAVIRA.Main.Screens.SageExport.Details.Controller(Me)
            If Me._view Is Nothing Then Me._view = New QUAVIRA.Main.Screens.SageExport.Details.View(Me)

            ' Custom Initialisation
            Me._customMethods.Initialise()

            ' Select the default tab
            Me.Fields.Tabs.SelectDefaultTab(True)

            ' Setup on-screen controls
            Me._view.Initialise()

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            ' A screen data error carries its own error type, parameter text and user message into
            ' the abort request.
            Me.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            ' Any other exception is recorded with error type 19 together with the exception
            ' itself.
            Me.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            ' Finish with a check for Critical Errors
            If Me.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Applies each control's own permission setting to the three sync and export buttons and to
    ''' all seven tabs.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Me.Fields
            .QuickSyncButton.ControlPermissions.ApplyPermissionType()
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
    End Sub

    Public Overrides Sub ShowScreen()
        ' Drawing stays suspended while the grids are cleared, and it is resumed at the end of the
        ' Refresh call below. Events are suppressed while all seven grids and their _DATA cache
        ' items are emptied.
        Me.Fields.Tabs.SuspendDrawing()
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True

        ' Clear all Grids
            Sage_ExportCustomerGrid_DATA.CacheItem = Nothing
            Me.Fields.Sage_ExportCustomerGrid.Clear()
            Sage_ExportSupplierGrid_DATA.CacheItem = Nothing
            Me.Fields.Sage_ExportSupplierGrid.Clear()
            Sage_ExportSalesInvoiceGrid_DATA.CacheItem = Nothing
            Me.Fields.Sage_ExportSalesInvoiceGrid.Clear()
            Sage_ExportClientReceiptGrid_DATA.CacheItem = Nothing
            Me.Fields.Sage_ExportClientReceiptGrid.Clear()
            Sage_ExportSupplierInvoiceGrid_DATA.CacheItem = Nothing
            Me.Fields.Sage_ExportSupplierInvoiceGrid.Clear()
            Sage_ExportJournalGrid_DATA.CacheItem = Nothing
            Me.Fields.Sage_ExportJournalGrid.Clear()
            EventLog_SageGrid_DATA.CacheItem = Nothing
            Me.Fields.EventLog_SageGrid.Clear()

        ' Events are turned back on before Refresh, so only the grid clearing above runs with them
        ' suppressed.
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
        Me.Refresh()

        ' Always perform a databind to set the control values
        Me.DataBinder.SetControlInitialValues()

        ' This is set last, so the Refresh call above always ran with IsInitialised False and
        ' rebound every control.
        Me.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()

        Try
            ' Controls are rebound only on the first pass or when the binder is dirty. For
            ' example, a later Refresh with IsDirty False skips RefreshControls and only reloads
            ' the grids of the selected tab.
            Me.Fields.Tabs.SuspendDrawing()
            ' Some screens may not need a SQL trip during refresh
            If Not Me.IsInitialised OrElse Me._dataBinder.IsDirty Then Me._dataBinder.RefreshControls()
            ' This is set True unconditionally just before the tab switch, so each
            ' IsContentShowing guard in the Select Case passes.
            Me.IsContentShowing = True

            ' Refresh the Selected Tab
                    Select Case Me.Fields.Tabs.SelectedTab
                        ' Only the selected tab's grids are reloaded. A tab name that is not
                        ' listed reloads nothing.
                        Case "Sage_ExportCustomer" : If Me.IsContentShowing Then Me._businessLogic.RefreshGrids_Sage_ExportCustomerTab(Nothing, Nothing)
                        Case "Sage_ExportSupplier" : If Me.IsContentShowing Then Me._businessLogic.RefreshGrids_Sage_ExportSupplierTab(Nothing, Nothing)
                        Case "Sage_ExportSalesInvoice" : If Me.IsContentShowing Then Me._businessLogic.RefreshGrids_Sage_ExportSalesInvoiceTab(Nothing, Nothing)
                        Case "Sage_ExportClientReceipt" : If Me.IsContentShowing Then Me._businessLogic.RefreshGrids_Sage_ExportClientReceiptTab(Nothing, Nothing)
                        Case "Sage_ExportSupplierInvoice" : If Me.IsContentShowing Then Me._businessLogic.RefreshGrids_Sage_ExportSupplierInvoiceTab(Nothing, Nothing)
                        Case "Sage_ExportJournal" : If Me.IsContentShowing Then Me._businessLogic.RefreshGrids_Sage_ExportJournalTab(Nothing, Nothing)
                        Case "EventLog" : If Me.IsContentShowing Then Me._businessLogic.RefreshGrids_EventLogTab(Nothing, Nothing)
                    End Select

            ' Get the state of the Screen
            Me.CustomMethodResult = Me._customMethods.PostRefresh()
            ' A PostRefresh result flagged as a screen data error is rethrown so that the Catch
            ' below turns it into an abort. Otherwise any message is shown in an OK box before the
            ' state is recomputed.
            If Me.CustomMethodResult.IsScreenDataException Then Throw New QUAVIRA.Common.Structures.ScreenDataException(Me.CustomMethodResult)
            If Me.CustomMethodResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(Me.CustomMethodResult.UserMessage, False)

            ' RefreshState runs after the grids and the custom post-refresh step, and then focus
            ' returns to the initial control.
            Me._businessLogic.RefreshState()
            Me.SelectInitialControl()

            ' Set the Menu item counts
            If QUAVIRA.Common.Helpers.RENNONOR.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()
            Me.Fields.Tabs.ResumeDrawing()
        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            Me.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            Me.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            ' Finish with a check for Critical Errors
            If Me.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' The view builds the layout panel, so Initialise must have created _view before this is
    ''' called.
    ''' </summary>
    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
        Return Me._view.CreateScreen()
    End Function

    ''' <summary>
    ''' All key handling is delegated to BusinessLogic.
    ''' </summary>
    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
        Me._businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
        ' Does nothing if Fields or its Tabs have not been created yet.
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectPrevious()
    End Sub

    Public Overrides Sub SelectInitialControl()
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.[Select]()
            Exit Sub
        End If
    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
        ' Moves focus among the tab-stop controls of the content panel, nested ones included,
        ' wrapping from the last control back to the first.
        Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub
End Class

''' <summary>
''' An immutable snapshot of three screen flags, set only through the constructor, which assigns the
''' read-only properties through their backing fields.
''' </summary>
Public Structure State
    Public ReadOnly Property HasPendingTaskList As Boolean
    Public ReadOnly Property IsAllPending As Boolean
    Public ReadOnly Property IsCriticalError As Boolean

    Public Sub New(ByVal HasPendingTaskList As Boolean, ByVal IsAllPending As Boolean, ByVal IsCriticalError As Boolean)
        _HasPendingTaskList = HasPendingTaskList
        _IsAllPending = IsAllPending
        _IsCriticalError = IsCriticalError
    End Sub
End Structure
End Namespace
