' Holds a details screen's header and filter panel controls as public properties. The three header
' labels also fulfil the IFields contract, so shared framework code can reach them through that
' interface. The filter panel buttons and label are reachable only through this class.
Imports QUAVIRA.Common.Linq
Imports QUAVIRA.Common.Types
Imports QUAVIRA.Business.SalesOrder
Imports QUAVIRA.Common.Resources.Helpers
Imports QUAVIRA.Main.Helpers
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Enums
Imports CloudStreet.WinForms.Controls.Grids.Enums
Imports CloudStreet.WinForms.Controls.Enums
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Layout.Tabs.Enums
Imports CloudStreet.WinForms.Enums.Modals
Imports System.ComponentModel
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports QUAVIRA.Main.Managers
Namespace SalesOrderLine_SalesAnalysis.Details
Partial Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Being ReadOnly, this can be assigned only in its declaration or in a constructor of this
    ''' class, so it stays fixed for the object's lifetime.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Through the Implements clause, code holding an IFields reference reads and sets this label
    ''' without knowing the concrete class.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' With no Implements clause, this and the next two properties are visible only through the
    ''' Fields type, not through IFields.
    ''' </summary>
    Public Property FilterPanelClearButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property FilterPanelFilterButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label

End Class
End Namespace
