Imports System.Globalization
Imports System.Reflection
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security
Imports Telerik.WinControls.UI

Namespace CloudStreet.WinForms.Controls.Grids

  ''' <summary>
  ''' A grid over a DataTable (a DataGridView). Its columns are the GridColumns held in the Shared members of
  ''' the structure the screen passes (a nested Child structure gives the columns of the child rows of a
  ''' hierarchical grid). Each column shows the data column of its name, without regard to case. The grid marks
  ''' the rows the user changes (COLUMN_HASCHANGED) and itself dirty, checks the columns' rules while typing,
  ''' shows each row's error text (COLUMN_ERRORFLAG / COLUMN_ERRORTEXT), totals the summary columns in its
  ''' footer, and raises its events with the row and column.
  ''' </summary>
  Public Class Grid
    Inherits BaseControl

    Private Const COLUMN_HASCHANGED As String = "COLUMN_HASCHANGED"
    Private Const COLUMN_ISDELETED As String = "COLUMN_ISDELETED"
    Private Const COLUMN_ERRORFLAG As String = "COLUMN_ERRORFLAG"
    Private Const COLUMN_ERRORTEXT As String = "COLUMN_ERRORTEXT"
    Private Const COLUMN_ERRORBUTTON As String = "COLUMN_ERRORBUTTON"

    ''' <summary>The nine kinds that the ColumnType names come to (the values of ColumnType).</summary>
    Private Enum ColumnKind
      Text = 0
      Number = 1
      CheckBox = 2
      Button = 3
      DropDownButton = 4
      Combo = 5
      Image = 6
      Separator = 7
      Hidden = 8
    End Enum

    Public Event ButtonClick(sender As Object, buttonName As String, row As GridRow)
    Public Event RowDoubleClick(sender As Object, row As GridRow)
    Public Event RowClick(sender As Object, column As GridColumn, row As GridRow)
    Public Event CellValueChanged(sender As Object, column As GridColumn, row As GridRow)
    Public Event CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)
    Public Event GridChanged(sender As Object, row As GridRow)
    Public Event ChildRowDoubleClick(sender As Object, row As GridRow)

    Private ReadOnly _columnsType As Type
    Private ReadOnly _keyField As String
    Private ReadOnly _parentRelationField As String
    Private ReadOnly _childRelationField As String
    Private _columns As New List(Of GridColumn)
    Private _childColumns As New List(Of GridColumn)
    Private ReadOnly _comboData As New Dictionary(Of GridColumn, DataTable)
    Private ReadOnly _footer As New System.Windows.Forms.Label With {.Dock = DockStyle.Bottom, .Height = 22, .Visible = False,
                                                                      .TextAlign = ContentAlignment.MiddleRight}
    Private _childView As DataGridView
    Private _data As DataTable
    Private _childData As DataTable
    Private _isBinding As Boolean

    Friend ReadOnly View As DataGridView = NewView()

    ''' <param name="gridName">The control's name.</param>
    ''' <param name="gridColumnsEnumType">The structure whose Shared GridColumn members are the columns.</param>
    ''' <param name="gridKeyField">The data column that identifies a row (SelectRow).</param>
    ''' <param name="isInsertable">Whether the user may add rows (the first value of IsInsertable).</param>
    ''' <param name="childKeyField">The data column that identifies a child row.</param>
    ''' <param name="parentRelationField">The parent's data column that the child rows refer to.</param>
    ''' <param name="childRelationField">The child rows' data column that refers to the parent.</param>
    Public Sub New(gridName As String,
                   gridColumnsEnumType As Type,
                   gridKeyField As String,
                   Optional designPermissionType As PermissionType = PermissionType.NotSet,
                   Optional allowDeleting As Boolean = False,
                   Optional allowEditing As Boolean = False,
                   Optional allowInGridEditing As Boolean = False,
                   Optional allowAdding As Boolean = False,
                   Optional allowCloning As Boolean = False,
                   Optional enableFilteringRow As Boolean = False,
                   Optional securityGroup As String = Nothing,
                   Optional isInsertable As Boolean = False,
                   Optional childKeyField As String = Nothing,
                   Optional parentRelationField As String = Nothing,
                   Optional childRelationField As String = Nothing,
                   Optional autoHideSelector As Boolean = False,
                   Optional useStatusColumn As Boolean = False)
      Name = gridName
      ' Until it is laid out: Mono fails to scroll a current row into a grid that shows no row.
      Size = New Size(600, 300)
      _columnsType = gridColumnsEnumType
      _keyField = gridKeyField
      _parentRelationField = parentRelationField
      _childRelationField = childRelationField
      ControlPermissions.DesignPermissionType = designPermissionType
      ControlPermissions.SecurityGroup = securityGroup
      Me.IsInsertable = isInsertable
      ReadColumns()
      Controls.Add(View)
      Controls.Add(_footer)
      If _childColumns.Count > 0 Then
        _childView = NewView()
        _childView.Dock = DockStyle.Bottom
        _childView.Height = 160
        _childView.ReadOnly = True
        _childView.AllowUserToAddRows = False
        Controls.Add(New Splitter With {.Dock = DockStyle.Bottom})
        Controls.Add(_childView)
        AddHandler _childView.CellDoubleClick, AddressOf ChildView_CellDoubleClick
        AddHandler _childView.CellClick, AddressOf ChildView_CellClick
        AddHandler View.CurrentCellChanged, Sub(s, e) FilterChildRows()
      End If
      View.BringToFront()
      AddHandler View.CellClick, AddressOf View_CellClick
      AddHandler View.CellDoubleClick, AddressOf View_CellDoubleClick
      AddHandler View.CellValueChanged, AddressOf View_CellValueChanged
      AddHandler View.CurrentCellDirtyStateChanged, AddressOf View_CurrentCellDirtyStateChanged
      AddHandler View.EditingControlShowing, AddressOf View_EditingControlShowing
      AddHandler View.CellValidating, AddressOf View_CellValidating
      AddHandler View.CellEndEdit, AddressOf View_CellEndEdit
      AddHandler View.DefaultValuesNeeded, AddressOf View_DefaultValuesNeeded
      AddHandler View.DataBindingComplete, Sub(s, e) ShowRowErrors()
    End Sub

    ''' <summary>The same grid written with the argument names of some screens (name, gridColumns, idField, ...).</summary>
    Public Sub New(name As Object,
                   Optional gridColumns As Type = Nothing,
                   Optional idField As String = Nothing,
                   Optional gridColumnsClass As Type = Nothing,
                   Optional gridColumnStruct As Type = Nothing,
                   Optional primaryKey As String = Nothing,
                   Optional permissionLevel As PermissionType? = Nothing,
                   Optional permissionType As PermissionType? = Nothing,
                   Optional columnBindingPermissionType As PermissionType? = Nothing,
                   Optional securityGroup As Object = Nothing,
                   Optional displayGroup As String = Nothing,
                   Optional category As String = Nothing,
                   Optional allowDeleting As Boolean = False,
                   Optional allowEditing As Boolean = False,
                   Optional allowIngridEditing As Boolean = False,
                   Optional allowAdding As Boolean = False,
                   Optional allowCloning As Boolean = False,
                   Optional enableFilteringRow As Boolean = False,
                   Optional autoHideSelector As Boolean = False,
                   Optional useStatusColumn As Boolean = False)
      Me.New(CStr(name), If(gridColumns, If(gridColumnsClass, gridColumnStruct)), If(idField, primaryKey),
             If(permissionLevel, If(permissionType, If(columnBindingPermissionType,
                If(TypeOf securityGroup Is PermissionType, CType(securityGroup, PermissionType), Global.CloudStreet.WinForms.Security.PermissionType.NotSet)))),
             allowDeleting, allowEditing, allowIngridEditing, allowAdding, allowCloning, enableFilteringRow,
             If(TryCast(securityGroup, String), If(displayGroup, category)))
    End Sub

#Region " State "

    ''' <summary>The rows the grid shows (the table given to RefreshGrid); an empty table while it has none (the grid of a record not saved yet).</summary>
    Public ReadOnly Property Data As DataTable
      Get
        Return If(_data, New DataTable())
      End Get
    End Property

    ''' <summary>The rows that failed to save, kept by the screen for the next RefreshGrid.</summary>
    Public Property ErrorData As DataTable

    ''' <summary>Whether the user has changed the grid since its data was last loaded.</summary>
    Public Property IsDirty As Boolean

    Public Property IsInsertable As Boolean
      Get
        Return View.AllowUserToAddRows
      End Get
      Set(value As Boolean)
        View.AllowUserToAddRows = value
      End Set
    End Property

    Public ReadOnly Property IsInitialised As Boolean

    Public Property SaveErrorMessage As String
    Public Property ErrorCount As Integer
    Public Property SuccessCount As Integer

    Public ReadOnly Property HasError As Boolean
      Get
        Return ErrorCount > 0
      End Get
    End Property

    Public ReadOnly Property IsSuccess As Boolean
      Get
        Return ErrorCount = 0
      End Get
    End Property

    ''' <summary>Whether the save wrote any row, with or without errors: the screens then run their post-save.</summary>
    Public ReadOnly Property IsPartialSuccess As Boolean
      Get
        Return SuccessCount > 0
      End Get
    End Property

    Public Sub ResetCounts()
      ErrorCount = 0
      SuccessCount = 0
    End Sub

#End Region

#Region " Data "

    ''' <summary>
    ''' Reads the columns again (the screen may have made new ones) and builds them. A design permission the
    ''' data binder gives the grid after this applies as it is (ControlPermissions.MarkBuilt).
    ''' </summary>
    Public Sub Initialise()
      ReadColumns()
      BuildColumns(View, _columns, _data)
      _IsInitialised = True
      ControlPermissions.MarkBuilt()
    End Sub

    ''' <summary>
    ''' Shows the rows of data_MAIN (and, in a hierarchical grid, the child rows of childData). The empty row open for typing
    ''' with nothing typed is dropped as leaving the grid drops it, without Mono's CancelEdit, which fails where it is the
    ''' grid's only row.
    ''' </summary>
    Public Sub RefreshGrid(data_MAIN As DataTable, Optional childData As DataTable = Nothing)
      If Not IsInitialised Then Initialise()
      _isBinding = True
      Try
        If DirectCast(View, GridView).IsEditingUntypedNewRow() Then DirectCast(View, GridView).DropUntypedNewRow()
        If View.IsCurrentCellInEditMode Then View.CancelEdit()
        View.DataSource = Nothing
        DirectCast(View, GridView).ForgetRowBeingAdded()
        _data = data_MAIN
        If _data IsNot Nothing Then AddBookkeepingColumns(_data)
        If _data IsNot Nothing Then SetColumnDefaults(_data, _columns)
        If _data IsNot Nothing Then _data.AcceptChanges()
        BuildColumns(View, _columns, _data)
        If _data IsNot Nothing Then View.DataSource = _data
        If _childView IsNot Nothing Then
          _childData = childData
          _childView.DataSource = Nothing
          BuildColumns(_childView, _childColumns, _childData)
          If _childData IsNot Nothing Then _childView.DataSource = New DataView(_childData)
        End If
      Finally
        _isBinding = False
      End Try
      ShowRowErrors()
      FilterChildRows()
      ApplyPermissionType()
      ShowSummaries()
      ' With no row given, the screens refresh their buttons for the rows just loaded.
      RaiseEvent GridChanged(Me, Nothing)
    End Sub

    ''' <summary>Empties the grid.</summary>
    Public Sub Clear()
      RefreshGrid(Nothing)
    End Sub

    ''' <summary>
    ''' The row with the current cell. The empty row for adding counts only when OKToAddRows is True; Nothing
    ''' when there is no such row. A row typed into, or being typed into, is no longer the empty row, though Mono
    ''' keeps it as the new row until the row is committed.
    ''' </summary>
    Public Function CurrentRow(Optional OKToAddRows As Boolean = False) As GridRow
      Dim row = View.CurrentRow
      If row Is Nothing OrElse row.Index < 0 Then Return Nothing
      Dim current As New GridRow(row)
      If row.IsNewRow AndAlso Not OKToAddRows AndAlso Not IsCurrentCellTyped() Then
        Dim changed = If(current.DataRow Is Nothing, Nothing, DataColumnOf(current.DataRow.Table, COLUMN_HASCHANGED))
        If changed Is Nothing OrElse Not Equals(current.DataRow(changed), True) Then Return Nothing
      End If
      Return current
    End Function

    ''' <summary>Removes the current row from the grid and its data.</summary>
    Public Sub DeleteCurrentRow()
      Dim row = View.CurrentRow
      If row Is Nothing OrElse row.Index < 0 Then Return
      Dim index = row.Index
      Dim rowView = TryCast(row.DataBoundItem, DataRowView)
      If row.IsNewRow OrElse (rowView IsNot Nothing AndAlso rowView.IsNew) Then
        View.CancelEdit()
        ' Mono leaves the current cell on a row removed under it (the next focus change failed: "The specified cell
        ' does not belong to this DataGridView"), or moves it onto the empty row and starts adding there: it is taken off first.
        If Not row.IsNewRow Then View.CurrentCell = Nothing
        If rowView IsNot Nothing AndAlso rowView.IsNew Then rowView.CancelEdit()
      ElseIf rowView IsNot Nothing Then
        If View.IsCurrentCellInEditMode Then View.CancelEdit()
        View.CurrentCell = Nothing
        _data.Rows.Remove(rowView.Row)
      End If
      ' The row now in its place, or else the last row, is current, not the empty row for adding (the screen's check
      ' of its current row would find that row blank).
      Dim kept = Math.Min(index, If(View.NewRowIndex < 0, View.Rows.Count, View.NewRowIndex) - 1)
      If kept >= 0 Then View.CurrentCell = View.Rows(kept).Cells.Cast(Of DataGridViewCell).FirstOrDefault(Function(c) c.Visible)
      ShowSummaries()
      RaiseEvent GridChanged(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Leaving the grid (Save clicked while a row being added is still typed in, or after Mono moved on to the
    ''' fresh empty row without ending the added one) commits the cell and the rows added or changed in sorted
    ''' data, so they reach the data.
    ''' </summary>
    Protected Overrides Sub OnLeave(e As EventArgs)
      If _data IsNot Nothing AndAlso (Not View.IsCurrentCellInEditMode OrElse View.EndEdit()) Then
        Dim added = View.Rows.Cast(Of DataGridViewRow).Select(Function(r) TryCast(r.DataBoundItem, DataRowView)).
                                                    Where(Function(v) v IsNot Nothing AndAlso (v.IsNew OrElse v.IsEdit)).ToList()
        added.ForEach(Sub(v) v.EndEdit())
      End If
      MyBase.OnLeave(e)
    End Sub

    ''' <summary>The screen checks its rows again (the row being added was given up).</summary>
    Private Sub RaiseGridChanged()
      RaiseEvent GridChanged(Me, Nothing)
    End Sub

    ''' <summary>Moves to the empty row for adding and starts typing in it.</summary>
    Public Sub InsertRow()
      If Not IsInsertable OrElse View.Rows.Count = 0 Then Return
      Dim newRow = View.Rows(View.Rows.Count - 1)
      Dim firstCell = newRow.Cells.Cast(Of DataGridViewCell).FirstOrDefault(Function(c) c.Visible AndAlso Not c.ReadOnly)
      If firstCell Is Nothing Then Return
      View.CurrentCell = firstCell
      View.Focus()
      View.BeginEdit(True)
    End Sub

    ''' <summary>Makes the row whose key field holds key the current row.</summary>
    Public Sub SelectRow(key As Object)
      If _data Is Nothing OrElse key Is Nothing OrElse Not _data.Columns.Contains(_keyField) Then Return
      For Each row As DataGridViewRow In View.Rows
        Dim rowView = TryCast(row.DataBoundItem, DataRowView)
        If rowView IsNot Nothing AndAlso key.Equals(rowView.Row(_keyField)) Then
          Dim cell = row.Cells.Cast(Of DataGridViewCell).FirstOrDefault(Function(c) c.Visible)
          If cell IsNot Nothing Then View.CurrentCell = cell
          Return
        End If
      Next
    End Sub

    ''' <summary>Draws the current row again (after the screen changed its values).</summary>
    Public Sub RepaintCurrentRow()
      If View.CurrentRow IsNot Nothing AndAlso View.CurrentRow.Index >= 0 Then View.InvalidateRow(View.CurrentRow.Index)
      ShowRowErrors()
      ShowSummaries()
    End Sub

    ''' <summary>The rows of the look-up column's list: data's key column is stored, its shown column displayed.</summary>
    Public Sub SetComboData(column As GridColumn, data As DataTable)
      If column Is Nothing Then Return
      _comboData(column) = data
      Dim comboColumn = TryCast(View.Columns.Cast(Of DataGridViewColumn).FirstOrDefault(Function(c) c.Tag Is column), DataGridViewComboBoxColumn)
      If comboColumn IsNot Nothing AndAlso data IsNot Nothing Then comboColumn.DataSource = data
    End Sub

    ''' <summary>Gives the look-up cell being edited the rows of data as its list.</summary>
    Public Sub RebindCombo(data As DataTable)
      Dim cell = TryCast(View.CurrentCell, DataGridViewComboBoxCell)
      If cell Is Nothing OrElse data Is Nothing Then Return
      Dim column = TryCast(View.Columns(cell.ColumnIndex).Tag, GridColumn)
      cell.DisplayMember = column.TextMember
      cell.ValueMember = column.KeyMember
      cell.DataSource = data
      Dim editor = TryCast(View.EditingControl, DataGridViewComboBoxEditingControl)
      If editor IsNot Nothing Then
        editor.DataSource = data
        editor.DisplayMember = column.TextMember
        editor.ValueMember = column.KeyMember
        If cell.Value IsNot Nothing AndAlso Not TypeOf cell.Value Is DBNull Then editor.SelectedValue = cell.Value Else editor.SelectedIndex = -1
      End If
    End Sub

