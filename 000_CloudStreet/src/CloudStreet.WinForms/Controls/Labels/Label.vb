Imports CloudStreet.WinForms.Controls.Base

Namespace CloudStreet.WinForms.Controls.Labels

  ''' <summary>A caption, drawn horizontally or (TextOrientation Vertical) turned a quarter to the left.</summary>
  Public Class Label
    Inherits BaseControl

    ''' <summary>
    ''' Never Nothing: the Caption setter stores "" instead, and GetPreferredSize and OnPaint read
    ''' this field directly.
    ''' </summary>
    Private _caption As String = ""
    Private _textAlignment As ContentAlignment = ContentAlignment.MiddleLeft
    Private _textOrientation As Orientation = Orientation.Horizontal

    Public Sub New()
      ' SupportsTransparentBackColor must be on before the next line, since WinForms refuses a
      ' transparent BackColor without it; ResizeRedraw repaints on resize because the text
      ' position depends on Width and Height.
      SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
      BackColor = Color.Transparent
      TabStop = False
      AutoSize = True
    End Sub

    Public Property Caption As String
      Get
        Return _caption
      End Get
      Set(value As String)
        ' Text is kept equal to the caption, and with AutoSize on the size is recomputed at once.
        _caption = If(value, "")
        Text = _caption
        If AutoSize Then Size = GetPreferredSize(Size.Empty)
        Invalidate()
      End Set
    End Property

    Public Property TextAlignment As ContentAlignment
      Get
        Return _textAlignment
      End Get
      Set(value As ContentAlignment)
        _textAlignment = value
        Invalidate()
      End Set
    End Property

    Public Property TextOrientation As Orientation
      Get
        Return _textOrientation
      End Get
      Set(value As Orientation)
        _textOrientation = value
        ' Switching orientation swaps the measured width and height, so an auto-sized label is
        ' resized here.
        If AutoSize Then Size = GetPreferredSize(Size.Empty)
        Invalidate()
      End Set
    End Property

    Public Overrides Property AutoSize As Boolean
      Get
        Return MyBase.AutoSize
      End Get
      Set(value As Boolean)
        MyBase.AutoSize = value
      End Set
    End Property

    ''' <summary>A caption only shows: read-only changes nothing.</summary>
    Protected Overrides Sub ShowReadOnly(isReadOnly As Boolean)
    End Sub

    Public Overrides Function GetPreferredSize(proposedSize As Size) As Size
      ' An empty caption is measured as one space so the label keeps a line's height. Text
      ' measuring 40 by 15 gives 42 by 23 horizontally, the height being at least 23, and 17 by 42
      ' vertically, with no minimum.
      Dim measured = TextRenderer.MeasureText(If(_caption = "", " ", _caption), Font)
      If _textOrientation = Orientation.Vertical Then Return New Size(measured.Height + 2, measured.Width + 2)
      Return New Size(measured.Width + 2, Math.Max(measured.Height + 2, 23))
    End Function

    Protected Overrides Sub OnFontChanged(e As EventArgs)
      MyBase.OnFontChanged(e)
      ' A new font changes the measured text, so an auto-sized label takes its preferred size
      ' again.
      If AutoSize Then Size = GetPreferredSize(Size.Empty)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
      MyBase.OnPaint(e)
      Dim format As New StringFormat()
      ' The nine ContentAlignment values map to a horizontal and a vertical StringAlignment;
      ' BottomCenter gives Center across and Far down, and right or bottom values fall to Case
      ' Else.
      Select Case _textAlignment
        Case ContentAlignment.TopLeft, ContentAlignment.MiddleLeft, ContentAlignment.BottomLeft
          format.Alignment = StringAlignment.Near
        Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
          format.Alignment = StringAlignment.Center
        Case Else
          format.Alignment = StringAlignment.Far
      End Select
      Select Case _textAlignment
        Case ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight
          format.LineAlignment = StringAlignment.Near
        Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
          format.LineAlignment = StringAlignment.Center
        Case Else
          format.LineAlignment = StringAlignment.Far
      End Select
      ' A disabled label draws in GrayText instead of ForeColor.
      Using brush As New SolidBrush(If(Enabled, ForeColor, SystemColors.GrayText))
        If _textOrientation = Orientation.Vertical Then
          ' Read from bottom to top: turn the drawing a quarter to the left.
          e.Graphics.TranslateTransform(0, Height)
          ' With the origin moved to the bottom-left corner, turning by -90 degrees makes x run
          ' upward, so the layout rectangle takes Height as its width and Width as its height.
          e.Graphics.RotateTransform(-90)
          e.Graphics.DrawString(_caption, Font, brush, New RectangleF(0, 0, Height, Width), format)
          ' The reset keeps the rotation from affecting later drawing on the same Graphics.
          e.Graphics.ResetTransform()
        Else
          e.Graphics.DrawString(_caption, Font, brush, New RectangleF(0, 0, Width, Height), format)
        End If
      End Using
    End Sub

  End Class

End Namespace
