Namespace CloudStreet.WinForms.Helpers

  ''' <summary>The fonts of the screens: the default font family in a given size and style, one instance per kind.</summary>
  Public Module StyleHelper

    Private ReadOnly _fonts As New Dictionary(Of String, Font)

    Public Function GetFont(Optional size As Single = 8.25!, Optional bold As Boolean = False, Optional italic As Boolean = False) As Font
      Dim style = If(bold, FontStyle.Bold, FontStyle.Regular) Or If(italic, FontStyle.Italic, FontStyle.Regular)
      Dim key = $"{size}|{CInt(style)}"
      Dim font As Font = Nothing
      SyncLock _fonts
        If Not _fonts.TryGetValue(key, font) Then
          font = New Font(Control.DefaultFont.FontFamily, size, style)
          _fonts(key) = font
        End If
      End SyncLock
      Return font
    End Function

  End Module

End Namespace
