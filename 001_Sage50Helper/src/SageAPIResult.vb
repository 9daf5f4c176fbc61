''' <summary>
''' Carries the outcome of one call to the accounting service: an error text, an optional integer
''' return value, a summary of a posted transaction, a data table and a key. IsCriticalError is true
''' only when the error text is neither Nothing nor empty, so callers test it before reading the
''' rest. The constructor fills the first three, leaving Data and Key at Nothing.
''' </summary>
Public Structure SageAPIResult
    Public Property CriticalErrorMessage As String
    Public Property SuccessfulTransaction As Transaction
    Public Property ReturnValue As Nullable(Of Integer)
    Public Property Data As DataTable
    Public Property Key As String

    Public ReadOnly Property IsCriticalError() As Boolean
        Get
            Return Not String.IsNullOrEmpty(CriticalErrorMessage)
        End Get
    End Property

    Public Structure Transaction
        Public Property AccountRef As String
        Public Property Details As String
        Public Property FirstSplit As Nullable(Of Integer)
        Public Property InternalRef As String
        Public Property InvRef As String
        Public Property RecordNumber As Nullable(Of Integer)
        Public Property [Type] As Nullable(Of Integer)
    End Structure

    Public Sub New(Optional ByVal criticalErrorMessage As String = Nothing, Optional ByVal returnResult As Nullable(Of Integer) = Nothing, Optional ByVal successfulTransaction As Transaction = Nothing)
        If (criticalErrorMessage IsNot Nothing) Then
            Me.CriticalErrorMessage = criticalErrorMessage
        End If
        Me.ReturnValue = returnResult
        Me.SuccessfulTransaction = successfulTransaction
    End Sub

End Structure
