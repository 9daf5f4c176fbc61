Namespace ClientReceipt_Balance.List
  ''' <summary>
  ''' Read-only snapshot of the screen's state, built by BusinessLogic.GetState.
  ''' </summary>
  Public Structure State

    Public ReadOnly Property HasNoGridData As Boolean

    Public Sub New(ByVal HasNoGridData As Boolean)
      _HasNoGridData = HasNoGridData
    End Sub

  End Structure
End Namespace
