Imports CloudStreet.WinForms.Controls.Buttons

Namespace CloudStreet.WinForms.Interfaces

  ''' <summary>The fields of a screen with Save and Cancel buttons.</summary>
  Public Interface ICommonActionFields
    Property MainSaveButton As Button
    Property MainCancelButton As Button
  End Interface

End Namespace
