Imports System.Text

Namespace Jobs.Models

  ''' <summary>
  ''' How a job run ended, and the notes it wrote on the way. Result stays InProgress while the job
  ''' runs; a critical error sets AbortedWithCriticalError with its message in JobErrorMessage.
  ''' </summary>
  Public Class JobExecutionResult

    Public Property Result As DAL.Constants.Enums.EventStatus = DAL.Constants.Enums.EventStatus.InProgress
    Public Property JobErrorMessage As String
    Public ReadOnly Property Notes As New StringBuilder
    Public Property ErrorCount As Integer
    Public Property WarningCount As Integer

    ''' <summary>
    ''' Completed, with or without warnings; errors or an abort count as failure.
    ''' </summary>
    Public ReadOnly Property IsSuccess As Boolean
      Get
        Return Result = DAL.Constants.Enums.EventStatus.Completed OrElse Result = DAL.Constants.Enums.EventStatus.CompletedWithWarnings
      End Get
    End Property

    ''' <summary>
    ''' The error message (if any) followed by the notes, as stored in the event log.
    ''' </summary>
    Public ReadOnly Property NotesText As String
      Get
        If String.IsNullOrEmpty(JobErrorMessage) Then Return Notes.ToString()
        Return $"{JobErrorMessage}{vbCrLf}{vbCrLf}{Notes}".TrimEnd()
      End Get
    End Property

  End Class

End Namespace
