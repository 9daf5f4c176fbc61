Namespace VoucherNo.List
  ''' <summary>
  ''' Grid data snapshot, read-only once constructed.
  ''' </summary>
  Public Structure State

    Public Sub New(ByVal HasNoGridData As Boolean)

      Me.HasNoGridData = HasNoGridData
    End Sub

    Public ReadOnly Property [HasNoGridData] As Boolean

  End Structure
End Namespace
