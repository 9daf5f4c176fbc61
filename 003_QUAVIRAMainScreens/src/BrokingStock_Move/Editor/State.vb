' Read-only pair of mode flags, Add and Edit, built by BusinessLogic.GetState from CurrentStockID.
Namespace BrokingStock_Move.Editor
Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
        Me.Add = Add
        Me.Edit = Edit
    End Sub
End Structure
End Namespace
