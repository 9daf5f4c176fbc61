Namespace CloudStreet.WinForms.Helpers

  ''' <summary>
  ''' The hour-glass while the user interface, the data layer, a process, an e-mail or a report is busy.
  ''' Shows and hides nest: the pointer returns when every show has been hidden.
  ''' </summary>
  Public Module MousePointerHelper

    Private _count As Integer

    Public Sub ShowUIHourGlass()
      Show()
    End Sub

    Public Sub HideUIHourGlass()
      Hide()
    End Sub

    Public Sub ShowDALHourGlass()
      Show()
    End Sub

    Public Sub HideDALHourGlass()
      Hide()
    End Sub

    Public Sub ShowProcessHourGlass()
      Show()
    End Sub

    Public Sub HideProcessHourGlass()
      Hide()
    End Sub

    Public Sub ShowEmailHourGlass()
      Show()
    End Sub

    Public Sub HideEmailHourGlass()
      Hide()
    End Sub

    Public Sub ShowReportingHourGlass()
      Show()
    End Sub

    Public Sub HideReportingHourGlass()
      Hide()
    End Sub

    Private Sub Show()
      _count += 1
      Cursor.Current = Cursors.WaitCursor
    End Sub

    Private Sub Hide()
      If _count > 0 Then _count -= 1
      If _count = 0 Then Cursor.Current = Cursors.Default
    End Sub

  End Module

End Namespace
