Imports QUAVIRA.Common.Structures

Namespace Helpers

  ''' <summary>
  ''' The outcome of an EmailHelper call. It is a JobHelperResult, so senders hand it on as one; a
  ''' critical error message means the email step failed.
  ''' </summary>
  Public Class EmailHelperResult
    Inherits JobHelperResult

    Public Sub New(Optional criticalErrorMessage As String = Nothing)
      MyBase.New(criticalErrorMessage)
    End Sub

  End Class

End Namespace