#End Region

#Region " Permissions "

    ''' <summary>Shows the grid's and every column's current permission.</summary>
    Public Sub ApplyPermissionType()
      ControlPermissions.ApplyPermissionType()
      ApplyColumnPermissions()
    End Sub

    ''' <summary>
    ''' A read-only grid stays usable: its columns and buttons show their own permissions (the screens set
    ''' those of a read-only grid's columns themselves, and keep data-action buttons such as Return there).
    ''' </summary>
    Protected Overrides Sub ShowReadOnly(isReadOnly As Boolean)
      ApplyColumnPermissions()
    End Sub

    Private Sub ApplyColumnPermissions()
      For Each dgvColumn As DataGridViewColumn In View.Columns
        Dim column = TryCast(dgvColumn.Tag, GridColumn)
        If column IsNot Nothing Then ShowColumnPermission(dgvColumn, column)
      Next
      View.Invalidate()
    End Sub

    ''' <summary>
    ''' Commits the cell edit open in the grid that has the focus on form, so that a shortcut (Alt+S, F9 …) acts on what is
    ''' typed. An edit with nothing typed is left open: committed, the empty line F3 opens in Sales Order Details was a
    ''' line added, which turned the screen dirty and held F1 back.
    ''' </summary>
    Friend Shared Sub CommitEditOfFocusedGrid(form As Form)
      Dim focused As Control = form.ActiveControl
      Do While TypeOf focused Is ContainerControl AndAlso DirectCast(focused, ContainerControl).ActiveControl IsNot Nothing
        focused = DirectCast(focused, ContainerControl).ActiveControl
      Loop
      Do Until focused Is Nothing OrElse TypeOf focused Is DataGridView
        focused = focused.Parent
      Loop
      Dim view = TryCast(focused, DataGridView)
      If view IsNot Nothing AndAlso view.IsCurrentCellInEditMode AndAlso Not Equals(view.CurrentCell.EditedFormattedValue, view.CurrentCell.FormattedValue) Then
        view.CommitEdit(DataGridViewDataErrorContexts.Commit)
      End If
    End Sub

    ''' <summary>
    ''' The permission a column or menu item shows: its current permission, in which the user's grant for its
    ''' security group is resolved through its design permission (a column designed Hidden is hidden for a
    ''' limited grant and shown for a full one). A column without a group has no grant to resolve its design
    ''' through, so its design applies as it is: the data binders switch the error button between Hidden and
    ''' ReadOnly this way, and key columns designed Invisible stay hidden, as do those designed Denied (the key
    ''' and bookkeeping columns of Suppliers and Till Reconciliations, Client Stock's error button without errors).
    ''' </summary>
    Friend Shared Function PermissionOf(permissions As ControlPermissions) As PermissionType
      Dim current = permissions.CurrentLevel
      If Not String.IsNullOrEmpty(permissions.SecurityGroup) Then Return current
      If permissions.DesignPermissionType = PermissionType.Denied Then Return PermissionType.Hidden
      Dim design = ControlPermissions.Level(permissions.DesignPermissionType)
      If design > PermissionType.NotSet AndAlso design < current Then Return design
      Return current
    End Function

    ''' <summary>
    ''' A grid built Visible is there to be seen (the Users list, edited in its editor): its cells are read-only
    ''' whatever its columns are designed, and their grant, allow. (Visible is at the Enabled level, as a field
    ''' built Visible is for use; grids whose screens save their cells are built at other names.) So are the cells
    ''' of a grid its screen locks by putting it in the Denied state (a confirmed or cancelled purchase order's
    ''' lines) or in any other read-only state (a confirmed sales order's lines, pick list or stock take), while a grid
    ''' set Read or another ReadOnly name in another layer keeps the cells its columns allow.
    ''' </summary>
    Private Sub ShowColumnPermission(dgvColumn As DataGridViewColumn, column As GridColumn)
      Dim permission = PermissionOf(column.ControlPermissions)
      Dim kind = KindOf(column)
      dgvColumn.Visible = permission <> PermissionType.Hidden AndAlso kind <> ColumnKind.Hidden AndAlso Not IsBookkeeping(column) AndAlso Not IsDataOnly(column)
      If kind = ColumnKind.Button OrElse kind = ColumnKind.DropDownButton Then
        dgvColumn.ReadOnly = True
      Else
        dgvColumn.ReadOnly = permission <> PermissionType.Enabled OrElse String.IsNullOrEmpty(dgvColumn.DataPropertyName) OrElse
                             kind = ColumnKind.Separator OrElse kind = ColumnKind.Image OrElse ControlPermissions.DesignPermissionType = PermissionType.Visible OrElse
                             ControlPermissions.CurrentPermissionType = PermissionType.Denied OrElse
                             ControlPermissions.Level(ControlPermissions.StatePermissionType) = PermissionType.ReadOnly
      End If
    End Sub

    ''' <summary>
    ''' Whether a button works: Enabled, or ReadOnly on a button that is neither a data action nor modal (the
    ''' rule the screens follow too), and the column's rule column, when it has one, must be True in the row.
    ''' </summary>
    Friend Function IsClickable(permissions As ControlPermissions, isDataAction As Boolean, ruleColumn As GridColumn, row As GridRow) As Boolean
      Dim permission = PermissionOf(permissions)
      Dim allowed = permission = PermissionType.Enabled OrElse
                    (permission = PermissionType.ReadOnly AndAlso Not isDataAction AndAlso Not permissions.IsModal)
      If allowed AndAlso ruleColumn IsNot Nothing AndAlso row IsNot Nothing Then
        Dim rule = row.Value(ruleColumn)
        If rule IsNot Nothing AndAlso Not CBool(rule) Then allowed = False
      End If
      Return allowed
    End Function

#End Region

#Region " Columns "

    ''' <summary>The Shared GridColumn properties and fields of the columns structure (and of its nested Child).</summary>
    Private Sub ReadColumns()
      If _columnsType Is Nothing Then Return
      _columns = ColumnsOf(_columnsType)
      Dim child = _columnsType.GetNestedType("Child", BindingFlags.Public Or BindingFlags.NonPublic)
      If child IsNot Nothing Then _childColumns = ColumnsOf(child)
    End Sub

    Private Shared Function ColumnsOf(type As Type) As List(Of GridColumn)
      Const flags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.DeclaredOnly
      Dim found As New List(Of GridColumn)
      For Each p In type.GetProperties(flags).Where(Function(x) x.PropertyType Is GetType(GridColumn) AndAlso x.GetIndexParameters().Length = 0)
        found.Add(CType(p.GetValue(Nothing), GridColumn))
      Next
      For Each f In type.GetFields(flags).Where(Function(x) x.FieldType Is GetType(GridColumn) AndAlso Not x.Name.EndsWith("k__BackingField") AndAlso Not x.Name.StartsWith("_"))
        found.Add(CType(f.GetValue(Nothing), GridColumn))
      Next
      Return found.Where(Function(c) c IsNot Nothing).Distinct().ToList()
    End Function

    ''' <summary>
    ''' Makes the view's columns: left-pinned first (frozen), then the others, then right-pinned, and the columns
    ''' that are never shown last (Mono counts hidden columns' widths when it scrolls a cell into view).
    ''' </summary>
    Private Sub BuildColumns(target As DataGridView, columns As List(Of GridColumn), data As DataTable)
      target.Columns.Clear()
      Dim shown = columns.Where(Function(c) KindOf(c) <> ColumnKind.Hidden AndAlso Not IsBookkeeping(c) AndAlso Not IsDataOnly(c) AndAlso PermissionOf(c.ControlPermissions) <> PermissionType.Hidden).ToList()
      Dim ordered = shown.Where(Function(c) c.PinnedColumnPosition = PinnedColumnPosition.Left).
                    Concat(shown.Where(Function(c) c.PinnedColumnPosition = PinnedColumnPosition.None)).
                    Concat(shown.Where(Function(c) c.PinnedColumnPosition = PinnedColumnPosition.Right)).
                    Concat(columns.Except(shown))
      For Each column In ordered
        Dim dgvColumn = NewColumn(column, data)
        target.Columns.Add(dgvColumn)
        dgvColumn.Frozen = (column.PinnedColumnPosition = PinnedColumnPosition.Left)
        ShowColumnPermission(dgvColumn, column)
        If target Is View Then column.ControlPermissions.ApplyAction = Sub(p) ShowColumnPermission(dgvColumn, column)
      Next
      Dim lines = 1 + columns.Select(Function(c) If(c.HeaderText, "").Split(ControlChars.Lf).Length - 1).DefaultIfEmpty(0).Max()
      target.ColumnHeadersHeight = lines * target.Font.Height + 10
    End Sub

    Private Function NewColumn(column As GridColumn, data As DataTable) As DataGridViewColumn
      Dim kind = KindOf(column)
      Dim dataColumn = If(data Is Nothing, Nothing, DataColumnOf(data, column.ColumnName))
      Dim comboData As DataTable = Nothing
      _comboData.TryGetValue(column, comboData)
      Dim result As DataGridViewColumn
      Select Case kind
        Case ColumnKind.CheckBox
          ' A flag column over data that is not Boolean (EventLog/List names every column Flag) shows its text.
          result = If(dataColumn Is Nothing OrElse dataColumn.DataType Is GetType(Boolean), New DataGridViewCheckBoxColumn(), CType(New DataGridViewTextBoxColumn(), DataGridViewColumn))
        Case ColumnKind.Button, ColumnKind.DropDownButton
          result = New DataGridViewButtonColumn With {.Text = If(column.HeaderText, "") & If(kind = ColumnKind.DropDownButton, " ▾", ""),
                                                      .UseColumnTextForButtonValue = True, .FlatStyle = FlatStyle.Popup}
          dataColumn = Nothing
        Case ColumnKind.Combo
          If comboData IsNot Nothing AndAlso column.KeyMember IsNot Nothing Then
            result = New DataGridViewComboBoxColumn With {.CellTemplate = New ComboCell(), .DataSource = comboData, .ValueMember = column.KeyMember,
                                                          .DisplayMember = column.TextMember, .FlatStyle = FlatStyle.Flat,
                                                          .DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing}
          Else
            result = New DataGridViewTextBoxColumn()
          End If
        Case ColumnKind.Separator
          result = New DataGridViewTextBoxColumn()
          result.DefaultCellStyle.BackColor = SystemColors.ControlDark
          dataColumn = Nothing
        Case ColumnKind.Number
          result = New DataGridViewTextBoxColumn With {.CellTemplate = New NumberCell()}
        Case Else
          result = New DataGridViewTextBoxColumn With {.CellTemplate = New TextCell()}
          If column.MaxLength.HasValue AndAlso column.MaxLength.Value > 0 Then
            DirectCast(result, DataGridViewTextBoxColumn).MaxInputLength = column.MaxLength.Value
          End If
      End Select
      result.Name = column.ColumnName
      result.Tag = column
      result.HeaderText = If(kind = ColumnKind.Button OrElse kind = ColumnKind.DropDownButton, "", If(column.HeaderText, ""))
      result.SortMode = If(kind = ColumnKind.Button OrElse kind = ColumnKind.DropDownButton, DataGridViewColumnSortMode.NotSortable, DataGridViewColumnSortMode.Automatic)
      result.DataPropertyName = If(dataColumn Is Nothing, "", dataColumn.ColumnName)
      ' Without a width, a text column is as wide as its longest value may be, within bounds.
      result.Width = If(column.ColumnWidth, If(kind = ColumnKind.CheckBox, 60,
                        If(column.MaxLength.HasValue AndAlso column.MaxLength.Value > 0, Math.Max(50, Math.Min(300, column.MaxLength.Value * 7 + 10)), 100)))
      If column.ColumnName = COLUMN_ERRORBUTTON Then
        result.DefaultCellStyle.ForeColor = Color.Red
        result.DefaultCellStyle.Font = New Font(View.Font, FontStyle.Bold)
      End If
      result.DefaultCellStyle.Alignment = CellAlignment(column.HorizontalAlignment)
      result.DefaultCellStyle.Format = column.FormatString
      Return result
    End Function

    Private Shared Function KindOf(column As GridColumn) As ColumnKind
      ' A column given menu items is a drop-down button whatever its type is named (EventLog/List names it Dropdown).
      If column.DropDownButtonMenuItems.Count > 0 Then Return ColumnKind.DropDownButton
      Return CType(CInt(column.ColumnType), ColumnKind)
    End Function

    ''' <summary>The bookkeeping columns that the data given lacks are added to it, so that every grid can mark its rows.</summary>
    Private Shared Sub AddBookkeepingColumns(data As DataTable)
      If DataColumnOf(data, "COLUMN_ISVALID") Is Nothing Then data.Columns.Add(New DataColumn("COLUMN_ISVALID", GetType(Boolean)) With {.DefaultValue = True})
      For Each flagName As String In {COLUMN_ISDELETED, COLUMN_HASCHANGED, COLUMN_ERRORFLAG}
        If DataColumnOf(data, flagName) Is Nothing Then data.Columns.Add(New DataColumn(flagName, GetType(Boolean)) With {.DefaultValue = False})
      Next
      If DataColumnOf(data, COLUMN_ERRORTEXT) Is Nothing Then data.Columns.Add(New DataColumn(COLUMN_ERRORTEXT, GetType(String)) With {.DefaultValue = ""})
      ' A binder that sets DefaultValue after Columns.Add leaves the rows it already has empty; they take the default.
      For Each flagName As String In {"COLUMN_ISVALID", COLUMN_ISDELETED, COLUMN_HASCHANGED, COLUMN_ERRORFLAG}
        Dim flag = DataColumnOf(data, flagName)
        For Each row As DataRow In data.Rows
          If row.RowState <> DataRowState.Deleted AndAlso row.IsNull(flag) Then row(flag) = flag.DefaultValue
        Next
      Next
    End Sub

    ''' <summary>
    ''' A column's default value becomes its table column's default, so that a row added in the grid takes it
    ''' even where DefaultValuesNeeded is never raised (Mono's grid never raises it).
    ''' </summary>
    Private Shared Sub SetColumnDefaults(data As DataTable, columns As List(Of GridColumn))
      For Each column In columns.Where(Function(c) c.DefaultValue IsNot Nothing)
        Dim dataColumn = DataColumnOf(data, column.ColumnName)
        If dataColumn Is Nothing OrElse dataColumn.DefaultValue IsNot DBNull.Value Then Continue For
        Try
          dataColumn.DefaultValue = Convert.ChangeType(column.DefaultValue, dataColumn.DataType)
        Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is ArgumentException
        End Try
      Next
    End Sub

    ''' <summary>The bookkeeping columns that the data binders add for themselves are never shown.</summary>
    Private Shared Function IsBookkeeping(column As GridColumn) As Boolean
      Select Case column.ColumnName.ToUpperInvariant()
        Case "COLUMN_ISVALID", COLUMN_HASCHANGED, COLUMN_ISDELETED, COLUMN_ERRORFLAG, COLUMN_ERRORTEXT
          Return True
      End Select
      Return False
    End Function

    ''' <summary>
    ''' A data column without a caption (IDs, names and flags the screens filter or test on, also those designed as a
    ''' status icon: DP Broking Client Prices' client and product names) is not shown; the error button is.
    ''' </summary>
    Private Shared Function IsDataOnly(column As GridColumn) As Boolean
      Select Case KindOf(column)
        Case ColumnKind.Text, ColumnKind.Number, ColumnKind.CheckBox, ColumnKind.Combo, ColumnKind.Image
          Return String.IsNullOrEmpty(column.HeaderText) AndAlso column.ColumnName <> COLUMN_ERRORBUTTON
      End Select
      Return False
    End Function

    Private Shared Function CellAlignment(alignment As ContentAlignment) As DataGridViewContentAlignment
      Select Case alignment
        Case ContentAlignment.TopLeft : Return DataGridViewContentAlignment.TopLeft
        Case ContentAlignment.TopCenter : Return DataGridViewContentAlignment.TopCenter
        Case ContentAlignment.TopRight : Return DataGridViewContentAlignment.TopRight
        Case ContentAlignment.MiddleCenter : Return DataGridViewContentAlignment.MiddleCenter
        Case ContentAlignment.MiddleRight : Return DataGridViewContentAlignment.MiddleRight
        Case ContentAlignment.BottomLeft : Return DataGridViewContentAlignment.BottomLeft
        Case ContentAlignment.BottomCenter : Return DataGridViewContentAlignment.BottomCenter
        Case ContentAlignment.BottomRight : Return DataGridViewContentAlignment.BottomRight
        Case Else : Return DataGridViewContentAlignment.MiddleLeft
      End Select
    End Function

    ''' <summary>The data column of the given name, found without regard to case; Nothing if there is none.</summary>
    Friend Shared Function DataColumnOf(table As DataTable, columnName As String) As DataColumn
      If table Is Nothing OrElse columnName Is Nothing Then Return Nothing
      For Each dataColumn As DataColumn In table.Columns
        If String.Equals(dataColumn.ColumnName, columnName, StringComparison.OrdinalIgnoreCase) Then Return dataColumn
      Next
      Return Nothing
    End Function

    Friend Shared Function DataColumnOf(row As DataRow, column As GridColumn) As DataColumn
      If row Is Nothing OrElse column Is Nothing Then Return Nothing
      Return DataColumnOf(row.Table, column.ColumnName)
    End Function

    ''' <summary>The cell of the column in the row, Nothing when the grid does not show that column.</summary>
    Friend Shared Function CellOf(row As DataGridViewRow, column As GridColumn) As DataGridViewCell
      If row Is Nothing OrElse row.DataGridView Is Nothing Then Return Nothing
      For Each dgvColumn As DataGridViewColumn In row.DataGridView.Columns
        If dgvColumn.Tag Is column Then Return row.Cells(dgvColumn.Index)
      Next
      Return Nothing
    End Function

#End Region

#Region " Rules "

    ''' <summary>
    ''' Checks the text typed for a column against its rules; the message to show, or Nothing when it passes.
    ''' A required column must not be empty, a text no longer than its length, a number a number within the
    ''' column's minimum and maximum. A value already read (isTyped False) is no percent typed in a percent column.
    ''' </summary>
    Friend Shared Function CheckValue(column As GridColumn, text As String, Optional isTyped As Boolean = True) As String
      Dim caption = If(String.IsNullOrEmpty(column.HeaderText), column.ColumnName, column.HeaderText.Replace(vbCrLf, " "))
      Dim s = If(text, "").Trim()
      If s = "" Then Return If(column.IsRequired, caption & " is required.", Nothing)
      If column.MaxLength.HasValue AndAlso column.MaxLength.Value > 0 AndAlso s.Length > column.MaxLength.Value Then
        Return String.Format("{0} may be at most {1} characters long.", caption, column.MaxLength.Value)
      End If
      If KindOf(column) = ColumnKind.Number Then
        Dim number = ParseNumber(s, If(isTyped, column.FormatString, Nothing))
        If Not number.HasValue Then Return caption & " must be a number."
        If column.MinValue IsNot Nothing AndAlso number.Value < Convert.ToDecimal(column.MinValue) Then
          Return String.Format("{0} must be at least {1}.", caption, column.MinValue)
        End If
        If column.MaxValue IsNot Nothing AndAlso number.Value > Convert.ToDecimal(column.MaxValue) Then
          Return String.Format("{0} must be at most {1}.", caption, column.MaxValue)
        End If
      End If
      Return Nothing
    End Function

    ''' <summary>A number as typed or formatted (group separators, currency symbol, trailing "%"; plain in a percent format, "p2", a percent too); Nothing if none.</summary>
    Private Shared Function ParseNumber(text As String, format As String) As Decimal?
      Dim culture = CultureInfo.CurrentCulture
      Dim s = text.Trim()
      Dim isPercent = s.EndsWith("%") OrElse (format IsNot Nothing AndAlso format.StartsWith("p", StringComparison.OrdinalIgnoreCase))
      If isPercent Then s = s.TrimEnd("%"c).Trim()
      Dim number As Decimal
      If Not Decimal.TryParse(s, NumberStyles.Number Or NumberStyles.AllowCurrencySymbol Or NumberStyles.AllowParentheses, culture, number) Then Return Nothing
      Return If(isPercent, number / 100D, number)
    End Function

    ''' <summary>The total of a summary column over the rows not flagged deleted; Nothing for other columns.</summary>
    Friend Function SummaryValue(column As GridColumn) As Decimal?
      If column.SummaryType = ColumnSummaryType.None OrElse _data Is Nothing Then Return Nothing
      Dim dataColumn = DataColumnOf(_data, column.ColumnName)
      If dataColumn Is Nothing Then Return Nothing
      Dim deleted = DataColumnOf(_data, COLUMN_ISDELETED)
      Dim total = 0D
      For Each row As DataRow In _data.Rows
        If row.RowState = DataRowState.Deleted OrElse row.RowState = DataRowState.Detached Then Continue For
        If deleted IsNot Nothing AndAlso TypeOf row(deleted) Is Boolean AndAlso CBool(row(deleted)) Then Continue For
        If Not TypeOf row(dataColumn) Is DBNull Then total += Convert.ToDecimal(row(dataColumn), CultureInfo.InvariantCulture)
      Next
      Return total
    End Function

    ''' <summary>The footer: "caption: total" for each summary column, formatted by its summary format.</summary>
    Friend Function SummaryText() As String
      Dim parts As New List(Of String)
      For Each column In _columns.Where(Function(c) c.SummaryType <> ColumnSummaryType.None)
        Dim total = SummaryValue(column)
        If Not total.HasValue Then Continue For
        Dim format = If(column.SummaryFormat, column.FormatString)
        Dim caption = If(String.IsNullOrEmpty(column.HeaderText), column.ColumnName, column.HeaderText.Replace(vbCrLf, " "))
        parts.Add(caption & ": " & total.Value.ToString(format, CultureInfo.CurrentCulture))
      Next
      Return String.Join("    ", parts)
    End Function

    Private Sub ShowSummaries()
      Dim text = SummaryText()
      _footer.Text = text
      _footer.Visible = text <> ""
    End Sub

    ''' <summary>Shows each row's error text (from COLUMN_ERRORTEXT where COLUMN_ERRORFLAG is set).</summary>
    Private Sub ShowRowErrors()
      If _data Is Nothing Then Return
      Dim flag = DataColumnOf(_data, COLUMN_ERRORFLAG)
      Dim text = DataColumnOf(_data, COLUMN_ERRORTEXT)
      If flag Is Nothing Then Return
      For Each row As DataGridViewRow In View.Rows
        Dim rowView = TryCast(row.DataBoundItem, DataRowView)
        If rowView Is Nothing Then Continue For
        Dim hasError = TypeOf rowView.Row(flag) Is Boolean AndAlso CBool(rowView.Row(flag))
        row.ErrorText = If(hasError, If(text Is Nothing, "", Convert.ToString(rowView.Row(text))), "")
      Next
    End Sub

#End Region

#Region " Events of the view "

    Private Function NewView() As DataGridView
      Dim result As New GridView With {.Dock = DockStyle.Fill, .AutoGenerateColumns = False, .AllowUserToDeleteRows = False,
                                           .AllowUserToResizeRows = False, .SelectionMode = DataGridViewSelectionMode.RowHeaderSelect,
                                           .MultiSelect = False, .BackgroundColor = SystemColors.Window, .RowHeadersWidth = 24,
                                           .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing,
                                           .EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2, .BindingContext = New BindingContext()}
      result.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.True
      AddHandler result.DataError, AddressOf View_DataError
      AddHandler result.CellFormatting, AddressOf View_CellFormatting
      Return result
    End Function

    ''' <summary>A value that cannot be read (text in a number column): the user stays in the cell with the message shown.</summary>
    Private Sub View_DataError(sender As Object, e As DataGridViewDataErrorEventArgs)
      e.ThrowException = False
      If (e.Context And DataGridViewDataErrorContexts.Commit) = 0 Then Return
      Dim target = DirectCast(sender, DataGridView)
      Dim column = ColumnAt(target, e.ColumnIndex)
      If column Is Nothing OrElse e.RowIndex < 0 OrElse e.RowIndex >= target.Rows.Count Then Return
      Dim cell = target.Rows(e.RowIndex).Cells(e.ColumnIndex)
      cell.ErrorText = If(CheckValue(column, Convert.ToString(cell.EditedFormattedValue, CultureInfo.CurrentCulture)), e.Exception.Message)
    End Sub

    Private Function ColumnAt(target As DataGridView, index As Integer) As GridColumn
      If index < 0 OrElse index >= target.Columns.Count Then Return Nothing
      Return TryCast(target.Columns(index).Tag, GridColumn)
    End Function

    Private Sub View_CellClick(sender As Object, e As DataGridViewCellEventArgs)
      If e.RowIndex < 0 Then Return
      Dim column = ColumnAt(View, e.ColumnIndex)
      If column Is Nothing Then Return
      Dim row As New GridRow(View.Rows(e.RowIndex))
      Select Case KindOf(column)
        Case ColumnKind.Button
          If Not View.Rows(e.RowIndex).IsNewRow AndAlso IsClickable(column.ControlPermissions, column.IsDataAction, column.RuleColumn, row) Then
            RaiseEvent ButtonClick(Me, column.ColumnName, row)
          End If
        Case ColumnKind.DropDownButton
          If Not View.Rows(e.RowIndex).IsNewRow Then ShowDropDownMenu(column, row, e)
      End Select
      RaiseEvent RowClick(Me, column, row)
    End Sub

    ''' <summary>Shows the menu of a drop-down button column; the items that do not work in the row are greyed.</summary>
    Private Sub ShowDropDownMenu(column As GridColumn, row As GridRow, e As DataGridViewCellEventArgs)
      If Not IsClickable(column.ControlPermissions, False, column.RuleColumn, row) Then Return
      Dim menu As New ContextMenuStrip()
      For Each item In column.DropDownButtonMenuItems
        If PermissionOf(item.ControlPermissions) = PermissionType.Hidden Then Continue For
        Dim menuItem As New ToolStripMenuItem(item.Caption) With {.Enabled = IsClickable(item.ControlPermissions, item.IsDataAction, item.RuleColumn, row)}
        Dim name = item.Name
        AddHandler menuItem.Click, Sub(s, a) RaiseEvent ButtonClick(Me, name, row)
        menu.Items.Add(menuItem)
      Next
      If menu.Items.Count = 0 Then Return
      Dim bounds = View.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, False)
      menu.Show(View, New Point(bounds.Left, bounds.Bottom))
    End Sub

    Private Sub View_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs)
      If e.RowIndex < 0 OrElse View.Rows(e.RowIndex).IsNewRow Then Return
      Dim column = ColumnAt(View, e.ColumnIndex)
      If column IsNot Nothing AndAlso (KindOf(column) = ColumnKind.Button OrElse KindOf(column) = ColumnKind.DropDownButton) Then Return
      ' Mono begins editing the cell clicked twice; the record opened then stayed behind the list.
      If View.IsCurrentCellInEditMode Then View.CancelEdit()
      RaiseEvent RowDoubleClick(Me, New GridRow(View.Rows(e.RowIndex)))
    End Sub

    ''' <summary>A button in a child row raises ButtonClick with that row, as the parent grid's buttons do.</summary>
    Private Sub ChildView_CellClick(sender As Object, e As DataGridViewCellEventArgs)
      If e.RowIndex < 0 Then Return
      Dim column = ColumnAt(_childView, e.ColumnIndex)
      If column Is Nothing OrElse KindOf(column) <> ColumnKind.Button Then Return
      Dim row As New GridRow(_childView.Rows(e.RowIndex))
      If IsClickable(column.ControlPermissions, column.IsDataAction, column.RuleColumn, row) Then RaiseEvent ButtonClick(Me, column.ColumnName, row)
    End Sub

    Private Sub ChildView_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs)
      If e.RowIndex < 0 Then Return
      RaiseEvent ChildRowDoubleClick(Me, New GridRow(_childView.Rows(e.RowIndex)))
    End Sub

    ''' <summary>A value the user changed: the row is marked changed, the grid dirty, and the events raised.</summary>
    Private Sub View_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
      If _isBinding OrElse e.RowIndex < 0 OrElse AreEventsSuppressed Then Return
      Dim column = ColumnAt(View, e.ColumnIndex)
      If column Is Nothing Then Return
      Dim row As New GridRow(View.Rows(e.RowIndex))
      Dim dataRow = row.DataRow
      ' Mono commits a cell left in edit mode also when nothing was typed (a list's cell clicked twice, or double-clicked
      ' to open its record, turned the list dirty): the value the edit began with is no change.
      Dim rowView = TryCast(View.Rows(e.RowIndex).DataBoundItem, DataRowView)
      Dim cell = View.Rows(e.RowIndex).Cells(e.ColumnIndex)
      If rowView IsNot Nothing AndAlso Not rowView.IsNew AndAlso cell.IsInEditMode AndAlso Equals(DirectCast(View, GridView).ValueBeforeEdit, cell.Value) Then Return
      Dim changed = If(dataRow Is Nothing, Nothing, DataColumnOf(dataRow.Table, COLUMN_HASCHANGED))
      If changed IsNot Nothing Then dataRow(changed) = True
      ' The change is ended into the row at once (Mono ends a row's edit only when another row becomes current):
      ' the screens copy failed rows with ImportRow, which takes no pending edit. In sorted data the ended row
      ' moves, and Mono rebuilds its rows under the cell being committed: there the row is ended when it is left.
      If rowView IsNot Nothing AndAlso rowView.IsEdit AndAlso Not rowView.IsNew AndAlso rowView.DataView.Sort = "" Then rowView.EndEdit()
      IsDirty = True
      RaiseEvent CellValueChanged(Me, column, row)
      RaiseEvent GridChanged(Me, row)
      ShowSummaries()
    End Sub

    ''' <summary>A tick or a choice from a list counts at once, not only when the cell is left.</summary>
    Private Sub View_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs)
      If View.IsCurrentCellDirty AndAlso (TypeOf View.CurrentCell Is DataGridViewCheckBoxCell OrElse TypeOf View.CurrentCell Is DataGridViewComboBoxCell) Then
        View.CommitEdit(DataGridViewDataErrorContexts.Commit)
      End If
    End Sub

    Private Sub View_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs)
      Dim combo = TryCast(e.Control, DataGridViewComboBoxEditingControl)
      If combo IsNot Nothing Then
        ' Mono raises no CurrentCellDirtyStateChanged: a choice made in the list is committed here.
        RemoveHandler combo.SelectionChangeCommitted, AddressOf Combo_SelectionChangeCommitted
        AddHandler combo.SelectionChangeCommitted, AddressOf Combo_SelectionChangeCommitted
      End If
      Dim text = TryCast(e.Control, DataGridViewTextBoxEditingControl)
      If text IsNot Nothing Then
        RemoveHandler text.TextChanged, AddressOf Editor_TextChanged
        AddHandler text.TextChanged, AddressOf Editor_TextChanged
      End If
      Dim column = ColumnAt(View, View.CurrentCell.ColumnIndex)
      If column Is Nothing Then Return
      RaiseEvent CellEditorInitialised(Me, column, New GridRow(View.CurrentRow))
    End Sub

    Private Sub Combo_SelectionChangeCommitted(sender As Object, e As EventArgs)
      If View.IsCurrentCellInEditMode Then View.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    ''' <summary>
    ''' A value being typed is a change at once (Mono tells the grid of it only when the cell is committed, so the
    ''' lists kept Save greyed until Enter or Tab): the grid turns dirty and GridChanged lets the screen check the
    ''' row with the value typed, also when it is typed away again. The text the editor opens with is no change.
    ''' </summary>
    Private Sub Editor_TextChanged(sender As Object, e As EventArgs)
      If _isBinding OrElse AreEventsSuppressed OrElse Not View.IsCurrentCellInEditMode OrElse Not (IsDirty OrElse IsCurrentCellTyped()) Then Return
      IsDirty = True
      RaiseEvent GridChanged(Me, New GridRow(View.CurrentRow))
    End Sub

    ''' <summary>Whether the current cell is being edited and its text differs from its value.</summary>
    Private Function IsCurrentCellTyped() As Boolean
      Return View.IsCurrentCellInEditMode AndAlso Not Equals(View.CurrentCell.EditedFormattedValue, View.CurrentCell.FormattedValue)
    End Function

    ''' <summary>
    ''' Checks the typed value against the column's rules: a number out of range, too long a text or no number
    ''' at all keeps the user in the cell with the message shown; an empty required cell shows the message.
    ''' </summary>
    Private Sub View_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs)
      If _isBinding OrElse e.RowIndex < 0 Then Return
      Dim column = ColumnAt(View, e.ColumnIndex)
      Dim cell = View.Rows(e.RowIndex).Cells(e.ColumnIndex)
      If column Is Nothing OrElse cell.ReadOnly OrElse View.Rows(e.RowIndex).IsNewRow Then Return
      ' The value typed (Mono passes it already read into the cell's type).
      Dim text = If(TypeOf e.FormattedValue Is DBNull, "", Convert.ToString(e.FormattedValue, CultureInfo.CurrentCulture))
      Dim message = CheckValue(column, text, TypeOf e.FormattedValue Is String)
      cell.ErrorText = If(message, "")
      If message IsNot Nothing AndAlso text.Trim() <> "" Then e.Cancel = True
    End Sub

    Private Sub View_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
      Dim column = ColumnAt(View, e.ColumnIndex)
      Dim cell = View.Rows(e.RowIndex).Cells(e.ColumnIndex)
      If column IsNot Nothing AndAlso Not column.IsRequired Then cell.ErrorText = ""
    End Sub

    Private Sub View_DefaultValuesNeeded(sender As Object, e As DataGridViewRowEventArgs)
      For Each dgvColumn As DataGridViewColumn In View.Columns
        Dim column = TryCast(dgvColumn.Tag, GridColumn)
        If column IsNot Nothing AndAlso column.DefaultValue IsNot Nothing AndAlso dgvColumn.DataPropertyName <> "" Then
          e.Row.Cells(dgvColumn.Index).Value = column.DefaultValue
        End If
      Next
    End Sub

    ''' <summary>
    ''' A row with a TRAFFICLIGHTID takes its light's colours, buttons whose rule column is False are greyed, rows
    ''' flagged deleted are struck through, and the error button column shows "!" on a row with an error.
    ''' </summary>
    Private Sub View_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
      Dim target = DirectCast(sender, DataGridView)
      If e.RowIndex < 0 Then Return
      Dim column = ColumnAt(target, e.ColumnIndex)
      If column Is Nothing Then Return
      Dim row As New GridRow(target.Rows(e.RowIndex))
      If row.DataRow Is Nothing Then Return
      If column.ColumnName = COLUMN_ERRORBUTTON Then
        Dim flag = row.DataRow.Table.Columns.Contains(COLUMN_ERRORFLAG) AndAlso TypeOf row.DataRow(COLUMN_ERRORFLAG) Is Boolean AndAlso CBool(row.DataRow(COLUMN_ERRORFLAG))
        e.Value = If(flag, "!", "")
        e.FormattingApplied = True
      End If
      Dim kind = KindOf(column)
      Dim light = DataColumnOf(row.DataRow.Table, "TRAFFICLIGHTID")
      If light IsNot Nothing AndAlso Not TypeOf row.DataRow(light) Is DBNull AndAlso Settings.WFSV.TrafficLightBGColour IsNot Nothing Then
        e.CellStyle.BackColor = Settings.WFSV.TrafficLightBGColour(Convert.ToInt32(row.DataRow(light)))
        ' A button's caption sits on the button face, not on the light's colour.
        If kind <> ColumnKind.Button AndAlso kind <> ColumnKind.DropDownButton Then e.CellStyle.ForeColor = Settings.WFSV.TrafficLightFGColour(Convert.ToInt32(row.DataRow(light)))
      End If
      Dim comboData As DataTable = Nothing
      If kind = ColumnKind.Combo AndAlso e.Value IsNot Nothing AndAlso Not TypeOf e.Value Is DBNull AndAlso _comboData.TryGetValue(column, comboData) AndAlso comboData IsNot Nothing Then
        ' A look-up cell shows the text of its key (Mono's combo cell shows the key itself).
        Dim keyColumn = DataColumnOf(comboData, column.KeyMember)
        Dim textColumn = DataColumnOf(comboData, column.TextMember)
        If keyColumn IsNot Nothing AndAlso textColumn IsNot Nothing Then
          Dim match = comboData.Rows.Cast(Of DataRow).FirstOrDefault(Function(r) e.Value.Equals(r(keyColumn)))
          If match IsNot Nothing Then
            e.Value = Convert.ToString(match(textColumn))
            e.FormattingApplied = True
          End If
        End If
      End If
      If (kind = ColumnKind.Button OrElse kind = ColumnKind.DropDownButton) AndAlso
         Not IsClickable(column.ControlPermissions, If(kind = ColumnKind.Button, column.IsDataAction, False), column.RuleColumn, row) Then
        e.CellStyle.ForeColor = SystemColors.GrayText
      End If
      Dim deleted = DataColumnOf(row.DataRow.Table, COLUMN_ISDELETED)
      If deleted IsNot Nothing AndAlso TypeOf row.DataRow(deleted) Is Boolean AndAlso CBool(row.DataRow(deleted)) Then
        e.CellStyle.ForeColor = SystemColors.GrayText
        e.CellStyle.Font = New Font(If(e.CellStyle.Font, target.Font), FontStyle.Strikeout)
      End If
    End Sub

    ''' <summary>Shows, in a hierarchical grid, the child rows of the current row.</summary>
    Private Sub FilterChildRows()
      If _childView Is Nothing OrElse _childData Is Nothing Then Return
      Dim childView = TryCast(_childView.DataSource, DataView)
      If childView Is Nothing Then Return
      Dim parent = CurrentRow()
      Dim parentRow = If(parent Is Nothing, Nothing, parent.DataRow)
      Dim parentColumn = If(parentRow Is Nothing, Nothing, DataColumnOf(parentRow.Table, _parentRelationField))
      Dim childColumn = DataColumnOf(_childData, _childRelationField)
      If parentColumn Is Nothing OrElse childColumn Is Nothing OrElse TypeOf parentRow(parentColumn) Is DBNull Then
        childView.RowFilter = "1 = 0"
      Else
        childView.RowFilter = String.Format(CultureInfo.InvariantCulture, "[{0}] = {1}", childColumn.ColumnName,
                                            If(TypeOf parentRow(parentColumn) Is String, "'" & CStr(parentRow(parentColumn)).Replace("'", "''") & "'",
                                               Convert.ToString(parentRow(parentColumn), CultureInfo.InvariantCulture)))
      End If
    End Sub

