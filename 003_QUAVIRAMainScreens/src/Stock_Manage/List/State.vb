Namespace Stock_Manage.List
  Public Structure State

    ''' <summary>
    ''' HasNoGridData is fixed at construction; a default State has it False.
    ''' </summary>
    Public Sub New(ByVal IsEmpty As Boolean)
      Me.HasNoGridData = IsEmpty
    End Sub

    Public ReadOnly Property [HasNoGridData] As Boolean

  End Structure
End Namespace
