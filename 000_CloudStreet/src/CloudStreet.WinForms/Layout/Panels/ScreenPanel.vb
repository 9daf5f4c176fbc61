Namespace CloudStreet.WinForms.Layout.Panels

  ''' <summary>The body of a screen window or dialog: it holds the screen's layout and finds its panels by id.</summary>
  Public Class ScreenPanel
    Inherits System.Windows.Forms.Panel

    Public Sub New(layout As LayoutPanel)
      ScreenLayout = layout
      Dock = DockStyle.Fill
      Margin = Padding.Empty
      Controls.Add(layout)
      LayoutBuilder.ApplyNested(layout)
    End Sub

    Public ReadOnly Property ScreenLayout As LayoutPanel

    ''' <summary>
    ''' The panel (the layout itself, or a column or row of it) with the given Id, looked for under
    ''' parent when one is given; Nothing when there is none.
    ''' </summary>
    Public Function FindPanelById(id As String, Optional parent As Object = Nothing) As LayoutPanel
      Return Find(If(TryCast(parent, Control), Me), id)
    End Function

    Private Shared Function Find(parent As Control, id As String) As LayoutPanel
      Dim panel = TryCast(parent, LayoutPanel)
      If panel IsNot Nothing AndAlso panel.Id = id Then Return panel
      For Each child As Control In parent.Controls
        Dim found = Find(child, id)
        If found IsNot Nothing Then Return found
      Next
      Return Nothing
    End Function

  End Class

End Namespace
