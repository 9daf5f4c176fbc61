Imports CloudStreet.WinForms.Controls.Base

Namespace CloudStreet.WinForms.Controls.Separators

  ''' <summary>A horizontal line across its cell.</summary>
  Public Class Separator
    Inherits BaseControl

    Public Sub New()
      TabStop = False
      Height = 9
      SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
      MyBase.OnPaint(e)
      ' Integer division puts the line at the middle: the default Height 9 gives y = 4, a dark
      ' line at 4 and a light one at 5, which reads as an etched groove.
      Dim y = Height \ 2
      e.Graphics.DrawLine(SystemPens.ControlDark, 0, y, Width, y)
      e.Graphics.DrawLine(SystemPens.ControlLightLight, 0, y + 1, Width, y + 1)
    End Sub

  End Class

End Namespace
