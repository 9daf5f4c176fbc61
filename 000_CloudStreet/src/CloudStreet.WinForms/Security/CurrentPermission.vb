Namespace CloudStreet.WinForms.Security

  ''' <summary>
  ''' The current permission of a control: its level, and for a button or a grid the name its screen set at that level
  ''' (see ControlPermissions.CurrentPermissionType). Compared with a name it is equal when the level matches and, where
  ''' the screen set a name of its own at that level, the name is that one: a Save guard that asks for the name its
  ''' screen sets while the input is valid stops while the screen has set another. A name of another level never
  ''' matches; where no name is known, or a button's screen set the level's own name (Enabled, ReadOnly ...), the level
  ''' decides. A grid is its name or its level's own name (a grid list counts a Mandatory grid as valid, not an
  ''' Enabled one).
  ''' </summary>
  Public Structure CurrentPermission

    Friend ReadOnly Level As PermissionType
    Friend ReadOnly Name As PermissionType
    Private ReadOnly _isNameOnly As Boolean

    Friend Sub New(level As PermissionType, name As PermissionType, isNameOnly As Boolean)
      Me.Level = level
      Me.Name = name
      _isNameOnly = isNameOnly
    End Sub

    Public Shared Operator =(current As CurrentPermission, name As PermissionType) As Boolean
      If ControlPermissions.Level(name) <> current.Level Then Return False
      Return current.Name = name OrElse (current.Name <= PermissionType.Enabled AndAlso Not current._isNameOnly)
    End Operator

    Public Shared Operator <>(current As CurrentPermission, name As PermissionType) As Boolean
      Return Not current = name
    End Operator

    ''' <summary>The name the screen set, or the level where no name is known.</summary>
    Public Shared Widening Operator CType(current As CurrentPermission) As PermissionType
      Return current.Name
    End Operator

  End Structure

End Namespace
