' Declares a read-only shape for an operation's outcome: success and error flags, two message
' texts, and flags for particular data error kinds. The interface ties no flag to another, so
' implementers decide how they relate.
Namespace Structures

    Public Interface ICustomMethodResult

        ReadOnly Property Message As String
        ReadOnly Property UserMessage As String
        ReadOnly Property Success As Boolean
        ReadOnly Property HasError As Boolean
        ReadOnly Property HasMessage As Boolean
        ReadOnly Property IsSingleRowDataError As Boolean
        ReadOnly Property IsEmptyDataError As Boolean
        ReadOnly Property IsScreenDataException As Boolean

    End Interface

End Namespace
