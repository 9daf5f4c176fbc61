Imports CloudStreet.WinForms.Security

Namespace CloudStreet.WinForms.Settings

  ''' <summary>
  ''' The framework's process-wide settings (the program's own are in RENNONOR).
  ''' </summary>
  Public Module WFSV

    ''' <summary>
    ''' True while the screens load their controls: the controls raise no value events meanwhile.
    ''' </summary>
    Public Property IsSuppressEvents As Boolean
    Public Property CurrentUser As DBUser
    Public Property IsUserLoggedIn As Boolean
    Public Property IsAutoCollapseFilterPanel As Boolean
    Public Property IsAutoCollapseLeftMenu As Boolean
    Public Property LogInDateTime As Date?
    Public Property LastTimerRunDateTime As Date?
    Public Property LastTimerFailureErrorLogDateTime As Date?
    Public Property SessionLogoutInactivityMins As Integer?
    Public Property TimerSleepInactivityMins As Integer?
    Public Property SessionLogoutHours As Integer
    Public Property MaxTimerIntervalMins As Integer
    Public Property MainThreadId As Integer
    Public Property AppTitle As String
    Public Property TrafficLightBGColour As Func(Of Integer, Color)
    Public Property TrafficLightFGColour As Func(Of Integer, Color)

    ''' <summary>
    ''' Called with an event name on each user action the framework sees (menu choices, screens opened).
    ''' </summary>
    Public Property LogUserActivity As Action(Of String)

    Public ReadOnly Property PersistentSettings As PersistentSettings = PersistentSettings.Load()

  End Module

End Namespace
