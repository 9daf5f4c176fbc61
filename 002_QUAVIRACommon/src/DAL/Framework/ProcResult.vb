' Holds the outcome of one stored-procedure call or raw SQL command: what was run, its parameters,
' how long it took, and any error, sorted into an ErrorType. Callers fill ProcName plus
' Parameters, or CommandText. Once the run ends they call Finalise, passing the start ticks and
' whichever exception or message arose. Finalise classifies the error, measures elapsed time and
' writes either a failure or a success entry through GeneralHelpers.LogError. The derived
' properties then read that state: Success holds only while ErrorNumber is unset, and
' ErrorMessage, EventName and ParameterText build the texts shown to users and written to the log.
Imports System.Data.SqlClient
Imports System.Text
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Framework
    Public Class ProcResult

#Region " Variables "
        ''' <summary>
        ''' Raw message as set; the ErrorMessage property cleans it on every read, while
        ''' HasRowVersionValidation searches this uncleaned text.
        ''' </summary>
        Private _errorMessage As String
#End Region

#Region " Properties "
        Public Property ProcName As String
        ''' <summary>
        ''' Read only by EventName to name DAL-side failures, e.g. RootName "ActionFilter" with
        ''' ProcType SAVE gives "ActionFilter.Save".
        ''' </summary>
        Friend Property RootName As String
        Public Property CommandText As String
        Public Property Parameters As List(Of SqlParameter)
        Public Property ReturnValue As Integer?
        Public Property ErrorNumber As Integer?
        Public Property ErrorTypeID As ErrorType
        Public Property ErrorTypeName As String
        Public Property ExecutionTime As Integer?
        Public Property ProcType As ProcType
        ''' <summary>
        ''' Collects informational server text; HasInformation tests its length and
        ''' InformationString returns it cleaned.
        ''' </summary>
        Public Property Information As New StringBuilder("")
        ''' <summary>
        ''' When set, ParameterText returns Nothing, so neither the log entry nor
        ''' ExtendedErrorMessage shows the call's parameters.
        ''' </summary>
        Public Property IsHideParameterText As Boolean
#End Region

