Imports CloudStreet.WinForms.Layout.Views

Namespace CloudStreet.WinForms.Layout.Panels

  ''' <summary>
  ''' A table laid out from ViewSections (rows of the table), their ViewColumns, ViewRows and ViewCells,
  ''' each of them a nested LayoutPanel carrying the Id of its column or row, so that FindPanelById finds
  ''' them. The layout is applied once, when the screen window or dialog takes it (or when first shown).
  ''' </summary>
  Public Class LayoutPanel
    Inherits TableLayoutPanel

    Private _isApplied As Boolean
    Private ReadOnly _height As Integer?

    Public Sub New(sections As List(Of ViewSection), Optional height As Integer? = Nothing)
      Me.New()
      ViewSections = sections
      _height = height
    End Sub

    ''' <summary>A table of the layout itself (section, column or row).</summary>
    Friend Sub New()
      Margin = Padding.Empty
      Padding = Padding.Empty
      Dock = DockStyle.Fill
    End Sub

    Public Property Id As String
    Public Property ViewSections As List(Of ViewSection)

    ''' <summary>The ViewColumn this table lays out, for a column's table.</summary>
    Friend Property ViewColumn As ViewColumn

    ''' <summary>The focused control of the screen (or, when nothing has the focus, this panel).</summary>
    Public ReadOnly Property ActiveControl As Control
      Get
        Dim container As ContainerControl = FindForm()
        Dim active = container?.ActiveControl
        ' The form's ActiveControl stops at the first container control (a framework control); go no deeper.
        Return If(active, Me)
      End Get
    End Property

    ''' <summary>Scrolls every scrolling panel inside back to its top left.</summary>
    Public Sub ResetScrollbars()
      ResetScrollbars(Me)
    End Sub

    Private Shared Sub ResetScrollbars(parent As Control)
      For Each child As Control In parent.Controls
        Dim scrollable = TryCast(child, ScrollableControl)
        If scrollable IsNot Nothing AndAlso scrollable.AutoScroll Then scrollable.AutoScrollPosition = Point.Empty
        ResetScrollbars(child)
      Next
    End Sub

    Public Sub ApplySectionColumnsRowsCells()
      If _isApplied OrElse ViewSections Is Nothing Then Exit Sub
      _isApplied = True
      If _height.HasValue Then
        Dock = DockStyle.Top
        ' Never shorter than its fixed rows need, so the last filters are not cut off but scrolled to.
        Height = Math.Max(_height.Value, CInt(Math.Ceiling(LayoutBuilder.FixedHeight(ViewSections))))
      End If
      LayoutBuilder.Build(Me, ViewSections)
    End Sub

    Protected Overrides Sub OnCreateControl()
      ApplySectionColumnsRowsCells()
      MyBase.OnCreateControl()
    End Sub

  End Class

End Namespace
