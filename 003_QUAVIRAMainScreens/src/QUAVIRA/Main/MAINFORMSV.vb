Imports QUAVIRA.Main.Models

Namespace Global.QUAVIRA.Main

  ''' <summary>
  ''' The main form's settings that every screen reads: the application colours (header and filter panels)
  ''' and the app instances offered at login. CustomMAINFORMSV.InitialiseMAINFORMSV fills AppInstances.
  ''' </summary>
  Public Module MAINFORMSV
    Public Property ApplicationColor As Color = Color.Black
    Public Property ForeColor As Color = Color.White
    Public Property AppInstances As List(Of AppInstance) = New List(Of AppInstance)
  End Module

End Namespace