#End Region

    ''' <summary>
    ''' The DataGridView of the grid. Under Mono, committing the row being added moves the current cell onto the
    ''' fresh empty row, which at once starts adding another row and fails; that second start is skipped. Mono
    ''' may also still take a committed row for one being added, and then leaves the last row of the next data
    ''' out (a reloaded grid showed one row fewer than its data); reloading forgets it.
    ''' </summary>
    Private Class GridView
      Inherits DataGridView

      Private Shared ReadOnly IsMono As Boolean = Type.GetType("Mono.Runtime") IsNot Nothing
      Private Shared ReadOnly NewRowEditingField As FieldInfo = If(IsMono, GetType(DataGridView).GetField("new_row_editing", BindingFlags.NonPublic Or BindingFlags.Instance), Nothing)
      Private Shared ReadOnly PrepareEditingRowMethod As MethodInfo = If(IsMono, GetType(DataGridView).GetMethod("PrepareEditingRow", BindingFlags.NonPublic Or BindingFlags.Instance), Nothing)
      Private Shared ReadOnly SetIsInEditModeMethod As MethodInfo = If(IsMono, GetType(DataGridViewCell).GetMethod("SetIsInEditMode", BindingFlags.NonPublic Or BindingFlags.Instance), Nothing)
      Private Shared ReadOnly FirstColumnField As FieldInfo = If(IsMono, GetType(DataGridView).GetField("first_col_index", BindingFlags.NonPublic Or BindingFlags.Instance), Nothing)
      Private Shared ReadOnly MouseLeftErrorIconMethod As MethodInfo = If(IsMono, GetType(DataGridView).GetMethod("MouseLeftErrorIcon", BindingFlags.NonPublic Or BindingFlags.Instance), Nothing)
      Private _isCommittingNewRow As Boolean
      Private _isAddingRow As Boolean
      Private _isClickOnCurrentCell As Boolean
      Private WithEvents ClickEditTimer As New Timer With {.Interval = SystemInformation.DoubleClickTime}

      Public Sub New()
        If IsMono Then AddHandler HorizontalScrollBar.Scroll, AddressOf HorizontalScrollBar_Scroll
      End Sub

      ''' <summary>
      ''' Mono scrolls by whole columns, from the column its scroll offset falls in, so where the scroll bar's end
      ''' falls in a wide column the last columns stayed out of view (Client Stock Movement History, its filters
      ''' collapsed, never showed Item Qty and View Related). Scrolled into that column, the columns are shown from the
      ''' first from which the rest fit.
      ''' </summary>
      Private Sub HorizontalScrollBar_Scroll(sender As Object, e As ScrollEventArgs)
        Dim shown = CInt(FirstColumnField.GetValue(Me))
        If shown >= Columns.Count OrElse Columns.Cast(Of DataGridViewColumn).Take(shown + 1).Sum(Function(c) c.Width) <= HorizontalScrollBar.Maximum - HorizontalScrollBar.LargeChange + 1 Then Return
        Dim room = ClientSize.Width - If(RowHeadersVisible, RowHeadersWidth, 0) - If(VerticalScrollBar.Visible, VerticalScrollBar.Width, 0)
        Dim first = Columns.Count
        Dim width = 0
        Do While first > 0 AndAlso width + If(Columns(first - 1).Visible, Columns(first - 1).Width, 0) <= room
          first -= 1
          If Columns(first).Visible Then width += Columns(first).Width
        Loop
        If first > shown Then
          FirstColumnField.SetValue(Me, first)
          Invalidate()
        End If
      End Sub

      ''' <summary>The value of the cell whose edit began last, as it began.</summary>
      Friend Property ValueBeforeEdit As Object

      Protected Overrides Sub OnCellBeginEdit(e As DataGridViewCellCancelEventArgs)
        ValueBeforeEdit = Rows(e.RowIndex).Cells(e.ColumnIndex).Value
        ' Mono writes a committed value straight into the row, which in sorted data moved it and rebuilt the rows
        ' under the cell being committed: there the row's edit begins with the cell's, so the row moves when it is left.
        Dim rowView = TryCast(Rows(e.RowIndex).DataBoundItem, DataRowView)
        If IsMono AndAlso rowView IsNot Nothing AndAlso rowView.DataView.Sort <> "" Then rowView.BeginEdit()
        MyBase.OnCellBeginEdit(e)
      End Sub

      Protected Overrides Sub OnCellEndEdit(e As DataGridViewCellEventArgs)
        _isCommittingNewRow = IsMono AndAlso e.RowIndex >= 0 AndAlso e.RowIndex = NewRowIndex
        MyBase.OnCellEndEdit(e)
      End Sub

      Protected Overrides Sub OnCurrentCellChanged(e As EventArgs)
        If CurrentCell IsNot Nothing AndAlso CurrentCell.RowIndex <> NewRowIndex Then _isCommittingNewRow = False
        MyBase.OnCurrentCellChanged(e)
      End Sub

      Protected Overrides Sub OnUserAddedRow(e As DataGridViewRowEventArgs)
        If _isCommittingNewRow Then
          _isCommittingNewRow = False
          Dim source = DataSource
          If IsHandleCreated Then BeginInvoke(New MethodInvoker(Sub() SettleAddedRow(source)))
          Return
        End If
        ' Mono starts adding again from inside a start (when the empty row was the grid's only row) and cancels the
        ' first: one row is added, and it counts as being added.
        If _isAddingRow Then Return
        _isAddingRow = True
        Try
          MyBase.OnUserAddedRow(e)
          Dim added = If(NewRowIndex < 0, Nothing, TryCast(Rows(NewRowIndex).DataBoundItem, DataRowView))
          If IsMono AndAlso added IsNot Nothing AndAlso added.IsNew Then NewRowEditingField.SetValue(Me, True)
        Finally
          _isAddingRow = False
        End Try
      End Sub

      ''' <summary>
      ''' Leaving the row being added before anything is typed: Mono cancelled it and then failed on a cell of the
      ''' removed row ("The specified cell does not belong to this DataGridView") or started adding again and again,
      ''' leaving blank rows. A move within the row keeps it; a move to another row cancels it and shows the empty
      ''' row again (Mono puts the current cell on the row above as it drops the row: a click there does not open
      ''' that cell for typing). In sorted data a changed row is ended before another row becomes current (ended by
      ''' Mono's move, it moved under the move, which then failed on a cell of the rows it replaced), and the move
      ''' goes on to the row chosen, wherever it now is.
      ''' </summary>
      Protected Overrides Function SetCurrentCellAddressCore(columnIndex As Integer, rowIndex As Integer, setAnchorCellAddress As Boolean,
                                                             validateCurrentCell As Boolean, throughMouseClick As Boolean) As Boolean
        If _isClickOnCurrentCell Then throughMouseClick = False
        Dim edited = If(IsMono AndAlso CurrentCell IsNot Nothing AndAlso CurrentCell.RowIndex >= 0 AndAlso rowIndex >= 0 AndAlso rowIndex <> CurrentCell.RowIndex,
                        TryCast(CurrentCell.OwningRow.DataBoundItem, DataRowView), Nothing)
        If edited IsNot Nothing AndAlso Not edited.IsNew AndAlso edited.DataView.Sort <> "" AndAlso edited.IsEdit Then
          Dim target = TryCast(Rows(rowIndex).DataBoundItem, DataRowView)
          If Not EndEdit() Then Return False
          edited.EndEdit()
          If target IsNot Nothing Then rowIndex = Rows.Cast(Of DataGridViewRow).First(Function(r) TryCast(r.DataBoundItem, DataRowView)?.Row Is target.Row).Index
          ' Mono then selects the cell at the row's old place.
          If IsHandleCreated Then BeginInvoke(New MethodInvoker(Sub()
                                                                 ClearSelection()
                                                                 If CurrentCell IsNot Nothing Then CurrentCell.Selected = True
                                                               End Sub))
        End If
        If Not IsMono OrElse rowIndex < 0 OrElse DataSource Is Nothing OrElse CurrentCell Is Nothing OrElse CurrentCell.RowIndex <> NewRowIndex OrElse
           IsCurrentCellInEditMode OrElse Not CBool(NewRowEditingField.GetValue(Me)) Then
          Return MyBase.SetCurrentCellAddressCore(columnIndex, rowIndex, setAnchorCellAddress, validateCurrentCell, throughMouseClick)
        End If
        NewRowEditingField.SetValue(Me, False)
        If rowIndex <> NewRowIndex Then
          CancelAddedRow()
          Return MyBase.SetCurrentCellAddressCore(columnIndex, rowIndex, setAnchorCellAddress, validateCurrentCell, False)
        End If
        _isAddingRow = True
        Try
          Return MyBase.SetCurrentCellAddressCore(columnIndex, rowIndex, setAnchorCellAddress, validateCurrentCell, throughMouseClick)
        Finally
          _isAddingRow = False
          NewRowEditingField.SetValue(Me, True)
        End Try
      End Function

      ''' <summary>
      ''' Mono leaves the committed row pending in the data and its own rows out of step with it, so that typing
      ''' in or leaving the fresh empty row lost the text, left blank rows or failed. Once the commit is over the
      ''' row is ended, the rows read again and the current cell entered afresh: on the empty row this starts
      ''' adding the next row, as a click there does. A click on the empty row that committed the row has already
      ''' opened it for typing, before Mono began adding it (the name typed there was lost on Save): that edit is
      ''' opened again once the row is entered afresh.
      ''' </summary>
      Private Sub SettleAddedRow(source As Object)
        If DataSource IsNot source OrElse CurrentCell Is Nothing Then Return
        Dim isEditing = IsCurrentCellInEditMode
        Dim column = CurrentCell.ColumnIndex
        Dim row = CurrentCell.RowIndex
        Dim manager = DirectCast(BindingContext(DataSource, DataMember), CurrencyManager)
        manager.EndCurrentEdit()
        If IsCurrentCellInEditMode Then CancelEdit()
        manager.Refresh()
        OnDataBindingComplete(New DataGridViewBindingCompleteEventArgs(ComponentModel.ListChangedType.Reset))
        If row >= Rows.Count Then Return
        CurrentCell = Rows(0).Cells(column)
        CurrentCell = Rows(row).Cells(column)
        If isEditing Then BeginEdit(True)
      End Sub

      ''' <summary>Mono ticks a clicked check box only in its editing value and never commits it; it is committed here, as a tick counts at once.</summary>
      Protected Overrides Sub OnCellContentClick(e As DataGridViewCellEventArgs)
        MyBase.OnCellContentClick(e)
        Dim cell = TryCast(CurrentCell, DataGridViewCheckBoxCell)
        If IsMono AndAlso cell IsNot Nothing AndAlso cell.IsInEditMode AndAlso cell.EditingCellValueChanged Then CommitEdit(DataGridViewDataErrorContexts.Commit)
      End Sub

      ''' <summary>Called with no data bound: no row is being added any more.</summary>
      Friend Sub ForgetRowBeingAdded()
        NewRowEditingField?.SetValue(Me, False)
      End Sub

      ''' <summary>
      ''' Mono gives a key pressed in a cell being edited straight to the editing control when that control wants it,
      ''' and a text cell wants nearly every key, so the form never saw it: the screen's shortcuts (F9 in Sales Order
      ''' Details), which work in a field, did nothing there. The form sees such a key first, as it does a field's.
      ''' </summary>
      Protected Overrides Function ProcessKeyPreview(ByRef m As Message) As Boolean
        Dim editor = TryCast(EditingControl, IDataGridViewEditingControl)
        If IsMono AndAlso m.Msg = &H100 AndAlso editor IsNot Nothing AndAlso editor.EditingControlWantsInputKey(CType(m.WParam.ToInt32(), Keys) Or ModifierKeys, False) Then
          Return DirectCast(Parent, Grid).ProcessKeyPreview(m)
        End If
        Return MyBase.ProcessKeyPreview(m)
      End Function

      ''' <summary>
      ''' Mono focuses a clicked grid only while its form holds the focus, and a form loses it when its focused
      ''' button is disabled (Save, Cancel): the grid clicked then stayed without the focus and the screen's
      ''' shortcuts did nothing until a field was clicked. A click focuses the grid, as it does in .NET.
      ''' Mono also commits the cell being edited before the click moves: the empty row opened for typing (F3 in
      ''' Sales Order Details) and left for another row untyped became a blank row. Its edit is cancelled first, as
      ''' Escape does, so the move drops the row, and the screen then checks its rows again without it (a name typed
      ''' there and erased had left Save greyed). A click on another cell of that row, untyped, committed the edit too: the row
      ''' became a blank line counted as typed (Sales Order Details dirty, F1 and Escape inert); its editor is closed without
      ''' the commit, so the move stays in the row still being added, untouched.
      ''' Mono opens the editor of the current cell as soon as it is clicked, so the second click of a double-click
      ''' there went to the editor and the record never opened (a list's first cell, current when it loads). The edit
      ''' of a clicked current cell begins once the double-click time has passed without a second click.
      ''' </summary>
      Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        If Not ContainsFocus Then Focus()
        Dim hit = HitTest(e.X, e.Y)
        Dim isRowDropped = hit.Type = DataGridViewHitTestType.Cell AndAlso hit.RowIndex <> NewRowIndex AndAlso IsEditingUntypedNewRow()
        If isRowDropped Then CancelEdit()
        If hit.Type = DataGridViewHitTestType.Cell AndAlso hit.RowIndex = NewRowIndex AndAlso IsEditingUntypedNewRow() Then CloseEditorUncommitted()
        ClickEditTimer.Stop()
        Dim cell = CurrentCell
        _isClickOnCurrentCell = IsMono AndAlso hit.Type = DataGridViewHitTestType.Cell AndAlso hit.RowIndex <> NewRowIndex AndAlso cell IsNot Nothing AndAlso
                                cell.RowIndex = hit.RowIndex AndAlso cell.ColumnIndex = hit.ColumnIndex AndAlso cell.EditType IsNot Nothing
        Dim isEditDeferred = _isClickOnCurrentCell AndAlso e.Clicks = 1
        MyBase.OnMouseDown(e)
        _isClickOnCurrentCell = False
        If isRowDropped Then DirectCast(Parent, Grid).RaiseGridChanged()
        If isEditDeferred Then
          ClickEditTimer.Tag = cell
          ClickEditTimer.Start()
        End If
      End Sub

      Private Sub ClickEditTimer_Tick(sender As Object, e As EventArgs) Handles ClickEditTimer.Tick
        ClickEditTimer.Stop()
        If Focused AndAlso CurrentCell Is ClickEditTimer.Tag AndAlso Not IsCurrentCellInEditMode Then BeginEdit(True)
      End Sub

      ''' <summary>
      ''' Escape in the empty row opened for typing with nothing typed (or all of it erased): Mono dropped the row but began
      ''' adding it again at once, a blank row once the grid was left, and the screen kept the check it made of the text
      ''' erased (Titles: Save greyed for the names typed before). The row is dropped as a move to the row above drops
      ''' it, and the screen checks its rows again with that row current (not the empty row, which its check finds blank).
      ''' With no row above (F3 on an order without lines), Mono's Escape failed and ended the program: the row is dropped
      ''' as leaving the grid drops it. The grid then takes the focus the closed editor held, so the shortcuts (F1) work on.
      ''' Tab there committed the edit, a blank line counted as typed: its editor is closed without the commit, as a click on
      ''' another cell of the row closes it, and the grid takes the focus.
      ''' Escape in any other cell being edited puts its value back as .NET does, but Mono left no control with the focus (Alt+C
      ''' in Product Sub Categories, or a letter typed, did nothing): there too the grid takes the focus back.
      ''' </summary>
      Protected Overrides Function ProcessDataGridViewKey(e As KeyEventArgs) As Boolean
        Dim above = NewRowIndex - 1
        If e.KeyCode = Keys.Tab AndAlso IsEditingUntypedNewRow() Then
          CloseEditorUncommitted()
          Focus()
        End If
        If e.KeyData = Keys.Escape AndAlso IsCurrentCellInEditMode AndAlso Not IsEditingUntypedNewRow() Then
          Dim isProcessed = MyBase.ProcessDataGridViewKey(e)
          Focus()
          Return isProcessed
        End If
        If e.KeyData <> Keys.Escape OrElse Not IsEditingUntypedNewRow() Then Return MyBase.ProcessDataGridViewKey(e)
        If above < 0 Then
          DropUntypedNewRow()
        Else
          Dim column = CurrentCell.ColumnIndex
          CancelEdit()
          CurrentCell = Rows(above).Cells(column)
          DirectCast(Parent, Grid).RaiseGridChanged()
        End If
        Focus()
        Return True
      End Function

      ''' <summary>Whether the cell being edited is on the empty row with nothing typed (Mono began adding the row on entry).</summary>
      Friend Function IsEditingUntypedNewRow() As Boolean
        Return IsMono AndAlso IsCurrentCellInEditMode AndAlso CurrentCell.RowIndex = NewRowIndex AndAlso DirectCast(Parent, Grid).CurrentRow() Is Nothing
      End Function

      ''' <summary>
      ''' The grid left (for a tab, a field, Save) with the empty row open for typing and nothing typed: Mono committed
      ''' it as a blank row. The edit and the row Mono began adding are cancelled instead, as a move to another row does: the
      ''' editor is closed as Mono's CancelEdit closes it, without that CancelEdit, which drops the row and starts adding it
      ''' again at once and failed where it was the grid's only row (F1 right after F3 on an order without lines closed
      ''' Sales Order Details). The screen then checks its rows again without it, as after a click on another row (a name typed
      ''' there and erased had left Save greyed). The row Mono began adding and left untyped without an editor (a click into
      ''' its cell) is cancelled too: Mono's leaving ended it as a blank row in the data.
      ''' </summary>
      Protected Overrides Sub OnLeave(e As EventArgs)
        If IsEditingUntypedNewRow() Then
          DropUntypedNewRow()
        ElseIf IsMono AndAlso CurrentCell IsNot Nothing AndAlso CurrentCell.RowIndex = NewRowIndex AndAlso CBool(NewRowEditingField.GetValue(Me)) AndAlso DirectCast(Parent, Grid).CurrentRow() Is Nothing Then
          CancelAddedRow()
        End If
        MyBase.OnLeave(e)
      End Sub

      ''' <summary>Mono hides the tip of an error icon only when the mouse moves on inside the grid: it stayed on screen, over other screens.</summary>
      Protected Overrides Sub OnMouseLeave(e As EventArgs)
        If IsMono Then MouseLeftErrorIconMethod.Invoke(Me, {Nothing})
        MyBase.OnMouseLeave(e)
      End Sub

      ''' <summary>Mono raises CellDoubleClick only on a cell: a row's header double-clicked opened nothing. .NET raises it there too, and the row opens.</summary>
      Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
        MyBase.OnMouseDoubleClick(e)
        Dim hit = HitTest(e.X, e.Y)
        Dim grid = TryCast(Parent, Grid)
        If IsMono AndAlso hit.Type = DataGridViewHitTestType.RowHeader AndAlso grid?.View Is Me Then grid.View_CellDoubleClick(Me, New DataGridViewCellEventArgs(-1, hit.RowIndex))
      End Sub

      ''' <summary>Closes the editor of the untyped empty row and cancels the row, without Mono's CancelEdit (see OnLeave).</summary>
      Friend Sub DropUntypedNewRow()
        CloseEditorUncommitted()
        If CBool(NewRowEditingField.GetValue(Me)) Then CancelAddedRow()
        DirectCast(Parent, Grid).RaiseGridChanged()
      End Sub

      ''' <summary>Closes the current cell's editor without committing what it holds.</summary>
      Private Sub CloseEditorUncommitted()
        SetIsInEditModeMethod.Invoke(CurrentCell, {False})
        CurrentCell.DetachEditingControl()
      End Sub

      ''' <summary>Cancels the row Mono began adding and shows the empty row again.</summary>
      Private Sub CancelAddedRow()
        NewRowEditingField.SetValue(Me, False)
        DirectCast(BindingContext(DataSource, DataMember), CurrencyManager).CancelCurrentEdit()
        PrepareEditingRowMethod.Invoke(Me, {False, False})
      End Sub

    End Class

    ''' <summary>The cell of a number column: it reads numbers typed with group separators, currency symbol or "%".</summary>
    Private Class NumberCell
      Inherits DataGridViewTextBoxCell

      Public Overrides Function ParseFormattedValue(formattedValue As Object, cellStyle As DataGridViewCellStyle,
                                                    formattedValueTypeConverter As ComponentModel.TypeConverter,
                                                    valueTypeConverter As ComponentModel.TypeConverter) As Object
        Dim text = TryCast(formattedValue, String)
        If text Is Nothing OrElse ValueType Is Nothing Then Return MyBase.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter)
        If text.Trim() = "" Then Return DBNull.Value
        Dim number = ParseNumber(text, cellStyle.Format)
        If Not number.HasValue Then Throw New FormatException(String.Format("{0} is not a number.", text))
        Dim target = If(Nullable.GetUnderlyingType(ValueType), ValueType)
        If target Is GetType(Object) OrElse target Is GetType(String) Then Return number.Value
        Return Convert.ChangeType(number.Value, target, CultureInfo.CurrentCulture)
      End Function

    End Class

    ''' <summary>
    ''' The cell of a text column: an empty text is no value (the data's null), as .NET reads it. Mono read it as "",
    ''' so an empty note opened and left untyped changed the row and was saved as "".
    ''' </summary>
    Private Class TextCell
      Inherits DataGridViewTextBoxCell

      Public Overrides Function ParseFormattedValue(formattedValue As Object, cellStyle As DataGridViewCellStyle,
                                                    formattedValueTypeConverter As ComponentModel.TypeConverter,
                                                    valueTypeConverter As ComponentModel.TypeConverter) As Object
        If Equals(formattedValue, cellStyle.NullValue) Then Return cellStyle.DataSourceNullValue
        Return MyBase.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter)
      End Function

    End Class

    ''' <summary>
    ''' The cell of a look-up column. Mono's combo cell takes the text chosen for the key itself ("... is not a
    ''' valid value for Int32") and opens its list on the first item: the text is read back to its key here, and
    ''' the list opens on the cell's own value.
    ''' </summary>
    Private Class ComboCell
      Inherits DataGridViewComboBoxCell

      Public Overrides Function ParseFormattedValue(formattedValue As Object, cellStyle As DataGridViewCellStyle,
                                                    formattedValueTypeConverter As ComponentModel.TypeConverter,
                                                    valueTypeConverter As ComponentModel.TypeConverter) As Object
        Dim list = TryCast(DataSource, DataTable)
        Dim text = TryCast(formattedValue, String)
        Dim keyColumn = DataColumnOf(list, ValueMember)
        Dim textColumn = DataColumnOf(list, DisplayMember)
        If text Is Nothing OrElse keyColumn Is Nothing OrElse textColumn Is Nothing Then
          Return MyBase.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter)
        End If
        If text = "" Then Return DBNull.Value
        Dim match = list.Rows.Cast(Of DataRow).FirstOrDefault(Function(r) Convert.ToString(r(textColumn)) = text)
        Return If(match Is Nothing, MyBase.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter), match(keyColumn))
      End Function

      Public Overrides Sub InitializeEditingControl(rowIndex As Integer, initialFormattedValue As Object, dataGridViewCellStyle As DataGridViewCellStyle)
        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
        Dim editor = TryCast(DataGridView.EditingControl, ComboBox)
        If editor Is Nothing OrElse editor.DataSource Is Nothing Then Return
        Dim value = GetValue(rowIndex)
        If value Is Nothing OrElse TypeOf value Is DBNull Then editor.SelectedIndex = -1 Else editor.SelectedValue = value
      End Sub

    End Class

  End Class

End Namespace
