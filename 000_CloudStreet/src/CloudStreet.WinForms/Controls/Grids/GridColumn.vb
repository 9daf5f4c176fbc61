Imports CloudStreet.WinForms.Security
Imports Telerik.WinControls.UI

Namespace CloudStreet.WinForms.Controls.Grids

  ''' <summary>
  ''' The definition of one grid column: the data column it shows (by name, without regard to case), how it
  ''' shows and edits it, its rules (required, length, range), its footer total and its permissions. The
  ''' screens keep them in Shared members of a Grid_Columns structure that the Grid reads.
  ''' </summary>
  Public Class GridColumn

    ''' <param name="columnName">The data column (or, for a button, the name passed to ButtonClick).</param>
    ''' <param name="displayMember">For a look-up column, the key column of its look-up data.</param>
    ''' <param name="valueMember">For a look-up column, the column of its look-up data that is shown.</param>
    ''' <param name="ruleColumn">A Boolean data column that says per row whether the button works.</param>
    Public Sub New(columnName As String,
                   Optional columnType As ColumnType = ColumnType.Text,
                   Optional headerText As String = Nothing,
                   Optional columnWidth As Integer? = Nothing,
                   Optional pinnedColumnPosition As PinnedColumnPosition = PinnedColumnPosition.None,
                   Optional designPermissionType As PermissionType = PermissionType.NotSet,
                   Optional isModal As Boolean = False,
                   Optional isDataAction As Boolean = False,
                   Optional isUniqueKey As Boolean = False,
                   Optional isRequired As Boolean = False,
                   Optional maxLength As Integer? = Nothing,
                   Optional minValue As Object = Nothing,
                   Optional maxValue As Object = Nothing,
                   Optional securityGroup As String = Nothing,
                   Optional summaryType As ColumnSummaryType = ColumnSummaryType.None,
                   Optional summaryFormat As String = Nothing,
                   Optional isGrouped As Boolean = False,
                   Optional defaultValue As Object = Nothing,
                   Optional horizontalAlignment As ContentAlignment = ContentAlignment.MiddleLeft,
                   Optional displayMember As String = Nothing,
                   Optional valueMember As String = Nothing,
                   Optional dropDownButtonMenuItems As List(Of DropDownButtonMenuItem) = Nothing,
                   Optional formatString As String = Nothing,
                   Optional editFormatString As String = Nothing,
                   Optional ruleColumn As GridColumn = Nothing)
      ' The other two constructors both end here through Me.New, so this body is the one place
      ' that fills the properties; displayMember is stored as KeyMember and valueMember as
      ' TextMember.
      Me.ColumnName = columnName
      Me.ColumnType = columnType
      Me.HeaderText = headerText
      Me.ColumnWidth = columnWidth
      Me.PinnedColumnPosition = pinnedColumnPosition
      ' ControlPermissions is already created by its property initializer when this body runs, so
      ' the permission settings are written into that one object rather than replacing it; the
      ' second constructor may later overwrite DesignPermissionType.
      ControlPermissions.DesignPermissionType = designPermissionType
      ControlPermissions.SecurityGroup = securityGroup
      Me.IsDataAction = isDataAction
      Me.IsRequired = isRequired
      Me.MaxLength = maxLength
      Me.MinValue = minValue
      Me.MaxValue = maxValue
      Me.SummaryType = summaryType
      Me.SummaryFormat = summaryFormat
      Me.DefaultValue = defaultValue
      Me.HorizontalAlignment = horizontalAlignment
      Me.KeyMember = displayMember
      Me.TextMember = valueMember
      ' A missing menu list becomes an empty list of its own, so DropDownButtonMenuItems is never
      ' Nothing and callers can iterate or add without a check; a list that is passed in is stored
      ' as that same object.
      Me.DropDownButtonMenuItems = If(dropDownButtonMenuItems, New List(Of DropDownButtonMenuItem))
      Me.FormatString = formatString
      Me.EditFormatString = editFormatString
      Me.RuleColumn = ruleColumn
    End Sub

    ''' <summary>
    ''' The same column written with the other argument names the screens use (Caption, Width, Pinned,
    ''' gridGroup, displayGroup, align, isVisible, ...); each names the slot of the first constructor noted.
    ''' </summary>
    Public Sub New(columnName As Object,
                   Optional columnType As ColumnType = ColumnType.Text,
                   Optional headerText As String = Nothing,
                   Optional columnWidth As Integer? = Nothing,
                   Optional pinnedColumnPosition As PinnedColumnPosition = PinnedColumnPosition.None,
                   Optional designPermissionType As PermissionType = PermissionType.NotSet,
                   Optional isModal As Boolean = False,
                   Optional isDataAction As Boolean = False,
                   Optional isUniqueKey As Boolean = False,
                   Optional isRequired As Boolean = False,
                   Optional maxLength As Integer? = Nothing,
                   Optional minValue As Object = Nothing,
                   Optional maxValue As Object = Nothing,
                   Optional securityGroup As String = Nothing,
                   Optional summaryType As ColumnSummaryType = ColumnSummaryType.None,
                   Optional summaryFormat As String = Nothing,
                   Optional isGrouped As Boolean = False,
                   Optional defaultValue As Object = Nothing,
                   Optional horizontalAlignment As ContentAlignment = ContentAlignment.MiddleLeft,
                   Optional displayMember As String = Nothing,
                   Optional valueMember As String = Nothing,
                   Optional dropDownButtonMenuItems As List(Of DropDownButtonMenuItem) = Nothing,
                   Optional formatString As String = Nothing,
                   Optional editFormatString As String = Nothing,
                   Optional ruleColumn As GridColumn = Nothing,
                   Optional caption As String = Nothing,
                   Optional width As Integer? = Nothing,
                   Optional pinned As PinnedColumnPosition? = Nothing,
                   Optional frozenPosition As PinnedColumnPosition? = Nothing,
                   Optional showPinButton As PinnedColumnPosition? = Nothing,
                   Optional securityPermissionType As PermissionType? = Nothing,
                   Optional columnBindingPermissionType As PermissionType? = Nothing,
                   Optional permissionLevel As PermissionType? = Nothing,
                   Optional visibility As Boolean = False,
                   Optional isReadOnly As Boolean = False,
                   Optional autoSizeColumnsMode As Boolean = False,
                   Optional gridGroup As String = Nothing,
                   Optional displayGroup As String = Nothing,
                   Optional align As ContentAlignment? = Nothing,
                   Optional alignment As ContentAlignment? = Nothing,
                   Optional contentAlignment As ContentAlignment? = Nothing,
                   Optional directFormatString As String = Nothing,
                   Optional dataformatstring As String = Nothing,
                   Optional fieldDisplayFormat As String = Nothing,
                   Optional numberformat As String = Nothing,
                   Optional numericFormat As String = Nothing,
                   Optional editablestatecolumn As GridColumn = Nothing,
                   Optional isVisible As Boolean = True)
      ' Me.New must be the first statement, so each group of aliases is folded inline with If(a,
      ' b), which takes the first value that is not Nothing, read left to right: caption "Qty"
      ' with headerText "Quantity" gives "Qty", and pinned Nothing with frozenPosition Left pins
      ' Left. Boolean aliases combine with OrElse, so any one True makes the slot True. The edit
      ' format falls back to formatString: formatString "n2" alone gives "n2" for both formats,
      ' and adding numberformat "0.00" changes only the edit format.
      Me.New(CStr(columnName), columnType, If(caption, headerText), If(width, columnWidth),
             If(pinned, If(frozenPosition, If(showPinButton, pinnedColumnPosition))),
             If(securityPermissionType, If(columnBindingPermissionType, If(permissionLevel, designPermissionType))),
             isModal OrElse visibility OrElse isReadOnly, isDataAction OrElse autoSizeColumnsMode, isUniqueKey, isRequired,
             maxLength, minValue, maxValue, If(securityGroup, If(gridGroup, displayGroup)), summaryType, summaryFormat,
             isGrouped, defaultValue, If(align, If(alignment, If(contentAlignment, horizontalAlignment))),
             displayMember, valueMember, dropDownButtonMenuItems,
             If(directFormatString, If(dataformatstring, If(fieldDisplayFormat, formatString))),
             If(numberformat, If(numericFormat, If(editFormatString, formatString))), If(editablestatecolumn, ruleColumn))
      ' This runs after the chained constructor, so isVisible:=False overrides every permission
      ' argument, securityPermissionType and permissionLevel included, and leaves the column
      ' Hidden; isVisible True keeps what the chain chose.
      If Not isVisible Then ControlPermissions.DesignPermissionType = PermissionType.Hidden
    End Sub

    ''' <summary>The same column written with the argument names of SupplierInvoice_Allocation/List.</summary>
    Public Sub New(gridColumnName As Object,
                   Optional columnType As ColumnType = ColumnType.Text,
                   Optional displayname As String = Nothing,
                   Optional width As Integer? = Nothing,
                   Optional pinColumn As PinnedColumnPosition = PinnedColumnPosition.None,
                   Optional permissionType As PermissionType = PermissionType.NotSet,
                   Optional isClickable As Boolean = False,
                   Optional maxWidth As Integer? = Nothing,
                   Optional securityGroup As String = Nothing,
                   Optional alignment As ContentAlignment = ContentAlignment.MiddleLeft,
                   Optional formatString As String = Nothing,
                   Optional editFormatString As String = Nothing)
      ' isClickable fills the isDataAction slot and maxWidth the maxLength slot, so maxWidth:=80
      ' gives MaxLength 80. Everything else takes the first constructor's defaults: no summary, no
      ' look-up members, an empty menu list and no rule column.
      Me.New(CStr(gridColumnName), columnType, displayname, width, pinColumn, permissionType, False, isClickable, False, False,
             maxWidth, Nothing, Nothing, securityGroup, ColumnSummaryType.None, Nothing, False, Nothing, alignment,
             Nothing, Nothing, Nothing, formatString, editFormatString, Nothing)
    End Sub

    ''' <summary>
    ''' Set only by the constructor.
    ''' </summary>
    Public ReadOnly Property ColumnName As String

    ''' <summary>The same as ColumnName (the screens compare button names with it).</summary>
    Public ReadOnly Property Name As String
      Get
        ' Name has no storage of its own and always equals ColumnName.
        Return ColumnName
      End Get
    End Property

    ''' <summary>
    ''' One ControlPermissions per column; the reference never changes, but the constructors set its
    ''' DesignPermissionType and SecurityGroup.
    ''' </summary>
    Public ReadOnly Property ControlPermissions As New ControlPermissions()

    ''' <summary>
    ''' Unlike most settings, IsDataAction and RuleColumn can be changed after the column is built.
    ''' </summary>
    Public Property IsDataAction As Boolean

    ''' <summary>The items of a drop-down button column's menu.</summary>
    Public ReadOnly Property DropDownButtonMenuItems As List(Of DropDownButtonMenuItem)

    ''' <summary>A Boolean data column that says per row whether the button of this column works.</summary>
    Public Property RuleColumn As GridColumn

    ''' <summary>
    ''' These Friend properties are set only by the constructor and can be read only inside this
    ''' assembly and the test assembly named by InternalsVisibleTo.
    ''' </summary>
    Friend ReadOnly Property ColumnType As ColumnType
    Friend ReadOnly Property HeaderText As String
    ''' <summary>
    ''' Nothing when no width argument was passed; being Nullable keeps that apart from a width of
    ''' 0.
    ''' </summary>
    Friend ReadOnly Property ColumnWidth As Integer?
    Friend ReadOnly Property PinnedColumnPosition As PinnedColumnPosition
    Friend ReadOnly Property IsRequired As Boolean
    ''' <summary>
    ''' Nothing unless given; in the third constructor it carries the maxWidth argument.
    ''' </summary>
    Friend ReadOnly Property MaxLength As Integer?
    ''' <summary>
    ''' MinValue and MaxValue are typed Object and hold whatever value the caller passed, Nothing
    ''' when none was.
    ''' </summary>
    Friend ReadOnly Property MinValue As Object
    Friend ReadOnly Property MaxValue As Object
    ''' <summary>
    ''' ColumnSummaryType.None unless given; the third constructor always passes None.
    ''' </summary>
    Friend ReadOnly Property SummaryType As ColumnSummaryType
    Friend ReadOnly Property SummaryFormat As String
    ''' <summary>
    ''' Stored as passed; the third constructor always leaves it Nothing.
    ''' </summary>
    Friend ReadOnly Property DefaultValue As Object
    ''' <summary>
    ''' MiddleLeft unless an alignment argument is given; the second constructor tries align,
    ''' alignment and contentAlignment first, in that order.
    ''' </summary>
    Friend ReadOnly Property HorizontalAlignment As ContentAlignment
    ''' <summary>The key column of a look-up column's data.</summary>
    Friend ReadOnly Property KeyMember As String
    ''' <summary>The shown column of a look-up column's data.</summary>
    Friend ReadOnly Property TextMember As String
    ''' <summary>
    ''' The display format; EditFormatString falls back to it only in the second constructor, while
    ''' the first and third keep a missing edit format as Nothing.
    ''' </summary>
    Friend ReadOnly Property FormatString As String
    Friend ReadOnly Property EditFormatString As String

  End Class

End Namespace
