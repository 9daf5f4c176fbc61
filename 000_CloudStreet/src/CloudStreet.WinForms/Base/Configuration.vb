Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels

Namespace CloudStreet.WinForms.Base

  ''' <summary>
  ''' The base of every screen's configuration. The main form creates it, calls Initialise, builds the
  ''' window or dialog from GetScreenView, then calls ApplyInitialPermissions and ShowScreen; KeyDown gets
  ''' the keys pressed while the screen is active. A screen that fails calls SetAbortAndClose and the main
  ''' form's ScreenCriticalError, which reads the abort state kept here and closes the screen.
  ''' </summary>
  Public MustInherit Class Configuration

    Protected _fields As IFields

    Public MustOverride Sub Initialise(spawnParameters As ISpawnParameters)
    Public MustOverride Sub ApplyInitialPermissions()
    Public MustOverride Sub ShowScreen()
    Public MustOverride Sub Refresh()
    Public MustOverride Function GetScreenView() As LayoutPanel
    Public MustOverride Sub KeyDown(key As KeyEventArgs)
    Public MustOverride Sub SelectInitialControl()

    ''' <summary>Moves to the next tab (screens with tabs override it).</summary>
    Public Overridable Sub SelectNext()
    End Sub

    ''' <summary>Moves to the previous tab (screens with tabs override it).</summary>
    Public Overridable Sub SelectPrevious()
    End Sub

    Public ReadOnly Property Fields As IFields
      Get
        Return _fields
      End Get
    End Property

    Public Property ScreenName As String
    Public Property ScreenTitle As String
    Public Property DialogWidth As Integer = 600
    Public Property DialogHeight As Integer = 400
    Public Property IsContentShowing As Boolean
    Public Property InitialControl As Control
    Public Property HasRowVersionValidation As Boolean
    Public ReadOnly Property TabFilterEventTally As New EventTally

    ''' <summary>The dialog form, for a screen opened by OpenDialog.</summary>
    Public Property DialogForm As Form

    ''' <summary>The window holding the screen (a docked screen, or the body of a dialog).</summary>
    Public Property ScreenWindow As BaseScreenWindow

#Region " Abort and close "

    Private _isAbortAndClose As Boolean

    Public ReadOnly Property IsAbortAndClose As Boolean
      Get
        Return _isAbortAndClose
      End Get
    End Property

    Public Property IsAborted As Boolean
    Public Property AbortException As Exception
    Public Property UserAbortErrorMessage As String
    Public Property AbortErrorMessage As String
    Public Property AbortErrorType As Integer
    Public Property AbortDebugInfo As String
    Public Property AbortParameterText As String

    ''' <summary>Records why the screen must close; the caller then calls ScreenCriticalError.</summary>
    Public Sub SetAbortAndClose(Optional errorType As Integer = 0, Optional errorMessage As String = Nothing, Optional ex As Exception = Nothing,
                                Optional parameterText As String = Nothing, Optional userErrorMessage As String = Nothing, Optional debugInfo As String = Nothing)
      _isAbortAndClose = True
      AbortErrorType = errorType
      AbortErrorMessage = errorMessage
      AbortException = ex
      AbortParameterText = parameterText
      UserAbortErrorMessage = userErrorMessage
      AbortDebugInfo = debugInfo
    End Sub

    ''' <summary>The same with the other argument names the screens use; errorType may also be the exception.</summary>
    Public Sub SetAbortAndClose(Optional errorType As Object = Nothing, Optional errorMessage As String = Nothing, Optional Parameter As String = Nothing,
                                Optional exception As Exception = Nothing, Optional userMessage As String = Nothing, Optional ErrorException As Exception = Nothing,
                                Optional code As Object = Nothing)
      Dim ex = If(exception, ErrorException)
      If TypeOf errorType Is Exception Then
        If ex Is Nothing Then ex = DirectCast(errorType, Exception)
        errorType = Nothing
      End If
      SetAbortAndClose(ToErrorType(If(errorType, code)), errorMessage, ex, Parameter, userMessage, Nothing)
    End Sub

    Public Sub SetAbortAndClose(errorType As Object, ex As Exception)
      If TypeOf errorType Is Exception AndAlso ex Is Nothing Then ex = DirectCast(errorType, Exception)
      SetAbortAndClose(ToErrorType(If(TypeOf errorType Is Exception, Nothing, errorType)), Nothing, ex, Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>Records a ScreenDataException with its error type, messages and parameters; any other exception as it is.</summary>
    Public Sub SetAbortAndCloseScreenDataException(ex As Exception)
      Dim dataEx = TryCast(ex, QUAVIRA.Common.Structures.ScreenDataException)
      If dataEx Is Nothing Then
        SetAbortAndClose(0, Nothing, ex, Nothing, Nothing, Nothing)
      Else
        SetAbortAndClose(CInt(dataEx.ErrorType), dataEx.Message, Nothing, dataEx.ParameterText, dataEx.UserErrorMessage, Nothing)
      End If
    End Sub

    Public Sub ClearAbortAndClose()
      _isAbortAndClose = False
      AbortErrorType = 0
      AbortErrorMessage = Nothing
      AbortException = Nothing
      AbortParameterText = Nothing
      UserAbortErrorMessage = Nothing
      AbortDebugInfo = Nothing
    End Sub

    Private Shared Function ToErrorType(value As Object) As Integer
      If value Is Nothing Then Return 0
      Return Convert.ToInt32(value)
    End Function

#End Region

  End Class

End Namespace
