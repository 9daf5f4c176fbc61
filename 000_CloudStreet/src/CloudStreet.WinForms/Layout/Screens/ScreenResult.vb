Imports CloudStreet.WinForms.Interfaces

Namespace CloudStreet.WinForms.Layout.Screens

  ''' <summary>How a dialog ended: its DialogResult, its fields (to read the chosen values back) and whether a save met a row-version check.</summary>
  Public Class ScreenResult
    Public Property Result As DialogResult = DialogResult.Cancel
    Public Property Fields As IFields
    Public Property HasRowVersionValidation As Boolean
  End Class

End Namespace
