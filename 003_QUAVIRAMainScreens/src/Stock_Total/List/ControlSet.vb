' Routes the screen's two Excel export button clicks to the matching Helpers.ExcelExport call,
' passing each the shared configuration _cfg.
Namespace Stock_Total.List
Partial Public Class ControlSet

#Region " Designer "

    Private Sub _Screen_ExportToExcel() Handles _Screen.DesignActionPanelButton_ExportToExcel_Click

        Helpers.ExcelExport.Export(_cfg)

    End Sub

    Private Sub _Screen_OneWineSKUWorksheetExportToExcel() Handles _Screen.DesignActionPanelButton_ExportOneWineSKUWorksheetToExcel_Click

        Helpers.ExcelExport.OneWineSKUWorksheetExportToExcel(_cfg)

    End Sub

#End Region

End Class
End Namespace
