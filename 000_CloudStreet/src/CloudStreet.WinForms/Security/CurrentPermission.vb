Namespace CloudStreet.WinForms.Security

  ''' <summary>
  ''' The current permission of a control: its level, and the name the screen set at that level (the last of
  ''' the Runtime, Dependency, State, Modal and SuperFilterLock layers that holds the limiting level), if any.
  ''' Compared with a name it is equal when the level matches and the name is the one the screen set. A name
  ''' of another level never matches. The level alone decides where no screen layer names the level (only the
  ''' user's grant or the default), where the screen set the level's own name (Enabled, ReadOnly ...), and
  ''' for a compared spelling other than the levels' own that the screen never set on this control.
  ''' </summary>
  Public Structure CurrentPermission

    Friend ReadOnly Level As PermissionType
    Friend ReadOnly Name As PermissionType
    Friend ReadOnly HasName As Boolean
    Private ReadOnly _setNames As HashSet(Of PermissionType)

    Friend Sub New(level As PermissionType, name As PermissionType, hasName As Boolean, setNames As HashSet(Of PermissionType))
      Me.Level = level
      Me.Name = name
      Me.HasName = hasName
      _setNames = setNames
    End Sub

    Public Shared Operator =(current As CurrentPermission, name As PermissionType) As Boolean
      If ControlPermissions.Level(name) <> current.Level Then Return False
      If Not current.HasName OrElse current.Name = name OrElse current.Name <= PermissionType.Enabled Then Return True
      Return Not (name <= PermissionType.Enabled OrElse current._setNames.Contains(name))
    End Operator

    Public Shared Operator <>(current As CurrentPermission, name As PermissionType) As Boolean
      Return Not current = name
    End Operator

    ''' <summary>The name the screen set, or the level where no screen layer names it.</summary>
    Public Shared Widening Operator CType(current As CurrentPermission) As PermissionType
      Return If(current.HasName, current.Name, current.Level)
    End Operator

  End Structure

End Namespace
