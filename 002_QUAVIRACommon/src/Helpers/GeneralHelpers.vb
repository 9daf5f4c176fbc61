Imports System.Drawing
Imports QUAVIRA.Common.DAL.Constants.Enums

Namespace Helpers

''' <summary>
''' Small shared helpers for the data layer and its callers: error logging, DataTable look-ups
''' that tolerate Nothing, and text trimming.
''' </summary>
Public Module GeneralHelpers

    Public ReadOnly Property NewLine As String = vbNewLine
    Public ReadOnly Property DoubleNewLine As String = vbNewLine & vbNewLine

#Region "Error Log"
    ''' <summary>
    ''' Writes one row to the error log through usp_System_SaveErrorLog. Calls that succeeded
    ''' (Success, NonSuccessCode) write nothing. A failure to write the log is swallowed, since the
    ''' caller is usually already reporting an error of its own.
    ''' </summary>
    Public Sub LogError(eventName As String, errorTypeID As Integer,
                        Optional userErrorMessage As String = Nothing,
                        Optional errorMessage As String = Nothing,
                        Optional debugInfo As String = Nothing,
                        Optional exception As Exception = Nothing,
                        Optional errorNo As Integer? = Nothing,
                        Optional rowCount As Integer? = Nothing,
                        Optional executionTime As Integer? = Nothing,
                        Optional parameterText As String = Nothing,
                        Optional webUserName As String = Nothing,
                        Optional userName As String = Nothing,
                        Optional machineName As String = Nothing,
                        Optional feedback As String = Nothing)

        If errorTypeID = ErrorType.Success OrElse errorTypeID = ErrorType.NonSuccessCode Then Return
        If RENNONOR.DataLayer Is Nothing Then Return

        Dim text As New System.Text.StringBuilder
        If userErrorMessage IsNot Nothing Then text.AppendLine(userErrorMessage)
        If errorMessage IsNot Nothing Then text.AppendLine(errorMessage)
        If debugInfo IsNot Nothing Then text.AppendLine(debugInfo)
        If exception IsNot Nothing Then text.AppendLine(exception.ToString)
        If rowCount.HasValue Then text.AppendLine($"Row Count: {rowCount}")
        If userName IsNot Nothing Then text.AppendLine($"User Name: {userName}")
        If machineName IsNot Nothing Then text.AppendLine($"Machine Name: {machineName}")
        If feedback IsNot Nothing Then text.AppendLine($"Feedback: {feedback}")

        Try
            RENNONOR.DataLayer.ErrorLog.Save(Nothing, If(errorNo, exception?.HResult), text.ToString.TrimEnd, errorTypeID, eventName, executionTime, parameterText, webUserName)
        Catch
            ' The log itself is best effort.
        End Try

    End Sub
#End Region

#Region "DataTable"
    Public Function IsEmpty(data As DataTable) As Boolean
        Return data Is Nothing OrElse data.Rows.Count = 0
    End Function

    Public Function IsNotEmpty(data As DataTable) As Boolean
        Return Not IsEmpty(data)
    End Function

    Public Function IsSingleRow(data As DataTable) As Boolean
        Return data IsNot Nothing AndAlso data.Rows.Count = 1
    End Function

    ''' <summary>
    ''' The row at index, or Nothing when the table is Nothing or too short.
    ''' </summary>
    Public Function SafeRows(data As DataTable, index As Integer) As DataRow
        If data Is Nothing OrElse index < 0 OrElse index >= data.Rows.Count Then Return Nothing
        Return data.Rows(index)
    End Function

    ''' <summary>
    ''' The rows whose field equals value (Nothing matches DBNull), as a new table with the same
    ''' columns. Nothing in gives Nothing out.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Public Function Filter(data As DataTable, fieldName As String, value As Object) As DataTable
        If data Is Nothing Then Return Nothing
        Dim result As DataTable = data.Clone
        For Each row As DataRow In data.Rows
            If ExactMatch(If(row.IsNull(fieldName), Nothing, row(fieldName)), value) Then result.ImportRow(row)
        Next
        Return result
    End Function

    Public Function DistinctValues(Of T)(data As DataTable, fieldName As String) As List(Of T)
        If data Is Nothing Then Return New List(Of T)
        Return data.AsEnumerable.Select(Function(row) row.Field(Of T)(fieldName)).Distinct.ToList
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function Sum(Of T)(data As DataTable, fieldName As String) As T
        Dim total As Decimal = 0
        For Each value In NumericValues(data, fieldName)
            total += value
        Next
        Return ToType(Of T)(total)
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function Max(Of T)(data As DataTable, fieldName As String) As T
        Dim values = NumericValues(data, fieldName)
        If values.Count = 0 Then Return Nothing
        Return ToType(Of T)(values.Max)
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function Min(Of T)(data As DataTable, fieldName As String) As T
        Dim values = NumericValues(data, fieldName)
        If values.Count = 0 Then Return Nothing
        Return ToType(Of T)(values.Min)
    End Function

    Private Function NumericValues(data As DataTable, fieldName As String) As List(Of Decimal)
        Dim values As New List(Of Decimal)
        If data Is Nothing Then Return values
        For Each row As DataRow In data.Rows
            If Not row.IsNull(fieldName) Then values.Add(Convert.ToDecimal(row(fieldName)))
        Next
        Return values
    End Function

    Private Function ToType(Of T)(value As Decimal) As T
        Dim target As Type = If(Nullable.GetUnderlyingType(GetType(T)), GetType(T))
        Return CType(Convert.ChangeType(value, target), T)
    End Function
#End Region

#Region "Values"
    ''' <summary>
    ''' True when both are Nothing, or both hold equal values.
    ''' </summary>
    Public Function ExactMatch(value1 As Object, value2 As Object) As Boolean
        Return Object.Equals(value1, value2)
    End Function

    ' The same test called on a value (cachedValue.ExactMatch(value)).
    <Runtime.CompilerServices.Extension()>
    Public Function ExactMatch(Of T As Structure)(value1 As T?, value2 As T?) As Boolean
        Return Object.Equals(value1, value2)
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function ExactMatch(value1 As Boolean, value2 As Boolean) As Boolean
        Return value1 = value2
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function ExactMatch(value1 As String, value2 As String) As Boolean
        Return Object.Equals(value1, value2)
    End Function

    Public Function Coalesce(ParamArray values() As Object) As Object
        Return values.FirstOrDefault(Function(value) value IsNot Nothing)
    End Function

    Public Function BoolCount(ParamArray values() As Boolean) As Integer
        Return values.Count(Function(value) value)
    End Function

    Public Function GreaterThan(value As Decimal?, compareTo As Decimal) As Boolean
        Return value.HasValue AndAlso value.Value > compareTo
    End Function

    ''' <summary>
    ''' An ARGB colour from its integer form; Nothing gives Color.Empty.
    ''' </summary>
    Public Function ConvertIntToColor(value As Integer?) As Color
        If Not value.HasValue Then Return Color.Empty
        Return Color.FromArgb(value.Value)
    End Function
#End Region

#Region "Text"
    ''' <summary>
    ''' The screen a source file belongs to: the name of the folder that holds it.
    ''' </summary>
    Public Function GetScreenNameFromFilePath(filePath As String) As String
        If filePath Is Nothing Then Return Nothing
        Dim parts As String() = filePath.Split("/"c, "\"c)
        Return If(parts.Length > 1, parts(parts.Length - 2), filePath)
    End Function

    Public Function Space(count As Integer) As String
        Return New String(" "c, count)
    End Function

    ''' <summary>
    ''' The text after the first marker (the marker dropped), or the whole text when it is absent.
    ''' </summary>
    Public Function TrimAfter(text As String, marker As String) As String
        If text Is Nothing Then Return Nothing
        Dim index As Integer = text.IndexOf(marker)
        Return If(index < 0, text, text.Substring(index + marker.Length))
    End Function

    ''' <summary>
    ''' The text before the first marker, or the whole text when it is absent.
    ''' </summary>
    Public Function TrimBeforeFirst(text As String, marker As String) As String
        If text Is Nothing Then Return Nothing
        Dim index As Integer = text.IndexOf(marker)
        Return If(index < 0, text, text.Substring(0, index))
    End Function

    ''' <summary>
    ''' The text before the last marker, or the whole text when it is absent.
    ''' </summary>
    Public Function TrimBeforeLast(text As String, marker As String) As String
        If text Is Nothing Then Return Nothing
        Dim index As Integer = text.LastIndexOf(marker)
        Return If(index < 0, text, text.Substring(0, index))
    End Function

    ''' <summary>
    ''' The text without one trailing marker.
    ''' </summary>
    Public Function TrimIfLast(text As String, marker As String) As String
        If text Is Nothing OrElse Not text.EndsWith(marker) Then Return text
        Return text.Substring(0, text.Length - marker.Length)
    End Function
#End Region

End Module

''' <summary>
''' Fixed texts of user messages.
''' </summary>
Public Module UiMessages
    Public ReadOnly Property AnErrorOccurredWhile As String = Global.QUAVIRA.Common.Constants.AN_ERROR_OCCURRED_WHILE
End Module

''' <summary>
''' The scheduled-job definitions that screens queue for immediate execution.
''' </summary>
Public Enum DBScheduleType
    WooCommerceFullSync = DBScheduleJobDef.CustomWooCommerceExportFullSync
    WooCommerceFullSyncPreview = DBScheduleJobDef.CustomWooCommerceExportFullSyncPreview
End Enum

''' <summary>
''' Config.DATABASEID of each database the program runs against.
''' </summary>
Public Enum DatabaseType
    Live = DBDatabase.WW_jhzx0qn7ud_WW
End Enum

End Namespace
