Namespace CloudStreet.WinForms.Base

  ''' <summary>The base of a screen's hand-written methods (the screens add them all).</summary>
  Public Class CustomMethods

    ''' <summary>Called by the screen's Initialise once its parts exist; a screen's custom methods may prepare themselves here.</summary>
    Public Overridable Sub Initialise()
    End Sub

  End Class

End Namespace
