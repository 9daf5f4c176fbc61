Namespace CloudStreet.WinForms.Screens.Common.Constants

  ''' <summary>Tab keys that screens share.</summary>
  Public Module Tab
    Public Const MAIN As String = "Main"
  End Module

End Namespace
