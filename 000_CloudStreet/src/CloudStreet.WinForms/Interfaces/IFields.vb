Imports CloudStreet.WinForms.Controls.Labels

Namespace CloudStreet.WinForms.Interfaces

  ''' <summary>
  ''' The controls of a screen. The framework reads the header labels: the title names the screen's
  ''' window in the main form.
  ''' </summary>
  Public Interface IFields
    Property HeaderPanelTitleLabel As Label
    Property HeaderPanelSubTitleLabel As Label
    Property HeaderPanelUserInfoLabel As Label
  End Interface

End Namespace
