Namespace Global.QUAVIRA.Main

  ''' <summary>The general settings screens read without importing the framework: the framework's event suppression.</summary>
  Public Module GeneralSV
    Public Property IsSuppressEvents As Boolean
      Get
        Return CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents
      End Get
      Set(value As Boolean)
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = value
      End Set
    End Property
  End Module

End Namespace