#Region " Public Methods "
        ''' <summary>
        ''' A null prefix falls back to the default, but an empty string is kept as given; with
        ''' ProcType SAVE and no prefixes the default is "The save could not be completed".
        ''' Validation errors show only the cleaned message, timeouts only the event name, and every
        ''' other case the event name followed by the message.
        ''' </summary>
        Public Function UserErrorMessage(Optional customErrorPrefix As String = Nothing, Optional customValidationPrefix As String = Nothing) As String
            Dim errorPrefix As String = customErrorPrefix
            If customErrorPrefix Is Nothing Then errorPrefix = $"The {ProcType.ToString.ToLower} could not be completed"
            Dim validationPrefix As String = customValidationPrefix
            If customValidationPrefix Is Nothing Then validationPrefix = errorPrefix
            If ErrorTypeID = ErrorType.SQLValidation Then
                Return $"{validationPrefix}:{vbNewLine}{vbNewLine}{ErrorMessage}"
            ElseIf ErrorTypeID = ErrorType.SQLTimeout Then
                Return $"{errorPrefix}:{vbNewLine}{vbNewLine}* '{EventName}' timed out"
            End If
            Return $"{errorPrefix}:{vbNewLine}{vbNewLine}* '{EventName}' failed to execute{vbNewLine}{vbNewLine}{ErrorMessage}"
        End Function

        ''' <summary>
        ''' The first non-null of sqlException, exception, errorMessage and isWebUIDRequired decides
        ''' the error, checked in that order. With none of them ErrorNumber keeps its value, so a
        ''' fresh result stays successful. Each call also writes a log entry, so it belongs once per
        ''' run.
        ''' </summary>
        Friend Sub Finalise(Optional webUserName As String = Nothing, Optional startTimer? As Long = Nothing, Optional errorMessage As String = Nothing, Optional exception As Exception = Nothing, Optional sqlException As SqlException = Nothing, Optional isWebUIDRequired As Boolean = False)
            If sqlException IsNot Nothing Then
                ' The server's messages, once each: Mono's SqlException.Message repeats them after its own text.
                Me.ErrorMessage = String.Join(vbNewLine, sqlException.Errors.Cast(Of SqlError).Select(Function(e) e.Message))
                ErrorNumber = sqlException.Number
                ' 50000 is the number SQL Server gives to user-raised errors, and a leading
                ' asterisk marks such an error as a validation message for the user; -2 is the
                ' SqlClient timeout number.
                If sqlException.Number = 50000 AndAlso sqlException.Message.StartsWith("*") Then
                    ErrorTypeID = ErrorType.SQLValidation
                    ErrorTypeName = "SQL Validation"
                ElseIf ErrorNumber = -2 Then
                    ErrorTypeID = ErrorType.SQLTimeout
                    ErrorTypeName = "SQL Timeout"
                Else
                    ErrorTypeID = ErrorType.SQLException
                    ErrorTypeName = "SQL Exception"
                End If
            ElseIf exception IsNot Nothing Then
                Me.ErrorMessage = exception.Message
                ' HResult gives a non-null ErrorNumber, which is what turns Success false for
                ' non-SQL exceptions.
                ErrorNumber = exception.HResult
                ErrorTypeName = "DAL Error"
                ErrorTypeID = ErrorType.DALError
            ElseIf errorMessage IsNot Nothing Then
                Me.ErrorMessage = errorMessage
                ' -1 only makes ErrorNumber non-null so that Success turns false; no server number
                ' exists for this case.
                ErrorNumber = -1
                ErrorTypeName = "DAL Validation"
                ErrorTypeID = ErrorType.DALValidation
            ElseIf isWebUIDRequired Then
                Me.ErrorMessage = "Access Denied"
                ErrorNumber = -1
                ErrorTypeName = "Missing WebUID"
                ErrorTypeID = ErrorType.MissingWebUID
            End If

            ' Start and end are DateTime ticks of 100 ns each, so 2,500,000 elapsed ticks become
            ' 250 ms.
            If startTimer.HasValue Then ExecutionTime = CInt(TimeSpan.FromTicks(DateTime.Now.Ticks - CLng(startTimer)).TotalMilliseconds)

            ' Don't try to log an error in the event that the error is within the saving of the error log.
            If ProcName = "usp_System_SaveErrorLog" Then
                Exit Sub
            End If

            ' A set ErrorNumber logs the failure. Otherwise a success entry is written only for
            ' stored-procedure calls (no CommandText), apart from the two procedures named below.
            If ErrorNumber IsNot Nothing Then
                GeneralHelpers.LogError(EventName, ErrorTypeID, Nothing, Me.ErrorMessage, Nothing, Nothing, ErrorNumber, Nothing, ExecutionTime, ParameterText, webUserName, Nothing, Nothing, Nothing)
            ElseIf CommandText Is Nothing AndAlso
                ProcName <> "usp_System_SaveDBWebCacheExpiry" AndAlso
                ProcName <> "usp_System_SaveEventLog_Notes" Then
                GeneralHelpers.LogError(ProcName, ErrorType.Success, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, ExecutionTime, ParameterText, webUserName, Nothing, Nothing, Nothing)
            End If
        End Sub

#End Region

#Region " Private methods "
        ''' <summary>
        ''' Strips two stock SQL Server notices, then, for SQL exceptions, doubles line breaks so
        ''' each server message stands apart. It then trims leading and trailing breaks and
        ''' collapses runs of three or more breaks to two; e.g. "A", four breaks, "B" ends as "A",
        ''' two breaks, "B". Null passes through unchanged.
        ''' </summary>
        Private Function CleanErrorMessage(message As String) As String
            If message IsNot Nothing Then
                message = message.Replace("Warning: Null value is eliminated by an aggregate or other SET operation.", "")
                message = message.Replace("The statement has been terminated.", "")
                If ErrorTypeID = ErrorType.SQLException Then message = message.Replace(vbNewLine, vbNewLine & vbNewLine)
                Do While message.StartsWith(vbNewLine)
                    message = GeneralHelpers.TrimAfter(message, vbNewLine)
                Loop
                Do While message.EndsWith(vbNewLine)
                    message = GeneralHelpers.TrimBeforeLast(message, vbNewLine)
                Loop
                Do While message.Contains(vbNewLine & vbNewLine & vbNewLine)
                    message = message.Replace(vbNewLine & vbNewLine & vbNewLine, vbNewLine & vbNewLine)
                Loop
            End If
            Return message
        End Function

        ''' <summary>
        ''' StringBuilder.Replace works in place, so these removals change Information itself on
        ''' each read before blank-line runs are collapsed as in CleanErrorMessage.
        ''' </summary>
        Private Function CleanInformation(messageBuilder As StringBuilder) As String
            If messageBuilder Is Nothing Then Return Nothing
            messageBuilder = messageBuilder.Replace("Warning: Null value is eliminated by an aggregate or other SET operation.", "")
            messageBuilder = messageBuilder.Replace("The statement has been terminated.", "")
            Dim message As String = messageBuilder.ToString
            Do While message.Contains(vbNewLine & vbNewLine & vbNewLine)
                message = message.Replace(vbNewLine & vbNewLine & vbNewLine, vbNewLine & vbNewLine)
            Loop
            Return message
        End Function
