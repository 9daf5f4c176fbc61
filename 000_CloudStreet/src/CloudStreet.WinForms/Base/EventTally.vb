Namespace CloudStreet.WinForms.Base

  ''' <summary>Counts events in progress (a screen's tab filters), so that a handler can tell whether others are still running.</summary>
  Public Class EventTally
    Private _count As Integer

    Public ReadOnly Property HasEvents As Boolean
      Get
        Return _count > 0
      End Get
    End Property

    Public Sub Increment()
      _count += 1
    End Sub

    Public Sub Decrement()
      If _count > 0 Then _count -= 1
    End Sub

    Public Sub Reset()
      _count = 0
    End Sub
  End Class

End Namespace
