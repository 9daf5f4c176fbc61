' Connects the screen's events to BusinessLogic when it is constructed: tab changes, clicks on the
' quick sync, full sync and export buttons, and button clicks and row double-clicks on the event
' log grid.
Namespace SageExport.Details
Public Class Controller

    ''' <summary>
    ''' Requires that the config's Fields and BusinessLogic are already built, and Initialise
    ''' creates both before this object.
    ''' </summary>
    Public Sub New(ByVal config As QUAVIRA.Main.Screens.SageExport.Details.Configuration)


        With config
            ' Tab changed event
            AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged


            'Add event handlers for Grids, Buttons, Toolbars, Progress Bars, Tasklists etc...

            AddHandler .Fields.QuickSyncButton.Click, AddressOf .BusinessLogic.QuickSyncButton_Click
            AddHandler .Fields.FullSyncButton.Click, AddressOf .BusinessLogic.FullSyncButton_Click
            AddHandler .Fields.ExportToSageButton.Click, AddressOf .BusinessLogic.ExportToSageButton_Click


            AddHandler .Fields.EventLog_SageGrid.ButtonClick, AddressOf .BusinessLogic.EventLog_SageGrid_ButtonClick
            AddHandler .Fields.EventLog_SageGrid.RowDoubleClick, AddressOf .BusinessLogic.EventLog_SageGrid_RowDoubleClick

        End With

    End Sub

End Class
End Namespace
