Namespace ExcelImport_SupplierPrice.Editor

  Partial Public Class View

#Region " Private Members "

#End Region

#Region " Constructors "

    Sub New(config As Configuration)
      Me._cfg = config
    End Sub

#End Region

#Region " Create Screen Methods "

    Function CreateScreen() As CloudStreet.WinForms.Layout.Panels.LayoutPanel

      ' to use a LayoutPanel you need to call the CloudStreet.WinForms.Layout.Panels.ScreenPanel.ApplySectionColumnsRowsCells() method manually
      ' to arrange the controls on your screen

      Dim viewList = New List(Of CloudStreet.WinForms.Layout.Views.ViewSection) From {New CloudStreet.WinForms.Layout.Views.ViewSection() _
        With {.HeightSizeType = Windows.Forms.SizeType.Absolute, _
        .Height = 88}}

      viewList(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {
        .Id = CloudStreet.WinForms.Constants.View.HEADER_PANEL,
        .BackColor = MAINFORMSV.ApplicationColor,
        .ForeColor = MAINFORMSV.ForeColor,
        .Padding = New Padding(10, 10, 10, 10) _
             })

      viewList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
        .HeightSizeType = Windows.Forms.SizeType.Absolute,
        .Height = 32})

      viewList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
       .Control = Me._cfg.Fields.HeaderPanelTitleLabel,
       .WidthSizeType = Windows.Forms.SizeType.Percent,
       .Width = 100})

      viewList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
        .HeightSizeType = Windows.Forms.SizeType.Absolute,
        .Height = 32})

      viewList(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
       .Control = Me._cfg.Fields.HeaderPanelSubTitleLabel,
       .WidthSizeType = Windows.Forms.SizeType.Percent,
       .Width = 100})

      viewList.Add(New CloudStreet.WinForms.Layout.Views.ViewSection())
      viewList(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {
        .Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})

      viewList(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
              .ViewCells =
                New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From {
                  New CloudStreet.WinForms.Layout.Views.ViewCell() With {
                    .Control = Me.GetMainPanel(),
                    .Padding = New Padding(5, 0, 5, 0)}}})

      Return New CloudStreet.WinForms.Layout.Panels.LayoutPanel(viewList) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel

      Dim viewList As New List(Of CloudStreet.WinForms.Layout.Views.ViewSection) _
        From {New CloudStreet.WinForms.Layout.Views.ViewSection() _
          With {.HeightSizeType = Windows.Forms.SizeType.Absolute, _
            .Height = 49}}

      viewList(0).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {
        .WidthSizeType = Windows.Forms.SizeType.Absolute,
        .Width = 300,
        .Padding = New Padding(10, 10, 10, 10) _
             })

      viewList(0).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
        .HeightSizeType = Windows.Forms.SizeType.Absolute,
        .Height = 29})

      viewList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
       .Control = Me._cfg.Fields.ImportProgressTextBox_Label,
       .WidthSizeType = Windows.Forms.SizeType.Absolute,
        .Width = 150,
       .Padding = New Padding(0, 0, 0, 6)})

      viewList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
       .Control = Me._cfg.Fields.ImportProgressTextBox,
       .WidthSizeType = Windows.Forms.SizeType.Percent,
        .Width = 100,
       .Padding = New Padding(0, 0, 0, 6)})

      viewList.Add(New CloudStreet.WinForms.Layout.Views.ViewSection() _
        With {.HeightSizeType = Windows.Forms.SizeType.Absolute, _
            .Height = 55})

      viewList(1).AddViewColumn(New CloudStreet.WinForms.Layout.Views.ViewColumn() With {
        .Padding = New Padding(5, 0, 5, 10)})

      viewList(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
        .HeightSizeType = Windows.Forms.SizeType.Absolute,
        .Height = 5})

      viewList(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
       .Control = New CloudStreet.WinForms.Controls.Separators.Separator})

      viewList(1).ViewColumns(0).AddViewRow(New CloudStreet.WinForms.Layout.Views.ViewRow() With {
        .HeightSizeType = Windows.Forms.SizeType.Absolute,
        .Height = 40})

      viewList(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell())

      viewList(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
        .Control = Me._cfg.Fields.MainCancelButton,
        .WidthSizeType = Windows.Forms.SizeType.Absolute,
        .Width = 100,
        .Padding = New Padding(0, 10, 10, 0)})

      viewList(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New CloudStreet.WinForms.Layout.Views.ViewCell() With {
       .Control = Me._cfg.Fields.MainSaveButton,
        .WidthSizeType = Windows.Forms.SizeType.Absolute,
        .Width = 100,
        .Padding = New Padding(0, 10, 0, 0)})

      Return New CloudStreet.WinForms.Layout.Panels.Panel(viewList)

    End Function

#End Region

  End Class

End Namespace
