Namespace CloudStreet.WinForms.Base

  ''' <summary>The base of a screen's hand-written methods (the screens add them all).</summary>
  Public Class CustomMethods
  End Class

End Namespace
