' Pairs the Add and Edit flags that GetState sets from whether a ClientStatementID exists.
Namespace ClientStatement.Editor
  Public Structure State

#Region "Public Members"
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
#End Region

    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
      _Add = Add
      _Edit = Edit
    End Sub

  End Structure
End Namespace
