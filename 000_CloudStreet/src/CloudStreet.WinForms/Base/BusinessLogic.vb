Namespace CloudStreet.WinForms.Base

  ''' <summary>The base of a screen's business logic (the screens add it all).</summary>
  Public Class BusinessLogic
  End Class

End Namespace
