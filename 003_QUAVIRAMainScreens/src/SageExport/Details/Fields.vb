Imports System
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports QUAVIRA.Main.Screens.SageExport.Base
Namespace SageExport.Details
Partial Public Class Fields
    Implements IFields
    ' Partial fields only, the other fields are added AUTOMATICALLY by the code generator.

    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' AppScreenID is Integer? and may be Nothing. Check HasValue before reading Value, which
    ''' throws InvalidOperationException when no value is set.
    ''' </summary>
    ' Public Property AppScreenID As Integer?  (repeat of Fields.DeclarationsAndConstructor.vb's declaration)

#Region "Tabs"

    Public Property Tabs As TabStrip

    Public Property Sage_ExportCustomerTab As Tab
    Public Property Sage_ExportSupplierTab As Tab
    Public Property Sage_ExportSalesInvoiceTab As Tab
    Public Property Sage_ExportClientReceiptTab As Tab
    Public Property Sage_ExportSupplierInvoiceTab As Tab
    Public Property Sage_ExportJournalTab As Tab

    ''' <summary>
    ''' The event log tab sits apart from the six export tabs and is shown with EventLog_SageGrid,
    ''' not with one of the export grids.
    ''' </summary>
    Public Property EventLogTab As Tab

#End Region

#Region "Buttons"

    Public Property QuickSyncButton As Button
    Public Property FullSyncButton As Button
    Public Property ExportToSageButton As Button

#End Region

#Region "Error handling"

    ''' <summary>
    ''' Each flag is Boolean?, so it has three states. Nothing means unset and is distinct from
    ''' False, so a test that treats Nothing as False loses that difference.
    ''' </summary>
    ' Public Property HasPendingTaskList As Boolean?  (repeat of Fields.DeclarationsAndConstructor.vb's declaration)
    ' Public Property IsAllPending As Boolean?  (repeat of Fields.DeclarationsAndConstructor.vb's declaration)
    ' Public Property IsCriticalError As Boolean?  (repeat of Fields.DeclarationsAndConstructor.vb's declaration)

#End Region

#Region "Data grids"

    ' AUTOMATICALLY exported datagrid
    Public Property Sage_ExportCustomerGrid As Grid
    ''' <summary>
    ''' These grids are listed in the same order as the export tabs.
    ''' </summary>
    Public Property Sage_ExportSupplierGrid As Grid
    Public Property Sage_ExportSalesInvoiceGrid As Grid
    Public Property Sage_ExportClientReceiptGrid As Grid
    Public Property Sage_ExportSupplierInvoiceGrid As Grid
    Public Property Sage_ExportJournalGrid As Grid

    ' AUTOMATICALLY exported datagrid
    Public Property EventLog_SageGrid As Grid

#End Region


End Class
End Namespace
