Imports CloudStreet.WinForms.Layout.Tabs

Namespace CloudStreet.WinForms.Interfaces

  ''' <summary>The fields of a screen with tabs.</summary>
  Public Interface ITabbedFields
    Property Tabs As TabStrip
    Property GridTab As Tab
  End Interface

End Namespace
