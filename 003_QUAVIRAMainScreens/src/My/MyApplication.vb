Namespace My

  ''' <summary>
  ''' The application framework start: the main form is MainForm (its default instance), created after
  ''' CustomMAINFORMSV.InitialiseMAINFORMSV has set the app instances offered at login.
  ''' </summary>
  Partial Friend Class MyApplication

    Public Sub New()
      MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
      IsSingleInstance = False
      EnableVisualStyles = True
      SaveMySettingsOnExit = True
      ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
    End Sub

    Protected Overrides Sub OnCreateMainForm()
      Global.QUAVIRA.Main.CustomMAINFORMSV.InitialiseMAINFORMSV()
      MainForm = Global.QUAVIRA.Main.Screens.My.MyProject.Forms.MainForm
    End Sub

  End Class

End Namespace
