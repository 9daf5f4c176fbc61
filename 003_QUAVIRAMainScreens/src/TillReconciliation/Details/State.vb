' Holds the add and edit flags and whether a confirmed-by UID exists as read-only values, which
' are set only through the constructor.
Option Explicit On
Option Strict On

Namespace TillReconciliation.Details

  Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

    Public ReadOnly Property HasConfirmedByUID As Boolean

    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasConfirmedByUID As Boolean)

      Me.Add = Add
      Me.Edit = Edit
      Me.HasConfirmedByUID = HasConfirmedByUID

    End Sub

  End Structure

End Namespace
