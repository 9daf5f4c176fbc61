Imports CloudStreet.WinForms.Layout.Views

Namespace CloudStreet.WinForms.Layout.Panels

  ''' <summary>
  ''' A scrolling panel (a tab's body, or a block nested in a cell) that holds a layout built from its
  ''' ViewSections. With a height the layout keeps that height and the panel scrolls; without, it fills
  ''' the panel.
  ''' </summary>
  Public Class Panel
    Inherits Telerik.WinControls.UI.RadScrollablePanel

    Private ReadOnly _height As Integer?
    Private _layout As LayoutPanel

    Public Sub New(sections As List(Of ViewSection), Optional height As Integer? = Nothing, Optional padding As Padding? = Nothing)
      ViewSections = sections
      _height = height
      Margin = System.Windows.Forms.Padding.Empty
      If padding.HasValue Then Me.Padding = padding.Value
      Dock = DockStyle.Fill
      ' A layout of its own height (a filter panel's list of filters) is scrolled to when it is taller than the panel.
      If height.HasValue Then AutoScroll = True
    End Sub

    Public Property Id As String
    Public Property ViewSections As List(Of ViewSection)

    Public Sub ApplySectionColumnsRowsCells()
      If _layout IsNot Nothing OrElse ViewSections Is Nothing Then Exit Sub
      _layout = New LayoutPanel(ViewSections, _height) With {.Id = Id}
      Controls.Add(_layout)
      _layout.ApplySectionColumnsRowsCells()
    End Sub

    Protected Overrides Sub OnCreateControl()
      ApplySectionColumnsRowsCells()
      MyBase.OnCreateControl()
    End Sub

  End Class

End Namespace