#End Region

#Region " Derived Properties "
        ''' <summary>
        ''' Hiding wins over everything else; a raw SQL command is shown as its own text, and a
        ''' procedure call is formatted by ParameterHelper from ProcName and Parameters.
        ''' </summary>
        Public ReadOnly Property ParameterText As String
            Get
                If IsHideParameterText Then
                    Return Nothing
                ElseIf CommandText Is Nothing Then
                    Return ParameterHelper.ParameterText(ProcName, Parameters)
                End If
                Return CommandText
            End Get
        End Property


        ''' <summary>
        ''' When IsHideParameterText is set, ParameterText is Nothing and interpolates as empty,
        ''' leaving the message ending in "SQL: ".
        ''' </summary>
        Public ReadOnly Property ExtendedErrorMessage As String
            Get
                Return $"Failed to execute '{EventName}'{vbNewLine}{vbNewLine}{ErrorTypeName}: {ErrorMessage}{vbNewLine}{vbNewLine}SQL: {ParameterText}"
            End Get
        End Property

        Public Property ErrorMessage As String
            Get
                Return CleanErrorMessage(_errorMessage?.ToString)
            End Get
            Set
                _errorMessage = Value
            End Set
        End Property

        ''' <summary>
        ''' True for success and for every error type except the two validation kinds.
        ''' </summary>
        Public ReadOnly Property IsNotValidation As Boolean
            Get
                Return ErrorTypeID <> ErrorType.SQLValidation AndAlso ErrorTypeID <> ErrorType.DALValidation
            End Get
        End Property

        Public ReadOnly Property IsProcedureNotFound As Boolean
            Get
                ' 2812 is SQL Server's could-not-find-stored-procedure number; an unset
                ' ErrorNumber makes Equals return False.
                Return (ErrorNumber.Equals(2812))
            End Get
        End Property

        Public ReadOnly Property HasRowVersionValidation As Boolean
            Get
                If _errorMessage Is Nothing Then Return False
                ' Looks for a fixed phrase in the raw message, so the wording raised by the
                ' database must match it exactly.
                Return _errorMessage.Contains("This record has been updated by another user")
            End Get
        End Property

        Public ReadOnly Property HasInformation As Boolean
            Get
                Return Information.Length > 0
            End Get
        End Property

        Public ReadOnly Property InformationString As String
            Get
                Return CleanInformation(Information)
            End Get
        End Property

        Public ReadOnly Property Success As Boolean
            Get
                ' Inside this class only Finalise's error branches set ErrorNumber, so a result
                ' counts as successful until one of them runs.
                Return (ErrorNumber Is Nothing)
            End Get
        End Property

        Public ReadOnly Property EventName As String
            Get
                ' DAL-side failures are named after module and action, e.g.
                ' "ActionPriority.Delete", and a ProcType outside the three listed leaves a
                ' trailing dot. Raw commands all share one name, and everything else uses
                ' ProcName.
                If ErrorTypeID = ErrorType.DALError OrElse ErrorTypeID = ErrorType.DALValidation Then
                    Dim module_proc_type As String = Nothing
                    If ProcType = ProcType.SAVE Then
                        module_proc_type = "Save"
                    ElseIf ProcType = ProcType.DELETE Then
                        module_proc_type = "Delete"
                    ElseIf ProcType = ProcType.PROCESS Then
                        module_proc_type = "Execute"
                    End If
                    Return $"{RootName}.{module_proc_type}"
                ElseIf CommandText IsNot Nothing Then
                    Return "SQL Command"
                End If
                Return ProcName
            End Get
        End Property
#End Region

    End Class
End Namespace
