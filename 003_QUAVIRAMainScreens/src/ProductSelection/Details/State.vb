Namespace ProductSelection.Details
  ''' <summary>
  ''' Add (no product yet) or Edit, read-only once constructed.
  ''' </summary>
  Public Structure State

    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
      Me.Add = Add
      Me.Edit = Edit
    End Sub

    Public ReadOnly Property [Add] As Boolean
    Public ReadOnly Property [Edit] As Boolean

  End Structure
End Namespace
