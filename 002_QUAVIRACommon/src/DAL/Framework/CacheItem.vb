' Holds the outcome of one database call: the returned table, the call details used for logging
' and messages, the cache expiry and any error. The data-access code fills ProcName or
' SelectCommand, Parameters and MasterData, then calls Finalise. Finalise sorts an exception or
' message into an error type, clears the data, expires the item and writes a log entry. Callers
' then read Success, Data, the row-count checks or GetSingleValue, and pick one of the message
' builders to show. RowCount, IsEmpty and IsSingleRow all read MasterData, so after a failure the
' item reads as empty.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace DAL.Framework

    Public Class CacheItem
        ''' <summary>
        ''' Set only by Finalise; while it is Nothing the call counts as successful (see Success),
        ''' and every error branch of Finalise gives it a value.
        ''' </summary>
        Private Property ErrorNumber As Integer?
        Private Property ErrorType As ErrorType
        Private Property ErrorTypeName As String
        Private Property ExecutionTime As Integer?
        Private Property ErrorMessage As String

        '============================================================================================================================================
        ' DB Call Details
        '============================================================================================================================================

        Friend Property ProcName As String
        Friend Property RootName As String
        Friend Property RootDisplayName As String
        Friend Property SelectCommand As String
        Friend Property Parameters As List(Of SqlParameter)
        Friend Property QueryTimeout As Integer

        Friend Property MasterData As DataTable

        Public Property IsMaxRows As Boolean
        Public Property MaxRows As Integer?
        Public Property CacheItemID As Long
        Public Property ExpiryDateTime As DateTime

        ''' <summary>
        ''' Names the failing step for messages and logs: DAL-side errors report
        ''' '&lt;RootName&gt;.Get', ad hoc SQL reports a fixed label, and anything else reports the
        ''' procedure name.
        ''' </summary>
        Private ReadOnly Property EventName As String
            Get

                Dim result As String
                If ErrorType = ErrorType.DALError OrElse
                    ErrorType = ErrorType.DALValidation Then
                    result = $"{RootName}.Get"
                ElseIf SelectCommand IsNot Nothing Then
                    result = "Execute SQL Select"
                Else
                    result = ProcName
                End If
                Return result

            End Get
        End Property

        ''' <summary>
        ''' Text logged and attached to errors to show what was run: the raw SQL for a select
        ''' command, otherwise the procedure name with its parameters as formatted by
        ''' ParameterHelper.
        ''' </summary>
        Public ReadOnly Property ParameterText As String
            Get

                Dim result As String
                If SelectCommand IsNot Nothing Then
                    result = SelectCommand
                Else
                    result = ParameterHelper.ParameterText(ProcName, Parameters)
                End If
                Return result

            End Get
        End Property

        Public ReadOnly Property ExtendedErrorMessage As String
            Get

                Return $"{ UiMessages.AnErrorOccurredWhile } executing '{ EventName }':{ vbCrLf }{ vbCrLf }{ ErrorTypeName }: { ErrorMessage }"

            End Get
        End Property

        ''' <summary>
        ''' A timeout names the procedure, and a server 'Could not find stored procedure' message
        ''' returns a standalone line with no prefix. Anything else gives the prefix, the event name
        ''' and the raw error text. Without a custom prefix the default 'getting data' prefix is
        ''' used.
        ''' </summary>
        Public Function UserErrorMessage(Optional ByVal customErrorPrefix As String = Nothing) As String

            Dim errorPrefix As String = If(customErrorPrefix, $"{ UiMessages.AnErrorOccurredWhile } getting data")
            If ErrorType = ErrorType.SQLTimeout Then
                Return $"{ errorPrefix }:{ vbCrLf }{ vbCrLf }* '{ ProcName }' timed out"
            ElseIf ErrorMessage.StartsWith("Could not find stored procedure") Then
                Return $"Stored procedure '{ ProcName }' could not be found"
            Else
                Return $"{ errorPrefix }:{ vbCrLf }{ vbCrLf }* '{ EventName }' failed to execute{ vbCrLf }{ vbCrLf }{ ErrorMessage }"
            End If

        End Function

        ''' <summary>
        ''' Written for after the single-row check has failed: zero rows, or no table at all, is
        ''' reported as no data, and every other count as multiple records.
        ''' </summary>
        Public ReadOnly Property SingleRowDataErrorMessage As String
            Get

                If IsEmpty Then
                    Return $"A data error occurred while getting a single '{ RootDisplayName }' record:{ vbCrLf }{ vbCrLf }* { ProcName } did not return any data"
                Else
                    Return $"A data error occurred while getting a single '{ RootDisplayName }' record:{ vbCrLf }{ vbCrLf }* { ProcName } returned multiple records"
                End If

            End Get
        End Property

        Public Function SingleRowUserDataErrorMessage(Optional ByVal customErrorPrefix As String = Nothing) As String

            ' The not-found case ignores customErrorPrefix and suggests the record was deleted by
            ' someone else; only the multiple-records case uses the prefix.
            If IsEmpty Then
                Return $"The expected '{ RootDisplayName }' record could not be found. It may have been deleted by another user."
            Else
                Dim errorPrefix As String = If(customErrorPrefix, $"A data error occurred while getting a single '{ RootDisplayName }' record")
                Return $"{ errorPrefix }:{ vbCrLf }{ vbCrLf }* { ProcName } returned multiple records"
            End If

        End Function

        Public ReadOnly Property EmptyDataErrorMessage As String
            Get

                Return $"A data error occurred while getting '{ RootDisplayName }' record(s):{ vbCrLf }{ vbCrLf }* { ProcName } did not return any data"

            End Get
        End Property

        Public Function EmptyUserDataErrorMessage(Optional ByVal customErrorPrefix As String = Nothing) As String

            Dim result = ""
            ' With prefix 'Load failed' the result is 'Load failed:', two line breaks, then '* No
            ' ... could be found'; without a prefix it is the bare sentence.
            If customErrorPrefix IsNot Nothing Then result += $"{ customErrorPrefix }:{ vbCrLf }{ vbCrLf }* "
            result += $"No '{ RootDisplayName }' record(s) could be found"

            Return result

        End Function


        Public ReadOnly Property Data As DataTable
            Get

                ' Returns a copy so callers can change the table without altering MasterData;
                ' Nothing when there is no table.
                Return MasterData?.Copy()

            End Get
        End Property

        Public ReadOnly Property Success As Boolean
            Get

                Return Not ErrorNumber.HasValue

            End Get
        End Property

        Public ReadOnly Property IsProcedureNotFound As Boolean
            Get

                ' 2812 is the SQL Server error number for a missing stored procedure; false when
                ' no error was recorded.
                Return Me.ErrorNumber.Equals(2812)

            End Get
        End Property

        Public ReadOnly Property RowCount As Integer?
            Get
                Dim rowCountValue As Integer?
                ' Never returns Nothing: a missing table counts as zero rows, so a failed call
                ' reads as empty.
                If (MasterData IsNot Nothing) AndAlso (MasterData.Rows IsNot Nothing) Then
                    rowCountValue = MasterData.Rows.Count
                Else
                    rowCountValue = 0
                End If

                Return rowCountValue

            End Get
        End Property

        Public ReadOnly Property IsSingleRow As Boolean
            Get

                Return Me.RowCount.Equals(1)

            End Get
        End Property

        Public ReadOnly Property IsEmpty As Boolean
            Get

                Return Me.RowCount.Equals(0)

            End Get
        End Property

        '============================================================================================================================================
        ' IIS Cache Details
        '============================================================================================================================================

        Private _cacheExpiryMins As Integer? = Nothing

        ''' <summary>
        ''' The setter stamps ExpiryDateTime from the current clock, e.g. 30 set at 10:00 gives
        ''' 10:30; Finalise sets 0 on errors so a failed result is already expired.
        ''' </summary>
        Public Property CacheExpiryMins As Integer?
            Get

                Return _cacheExpiryMins

            End Get
            Set(ByVal value As Integer?)

                ' Any value, including 0, sets ExpiryDateTime to now plus that many minutes.
                ' Nothing leaves ExpiryDateTime unchanged.
                If value.HasValue Then
                    ExpiryDateTime = Date.Now.AddMinutes(value.Value)
                End If
                _cacheExpiryMins = value

            End Set
        End Property

        '============================================================================================================================================

        Public Sub New()
            ' marshalling

        End Sub

        Public Sub New(ByVal data As DataTable)

            Me.MasterData = data

        End Sub

        ''' <summary>
        ''' Goes through the CacheExpiryMins property so ExpiryDateTime is stamped at construction;
        ''' passing Nothing leaves ExpiryDateTime at its default.
        ''' </summary>
        Public Sub New(ByVal data As DataTable, ByVal id As Long, cacheExpiryMins As Integer?)

            Me.MasterData = data
            Me.CacheItemID = id
            Me.CacheExpiryMins = cacheExpiryMins

        End Sub

        '============================================================================================================================================

        Public Function GetSingleValue(Of T)(ByVal fieldName As String, Optional ByVal isValidateSingleRow As Boolean = True) As T

            Try

                ' Checks run in order: failed call first, then row count. With isValidateSingleRow
                ' False only the first row is read, and an empty table yields the default of T.
                If Not Me.Success Then Throw New ScreenDataException(Me, False, False)
                If isValidateSingleRow AndAlso Not Me.IsSingleRow Then Throw New ScreenDataException(Me, True, False)
                If Not isValidateSingleRow AndAlso Me.MasterData.Rows.Count = 0 Then Return Nothing

                ' Field(Of T) throws for a missing column or a type mismatch, including DBNull
                ' read into a non-nullable value type; those land in the general catch below.
                Return Me.MasterData.Rows(0).Field(Of T)(fieldName)

            Catch ex As ScreenDataException
                Throw ex
            Catch ex As Exception
                ' Any other failure is wrapped with the field name and ParameterText so the
                ' message shows which call and column failed.
                Throw New ScreenDataException($"{ UiMessages.AnErrorOccurredWhile } getting the value of '{ fieldName }':{ vbCrLf }{ vbCrLf }{ ex.Message }", False, False, ex, Me.ParameterText)
            End Try

        End Function

        '============================================================================================================================================

        Friend Sub Finalise(Optional ByVal webUserName As String = Nothing, Optional ByVal startTimer As Long? = Nothing, Optional ByVal errorMessage As String = Nothing, Optional ByVal exception As Exception = Nothing, Optional ByVal sqlException As SqlException = Nothing, Optional ByVal isWebUIDRequired As Boolean = False)

            ' At most one error branch runs, in priority order: SQL exception, other exception,
            ' validation message, then missing web UID. Each branch records an error number,
            ' clears MasterData and sets CacheExpiryMins to 0 so the result expires at once.
            If sqlException IsNot Nothing Then

                ' The server's messages, once each: Mono's SqlException.Message repeats them after its own text.
                Me.ErrorMessage = String.Join(vbNewLine, sqlException.Errors.Cast(Of SqlError).Select(Function(e) e.Message))
                Me.ErrorNumber = sqlException.Number
                Me.CacheExpiryMins = 0
                Me.MasterData = Nothing
                ' SQL Server uses number 50000 for messages raised with a text rather than an
                ' error id; a leading '*' marks such a message as validation. The test reads
                ' sqlException.Message, not the joined ErrorMessage.
                If sqlException.Number = 50000 AndAlso
                    sqlException.Message.StartsWith("*") Then
                    Me.ErrorType = ErrorType.SQLValidation
                    Me.ErrorTypeName = "SQL Validation"
                ElseIf Me.ErrorNumber = -2 Then ' timeout
                    Me.ErrorType = ErrorType.SQLTimeout
                    Me.ErrorTypeName = "SQL Timeout"
                Else
                    Me.ErrorType = ErrorType.SQLException
                    Me.ErrorTypeName = "SQL Exception"
                End If

            ElseIf exception IsNot Nothing Then

                Me.ErrorMessage = exception.Message
                ' The exception's HResult becomes the error number, which turns Success false.
                Me.ErrorNumber = exception.HResult
                Me.CacheExpiryMins = 0
                Me.MasterData = Nothing
                Me.ErrorTypeName = "DAL Error"
                Me.ErrorType = ErrorType.DALError

            ElseIf errorMessage IsNot Nothing Then

                Me.ErrorMessage = errorMessage
                ' -1 marks an error raised in this layer rather than by the server.
                Me.ErrorNumber = -1
                Me.CacheExpiryMins = 0
                Me.MasterData = Nothing
                Me.ErrorTypeName = "DAL Validation"
                Me.ErrorType = ErrorType.DALValidation

            ElseIf isWebUIDRequired Then

                Me.ErrorMessage = "Access Denied"
                Me.ErrorNumber = -1
                Me.CacheExpiryMins = 0
                Me.MasterData = Nothing
                Me.ErrorTypeName = "Missing WebUID"
                Me.ErrorType = ErrorType.MissingWebUID

            End If

            If startTimer.HasValue Then

                ' startTimer is a tick count taken from DateTime.Now; e.g. 25,000,000 elapsed
                ' ticks give 2,500 ms.
                Me.ExecutionTime = CInt(TimeSpan.FromTicks(DateTime.Now.Ticks - CLng(startTimer)).TotalMilliseconds)

            End If

            If Me.ErrorNumber.HasValue Then

                ' Errors from this one procedure return here without any log entry.
                If Me.ProcName = "usp_System_GetErrorType" Then Return

                GeneralHelpers.LogError(Me.EventName, Me.ErrorType, Nothing, Me.ErrorMessage, Nothing, Nothing, Me.ErrorNumber, Nothing, Me.ExecutionTime, Me.ParameterText, webUserName, Nothing, Nothing, Nothing)

            ElseIf SelectCommand Is Nothing AndAlso Me.ProcName <> "usp_Permissions_GetDBUser_ForcedLogOut" Then

                ' Successful stored-procedure calls are logged too, under NonSuccessCode, with row
                ' count and timing; ad hoc SQL and the forced-logout procedure are skipped.
                GeneralHelpers.LogError(Me.ProcName, ErrorType.NonSuccessCode, Nothing, Nothing, Nothing, Nothing, Nothing, Me.RowCount, Me.ExecutionTime, Me.ParameterText, webUserName, Nothing, Nothing, Nothing)

            End If

        End Sub

    End Class

End Namespace
