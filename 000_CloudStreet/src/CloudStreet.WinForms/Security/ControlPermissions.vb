Namespace CloudStreet.WinForms.Security

  ''' <summary>
  ''' The permission of one control (or tab, grid column, menu). The user's grant for SecurityGroup is
  ''' resolved through the design permission, which says how the control shows when the grant limits it
  ''' (a read-only grant on a control designed Hidden hides it; a full grant leaves it as designed for
  ''' use). The current permission is the most limiting of that and the Runtime, Dependency, State, Modal
  ''' and SuperFilterLock layers; a layer that is NotSet limits nothing. ApplyPermissionType pushes the
  ''' current permission onto the owner.
  ''' </summary>
  Public Class ControlPermissions

    Private ReadOnly _owner As Control

    ''' <summary>
    ''' Called by ApplyPermissionType with the current permission; an owner that shows permissions in its
    ''' own way (read-only text, a grid column, a tab) sets it. Without it a Control owner is shown or
    ''' hidden, enabled or disabled.
    ''' </summary>
    Public Property ApplyAction As Action(Of PermissionType)

    Public Sub New()
    End Sub

    Public Sub New(owner As Control)
      _owner = owner
    End Sub

    Public Property SecurityGroup As String
    Public Property DesignPermissionType As PermissionType
      Get
        Return _designPermissionType
      End Get
      Set(value As PermissionType)
        _designPermissionType = value
        _isDesignFromData = _isBuilt
      End Set
    End Property
    Private _designPermissionType As PermissionType
    Private _isBuilt, _isDesignFromData As Boolean

    ''' <summary>
    ''' Called by an owner once it is built (a grid as it first takes its columns): a design permission given
    ''' after that is the data binder's (a grid locked while its record is not saved yet, usable once it has
    ''' data) and applies as it is, whatever the grant.
    ''' </summary>
    Friend Sub MarkBuilt()
      _isBuilt = True
    End Sub
    ''' <summary>
    ''' The modal layer the screens set as their data turns dirty or clean; a change shows on the owner at once.
    ''' </summary>
    Public Property ModalPermissionType As PermissionType
      Get
        Return _modalPermissionType
      End Get
      Set(value As PermissionType)
        If value = _modalPermissionType Then Return
        _modalPermissionType = value
        ApplyPermissionType()
      End Set
    End Property
    Private _modalPermissionType As PermissionType
    Public Property StatePermissionType As PermissionType
    Public Property DependencyPermissionType As PermissionType
    Public Property RuntimePermissionType As PermissionType
    Public Property SuperFilterLockPermissionType As PermissionType

    ''' <summary>
    ''' True while the modal layer is what holds the control back from Enabled.
    ''' </summary>
    Public ReadOnly Property IsModal As Boolean
      Get
        Return Level(ModalPermissionType) <> PermissionType.NotSet AndAlso Level(ModalPermissionType) < PermissionType.Enabled
      End Get
    End Property

    ''' <summary>
    ''' The user's grant for SecurityGroup through the design permission: a group the user is not granted
    ''' hides the control; a limited grant gives the design permission, at most the grant; a full grant
    ''' leaves the control for use, limited only by a design level that holds whatever the grant (ReadOnlyEx, Filterable,
    ''' Visible___Disabled); no group, or no user signed in yet, limits nothing. A design given after the
    ''' owner was built (MarkBuilt) limits as it is.
    ''' </summary>
    Public ReadOnly Property SecurityPermissionType As PermissionType
      Get
        Dim granted = GrantThroughDesign()
        Dim design = Level(DesignPermissionType)
        If _isDesignFromData AndAlso design <> PermissionType.NotSet AndAlso (granted = PermissionType.NotSet OrElse design < granted) Then Return design
        Return granted
      End Get
    End Property

    Private Function GrantThroughDesign() As PermissionType
      If String.IsNullOrEmpty(SecurityGroup) Then Return PermissionType.NotSet
      Dim user = Settings.WFSV.CurrentUser
      If user Is Nothing OrElse user.SecurityContext Is Nothing Then Return PermissionType.NotSet
      Dim granted = Level(user.SecurityContext.GetPermissionType(SecurityGroup, False))
      If granted = PermissionType.Hidden Then Return PermissionType.Hidden
      Dim design = Level(DesignPermissionType)
      If granted = PermissionType.Enabled Then Return If(IsFixed(DesignPermissionType), design, PermissionType.NotSet)
      Return If(design <> PermissionType.NotSet AndAlso design < granted, design, granted)
    End Function

    ''' <summary>
    ''' The most limiting level over the layers; for a button or a grid, with the name its screen set at that level: the
    ''' last of the Runtime, Dependency, State, Modal and SuperFilterLock layers holding it (see CurrentPermission).
    ''' </summary>
    Public ReadOnly Property CurrentPermissionType As CurrentPermission
      Get
        Dim current = CurrentLevel
        Dim name = current
        Dim isGrid = TypeOf _owner Is Controls.Grids.Grid
        If isGrid OrElse TypeOf _owner Is Controls.Buttons.Button Then
          For Each layer In {RuntimePermissionType, DependencyPermissionType, StatePermissionType,
                             ModalPermissionType, SuperFilterLockPermissionType}
            If Level(layer) = current Then name = layer
          Next
        End If
        Return New CurrentPermission(current, name, isGrid)
      End Get
    End Property

    ''' <summary>The most limiting level over the layers; Enabled where none limits.</summary>
    Friend ReadOnly Property CurrentLevel As PermissionType
      Get
        Dim current = PermissionType.Enabled
        For Each layer In {SecurityPermissionType, RuntimePermissionType, DependencyPermissionType,
                           StatePermissionType, ModalPermissionType, SuperFilterLockPermissionType}
          Dim l = Level(layer)
          If l <> PermissionType.NotSet AndAlso l < current Then current = l
        Next
        Return current
      End Get
    End Property

    ''' <summary>
    ''' Clears the layers that the screen sets again on every refresh of its state.
    ''' </summary>
    Public Sub ResetState()
      StatePermissionType = PermissionType.NotSet
      DependencyPermissionType = PermissionType.NotSet
    End Sub

    Public Sub ApplyPermissionType()
      Dim current = CurrentLevel
      If ApplyAction IsNot Nothing Then
        ApplyAction.Invoke(current)
      ElseIf _owner IsNot Nothing Then
        _owner.Visible = (current <> PermissionType.Hidden)
        _owner.Enabled = (current = PermissionType.Enabled)
      End If
    End Sub

    ''' <summary>
    ''' A name's level is in its low five bits. Values added together (FullAccess + Disabled + ...) land outside
    ''' the five levels: they count as the most limiting level below them. A level marked as holding whatever
    ''' the grant (Fixed + level) counts as that level.
    ''' </summary>
    Friend Shared Function Level(value As PermissionType) As PermissionType
      value = CType(value And LevelBits, PermissionType)
      If IsFixed(value) Then Return CType(value - Fixed, PermissionType)
      If value > PermissionType.Enabled Then Return PermissionType.Enabled
      If value < PermissionType.NotSet Then Return PermissionType.NotSet
      Return value
    End Function

    ''' <summary>Added to a level in PermissionType: the design level holds whatever the user's grant.</summary>
    Friend Const Fixed As Integer = 16
    Private Const LevelBits As Integer = 31

    Private Shared Function IsFixed(value As PermissionType) As Boolean
      value = CType(value And LevelBits, PermissionType)
      Return value > Fixed AndAlso value <= Fixed + PermissionType.Enabled
    End Function

  End Class

End Namespace
