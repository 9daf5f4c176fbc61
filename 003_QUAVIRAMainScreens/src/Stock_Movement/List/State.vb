Namespace Stock_Movement.List
  ''' <summary>
  ''' Immutable: HasNoGridData can only be given through the constructor.
  ''' </summary>
  Public Structure State

    Public Sub New(ByVal HasNoGridData As Boolean)
      Me.HasNoGridData = HasNoGridData
    End Sub

    Public ReadOnly Property [HasNoGridData] As Boolean

  End Structure
End Namespace
