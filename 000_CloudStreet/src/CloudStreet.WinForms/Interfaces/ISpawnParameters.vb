Namespace CloudStreet.WinForms.Interfaces

  ''' <summary>What a screen is opened with; the screens' own parameter classes add their ids.</summary>
  Public Interface ISpawnParameters
    ''' <summary>True when the caller gave a value (an id) to open the screen with.</summary>
    Property HasSpawnCallValue As Boolean
    ''' <summary>True when the caller gave a value for a filter that the screen shows.</summary>
    Property HasVisibleFilterSpawnCallValue As Boolean
  End Interface

End Namespace
