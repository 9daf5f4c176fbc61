' Carries one read-only flag saying whether the list grid has no data.
Namespace ClientReceipt.List
Public Structure State

    ReadOnly Property HasNoGridData As Boolean

    Sub New(HasNoGridData As Boolean)
        Me.HasNoGridData = HasNoGridData
    End Sub

End Structure
End Namespace
