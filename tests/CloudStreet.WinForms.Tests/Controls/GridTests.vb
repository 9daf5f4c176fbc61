Imports System.Globalization
Imports System.Threading
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Security
Imports Telerik.WinControls.UI

''' <summary>
''' The grid of an editable list screen (Product_Flag/List, ProductPrice/List): which rows it marks changed,
''' the error text it shows, the rules it checks while typing and the totals in its footer.
''' </summary>
Public Class GridTests

  ''' <summary>
  ''' The grid reads its columns from this structure's shared properties; xUnit builds a new class
  ''' instance for each test, so the constructor reassigns them every time and a test that alters
  ''' one (the permission test alters Qty) does not carry that into the next.
  ''' </summary>
  Friend Structure Grid_Columns
    Public Shared Property COLUMN_HASCHANGED As GridColumn
    Public Shared Property COLUMN_ISDELETED As GridColumn
    Public Shared Property COLUMN_ERRORFLAG As GridColumn
    Public Shared Property COLUMN_ERRORTEXT As GridColumn
    Public Shared Property ProductID As GridColumn
    Public Shared Property ProductName As GridColumn
    Public Shared Property Qty As GridColumn
    Public Shared Property DeliveredButton As GridColumn
  End Structure

  Public Sub New()
    ' The thread culture is fixed to en-GB so that parsing typed numbers and the "n0" format give
    ' the same text everywhere; "Qty: 9" and the range messages below depend on it.
    Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo("en-GB")
    Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Hidden)
    Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Hidden)
    Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Hidden)
    Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Hidden)
    ' PRODUCTID is designed Invisible, so the permission test expects its view column hidden
    ' whatever the grid's own permission is.
    Grid_Columns.ProductID = New GridColumn("PRODUCTID", ColumnType.DBKey_NotReassiged, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Invisible)
    ' Pinned left and designed ReadOnly; the trailing 10 is the length CheckValue enforces, so the
    ' 11-character "Chateauneuf" fails with "at most 10 characters".
    Grid_Columns.ProductName = New GridColumn("PRODUCTNAME", ColumnType.String, "Product", Nothing, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, True, 10)
    ' Lower case on purpose: the grid finds the data column QTY without regard to case.
    Grid_Columns.Qty = New GridColumn("qty", ColumnType.Numeric, "Qty", 60, PinnedColumnPosition.None, PermissionType.Full, False, False, False, True, Nothing, 0, 100, Nothing,
                                      ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
    ' A read-only button column pinned right; the traffic-light test formats one of its cells to
    ' check that its caption keeps its own colour.
    Grid_Columns.DeliveredButton = New GridColumn("GRID_DELIVEREDBUTTON", ColumnType.Button, "Delivered >>", 100, PinnedColumnPosition.Right, PermissionType.ReadOnly)
  End Sub

  ''' <summary>
  ''' Three rows with quantities 12, 6 and 3; the flag columns get default values before any row is
  ''' added, so Rows.Add with three values leaves them False and "" instead of DBNull, which the
  ''' Field(Of Boolean) reads in the asserts would fail on.
  ''' </summary>
  Private Shared Function NewData() As DataTable
    Dim dt As New DataTable()
    dt.Columns.Add("PRODUCTID", GetType(Integer))
    dt.Columns.Add("PRODUCTNAME", GetType(String))
    dt.Columns.Add("QTY", GetType(Integer))
    dt.Columns.Add("COLUMN_HASCHANGED", GetType(Boolean)).DefaultValue = False
    dt.Columns.Add("COLUMN_ISDELETED", GetType(Boolean)).DefaultValue = False
    dt.Columns.Add("COLUMN_ERRORFLAG", GetType(Boolean)).DefaultValue = False
    dt.Columns.Add("COLUMN_ERRORTEXT", GetType(String)).DefaultValue = ""
    dt.Rows.Add(1, "Claret", 12)
    dt.Rows.Add(2, "Rioja", 6)
    dt.Rows.Add(3, "Chablis", 3)
    Return dt
  End Function

  ''' <summary>
  ''' Initialise is called before RefreshGrid, the same order the form-hosted tests use; this grid
  ''' is never placed on a form, so tests built on it check state that needs no window.
  ''' </summary>
  Private Shared Function NewGrid(data As DataTable) As Grid
    Dim grid As New Grid("Grid", GetType(Grid_Columns), "PRODUCTNAME", PermissionType.Full, False, False, False, False, False, False, Nothing, False, Nothing, Nothing, Nothing, False, False)
    grid.Initialise()
    grid.RefreshGrid(data, Nothing)
    Return grid
  End Function

  <Fact>
  Public Sub AnEditMarksOnlyItsRowChangedAndTheGridDirty()
    Dim data = NewData()
    Dim grid = NewGrid(data)
    ' changedRow keeps the last row passed to GridChanged, so the assert reads the value the grid
    ' reported rather than the cell.
    Dim changedRow As GridRow = Nothing
    AddHandler grid.GridChanged, Sub(sender, row) changedRow = row
    Assert.False(grid.IsDirty)

    ' The value is set on the cell itself, with no editor open; the test expects that alone to
    ' reach the data row and raise GridChanged.
    grid.View.Rows(1).Cells("qty").Value = 8

    Assert.True(grid.IsDirty)
    Assert.Equal(8, CInt(changedRow.Value(Grid_Columns.Qty)))
    ' Only the second row, Rioja, changed from 6 to 8, so only it has COLUMN_HASCHANGED True; rows
    ' 0 and 2 keep the False default from NewData.
    Assert.Equal({False, True, False}, data.AsEnumerable.Select(Function(r) r.Field(Of Boolean)("COLUMN_HASCHANGED")).ToArray())
  End Sub

  <Fact>
  Public Sub ARowTypedIntoTheEmptyRowIsAddedToTheDataAsChanged()
    Dim data = NewData()
    ' Unlike NewGrid, the twelfth argument is True; with it the view shows one more row than the
    ' data (4 for 3, as later tests assert), and that trailing empty row is addressed here as
    ' Rows.Count - 1.
    Dim grid As New Grid("Grid", GetType(Grid_Columns), "PRODUCTNAME", PermissionType.Full, False, False, False, False, False, False, Nothing, True, Nothing, Nothing, Nothing, False, False)
    ' The grid is hosted on a shown form so the view has a window and can open editing controls.
    Using form As New System.Windows.Forms.Form() With {.Size = New Size(600, 400)}
      grid.Dock = System.Windows.Forms.DockStyle.Fill
      form.Controls.Add(grid)
      form.Show()
      grid.Initialise()
      grid.RefreshGrid(data, Nothing)
      Dim view = grid.View
      view.CurrentCell = view.Rows(view.Rows.Count - 1).Cells("qty")
      ' While the current cell sits on the empty row and nothing is typed, CurrentRow(False) gives
      ' Nothing.
      Assert.Null(grid.CurrentRow(False))

      view.BeginEdit(True)
      ' Setting the editor's Text and marking the cell dirty does what a keystroke would; EndEdit
      ' commits "4" and moving to row 0 leaves the new row so it is added to the data.
      view.EditingControl.Text = "4"
      view.NotifyCurrentCellDirty(True)
      view.EndEdit()
      view.CurrentCell = view.Rows(0).Cells("qty")

      ' Three rows from NewData plus the typed one make 4, and the new row is at index 3 with QTY
      ' 4 and marked changed.
      Assert.Equal(4, data.Rows.Count)
      Assert.Equal(4, data.Rows(3).Field(Of Integer)("QTY"))
      Assert.True(data.Rows(3).Field(Of Boolean)("COLUMN_HASCHANGED"))
      Assert.True(grid.IsDirty)
    End Using
  End Sub

  <Fact>
  Public Sub ARowStillBeingTypedWhenSaveIsClickedReachesTheData()
    Dim data = NewData()
    Dim grid As New Grid("Grid", GetType(Grid_Columns), "PRODUCTNAME", PermissionType.Full, False, False, False, False, False, False, Nothing, True, Nothing, Nothing, Nothing, False, False)
    Using form As New System.Windows.Forms.Form() With {.Size = New Size(600, 400)}
      Dim saveButton As New System.Windows.Forms.Button() With {.Dock = System.Windows.Forms.DockStyle.Bottom}
      grid.Dock = System.Windows.Forms.DockStyle.Fill
      form.Controls.Add(grid)
      form.Controls.Add(saveButton)
      form.Show()
      grid.Initialise()
      grid.RefreshGrid(data, Nothing)
      Dim view = grid.View
      ' The grid takes the focus first so that focus truly leaves it when the button is focused
      ' below.
      grid.Focus()
      view.CurrentCell = view.Rows(view.Rows.Count - 1).Cells("qty")
      view.BeginEdit(True)
      view.EditingControl.Text = "4"
      ' Unlike the previous test, the edit is neither ended nor the row left before focus moves
      ' away.
      view.NotifyCurrentCellDirty(True)

      ' Moving the focus to the button is the only trigger here; the grid must commit the pending
      ' "4" and add the row as it loses focus.
      saveButton.Focus()

      Assert.Equal(4, data.Rows.Count)
      Assert.Equal(4, data.Rows(3).Field(Of Integer)("QTY"))
      Assert.True(data.Rows(3).Field(Of Boolean)("COLUMN_HASCHANGED"))
    End Using
  End Sub

  ''' <summary>The empty row opened for typing (F3 in Sales Order Details) and left untouched, for another row or another control, adds nothing.</summary>
  <Fact>
  Public Sub AnInsertedRowLeftUntypedAddsNothing()
    Dim data = NewData()
    Dim grid As New Grid("Grid", GetType(Grid_Columns), "PRODUCTNAME", PermissionType.Full, False, False, False, False, False, False, Nothing, True, Nothing, Nothing, Nothing, False, False)
    Using form As New System.Windows.Forms.Form() With {.Size = New Size(600, 400)}
      grid.Dock = System.Windows.Forms.DockStyle.Fill
      form.Controls.Add(grid)
      form.Show()
      grid.Initialise()
      grid.RefreshGrid(data, Nothing)
      ' InsertRow opens the empty row in edit mode, as the assert that follows checks, before any
      ' handler is attached.
      grid.InsertRow()
      Assert.True(grid.View.IsCurrentCellInEditMode)
      Dim changedRow As GridRow = Nothing
      ' If(row, changedRow) keeps an earlier row when the event passes Nothing, so changedRow
      ' stays Nothing only if no raise ever carries a row.
      AddHandler grid.GridChanged, Sub(sender, row) changedRow = If(row, changedRow)

      ' The display rectangle of the qty cell in view row 2 (Chablis); the click is aimed at its
      ' centre using integer division.
      Dim bounds = grid.View.GetCellDisplayRectangle(grid.View.Columns("qty").Index, 2, False)
      Dim click As New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, bounds.Left + bounds.Width \ 2, bounds.Top + bounds.Height \ 2, 0)
      For Each name In {"OnMouseDown", "OnMouseUp"}
        ' OnMouseDown and OnMouseUp are protected, so they are called through reflection to
        ' produce a click without moving the real pointer.
        GetType(System.Windows.Forms.DataGridView).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid.View, {click})
      Next

      ' After the click, row 2 is current, the data still has 3 rows, the view still 4 (3 plus the
      ' empty row), nothing was reported changed and no editor is open.
      Assert.Equal(2, grid.View.CurrentCell.RowIndex)
      Assert.Equal(3, data.Rows.Count)
      Assert.Equal(4, grid.View.Rows.Count)
      Assert.False(grid.IsDirty)
      Assert.Null(changedRow)
      Assert.False(grid.View.IsCurrentCellInEditMode)

      ' Left for another control (a tab, a field, Save) instead.
      Dim saveButton As New System.Windows.Forms.Button() With {.Dock = System.Windows.Forms.DockStyle.Bottom}
      ' The button is added only now, so the first half ran with the grid as the form's only
      ' control.
      form.Controls.Add(saveButton)
      ' A second untouched inserted row is left by moving the focus, not by a click; again no row
      ' may reach the data and the grid stays clean.
      grid.InsertRow()
      saveButton.Focus()

      Assert.Equal(3, data.Rows.Count)
      Assert.False(grid.IsDirty)
      Assert.Null(changedRow)
    End Using
  End Sub

  ''' <summary>A tab clicked while a value is still typed into the grid: the value is taken, the screen turns dirty and holds the tab back.</summary>
  <Fact>
  Public Sub AValueStillBeingTypedIsTakenBeforeATabIsChosen()
    ' Two tabs with SalesOrderLine chosen at the start; the grid is added to the form beside the
    ' tab strip's dock.
    Dim lines As New CloudStreet.WinForms.Layout.Tabs.Tab With {.Name = "SalesOrderLine"}
    Dim main As New CloudStreet.WinForms.Layout.Tabs.Tab With {.Name = "Main"}
    Dim tabs As New CloudStreet.WinForms.Layout.Tabs.TabStrip(New List(Of CloudStreet.WinForms.Layout.Tabs.Tab) From {lines, main}, "SalesOrderLine")
    Dim grid = NewGrid(NewData())
    ' Any change the grid reports sets Main's modal permission to View; the assert below shows
    ' that this keeps the strip from choosing Main.
    AddHandler grid.GridChanged, Sub(sender, row) main.ControlPermissions.ModalPermissionType = PermissionType.View
    Using form As New System.Windows.Forms.Form() With {.Size = New Size(600, 400)}
      form.Controls.Add(grid)
      form.Controls.Add(tabs.TabDock)
      form.Show()
      grid.Focus()
      grid.View.CurrentCell = grid.View.Rows(1).Cells("qty")
      grid.View.BeginEdit(True)
      grid.View.EditingControl.Text = "9"
      ' "9" is typed into Rioja's qty and marked dirty but not committed.
      grid.View.NotifyCurrentCellDirty(True)

      ' Clicking Main's header must first commit the pending edit, so GridChanged runs and sets
      ' View before the strip checks whether Main can be chosen.
      main.Header.PerformClick()

      Assert.Equal("SalesOrderLine", tabs.SelectedTab)
      Assert.True(grid.IsDirty)
    End Using
  End Sub

  <Fact>
  Public Sub AKeyPressedInACellBeingEditedReachesTheFormAsAFieldsDoes()
    Dim grid = NewGrid(NewData())
    Dim pressed As New List(Of System.Windows.Forms.Keys)
    ' KeyPreview makes the form's KeyDown see keys before the focused control does; each key seen
    ' is recorded in pressed.
    Using form As New System.Windows.Forms.Form() With {.Size = New Size(600, 400), .KeyPreview = True}
      AddHandler form.KeyDown, Sub(sender, e) pressed.Add(e.KeyCode)
      grid.Dock = System.Windows.Forms.DockStyle.Fill
      form.Controls.Add(grid)
      form.Show()
      grid.View.CurrentCell = grid.View.Rows(0).Cells("qty")
      grid.View.BeginEdit(True)
      ' During editing the keyboard focus is in the editing control, so the key message is sent to
      ' it, not to the view.
      Dim editor = grid.View.EditingControl

      ' F9 pressed in the cell, as the message loop hands it to the focused editing control.
      GetType(System.Windows.Forms.Control).GetMethod("ProcessKeyMessage", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
        Invoke(editor, {System.Windows.Forms.Message.Create(editor.Handle, &H100, New IntPtr(CInt(System.Windows.Forms.Keys.F9)), IntPtr.Zero)})

      ' &H100 is WM_KEYDOWN; Assert.Single proves F9 reached the form exactly once, neither
      ' swallowed by the editor nor raised twice.
      Assert.Equal(System.Windows.Forms.Keys.F9, Assert.Single(pressed))
    End Using
  End Sub

  ''' <summary>
  ''' Escape in a cell being edited (a name in Product Sub Categories) puts the value back and leaves the focus in the grid,
  ''' as .NET does: under Mono no control had the focus then, and Alt+C (Cancel) or a letter typed next did nothing.
  ''' </summary>
  <Fact>
  Public Sub EscapeInACellBeingEditedLeavesTheFocusInTheGrid()
    Dim data = NewData()
    Dim grid = NewGrid(data)
    Using form As New System.Windows.Forms.Form() With {.Size = New Size(600, 400)}
      grid.Dock = System.Windows.Forms.DockStyle.Fill
      form.Controls.Add(grid)
      form.Show()
      grid.Focus()
      grid.View.CurrentCell = grid.View.Rows(1).Cells("qty")
      grid.View.BeginEdit(True)
      Dim editor = grid.View.EditingControl
      ' The editor takes the focus, as it has for a user typing, so the focus check after Escape
      ' is meaningful.
      editor.Focus()
      editor.Text = "9"
      grid.View.NotifyCurrentCellDirty(True)

      ' Escape, as the message loop hands it to the focused editing control.
      Dim message = System.Windows.Forms.Message.Create(editor.Handle, &H100, New IntPtr(CInt(System.Windows.Forms.Keys.Escape)), IntPtr.Zero)
      ' PreProcessMessage gives the dialog-key handling of the editor and its parents the first
      ' chance at Escape; only if none handles it does the message go to the editor's WndProc, the
      ' order the message loop uses.
      If Not editor.PreProcessMessage(message) Then
        GetType(System.Windows.Forms.Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(editor, {message})
      End If
      ' DoEvents runs any messages posted while the edit was cancelled before the focus is
      ' checked.
      System.Windows.Forms.Application.DoEvents()

      Assert.False(grid.View.IsCurrentCellInEditMode)
      ' Rioja's qty is still its original 6: the "9" was discarded, not committed.
      Assert.Equal(6, data.Rows(1).Field(Of Integer)("QTY"))
      Assert.True(grid.View.Focused)
    End Using
  End Sub

  <Fact>
  Public Sub ADoubleClickOnARowsHeaderOpensTheRow()
    ' Sales Orders: under Mono the order whose row header was double-clicked did not open.
    Dim grid = NewGrid(NewData())
    Dim opened As String = Nothing
    AddHandler grid.RowDoubleClick, Sub(sender, row) opened = row.DataRow.Field(Of String)("PRODUCTNAME")
    Using form As New System.Windows.Forms.Form() With {.Size = New Size(600, 400)}
      grid.Dock = System.Windows.Forms.DockStyle.Fill
      form.Controls.Add(grid)
      form.Show()
      ' Column index -1 addresses the row header, here of view row 1, Rioja.
      Dim header = grid.View.GetCellDisplayRectangle(-1, 1, False)
      ' OnMouseDoubleClick is sent with a click count of 2 at the header's centre, as the view
      ' would receive a real double click.
      GetType(System.Windows.Forms.DataGridView).GetMethod("OnMouseDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
        Invoke(grid.View, {New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 2, header.Left + header.Width \ 2, header.Top + header.Height \ 2, 0)})

      ' opened reads PRODUCTNAME from the DataRow of the row the grid passed, so "Rioja" shows the
      ' right row was opened.
      Assert.Equal("Rioja", opened)
    End Using
  End Sub

  <Fact>
  Public Sub ADoubleClickThatOpensTheRecordOrAClickLeftUnchangedLeavesTheGridUnchanged()
    Dim data = NewData()
    Dim grid = NewGrid(data)
    Using form As New System.Windows.Forms.Form() With {.Size = New Size(600, 400)}
      Dim record As New System.Windows.Forms.TextBox() With {.Dock = System.Windows.Forms.DockStyle.Bottom}
      grid.Dock = System.Windows.Forms.DockStyle.Fill
      form.Controls.Add(grid)
      form.Controls.Add(record)
      form.Show()
      ' Opening the record moves the focus to the text box; the grid must not treat the double
      ' click that did so as an edit.
      AddHandler grid.RowDoubleClick, Sub(sender, row) record.Focus()
      Dim view = grid.View
      grid.Focus()
      Dim bounds = view.GetCellDisplayRectangle(view.Columns("qty").Index, 1, False)
      ' click(n) sends down then up with click count n; click(1), click(2) and then
      ' OnCellDoubleClick is the order a real double click arrives in.
      Dim click = Sub(clicks As Integer)
                    Dim e As New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, clicks, bounds.Left + bounds.Width \ 2, bounds.Top + bounds.Height \ 2, 0)
                    For Each name In {"OnMouseDown", "OnMouseUp"}
                      GetType(System.Windows.Forms.DataGridView).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(view, {e})
                    Next
                  End Sub
      Dim doubleClick = Sub() GetType(System.Windows.Forms.DataGridView).GetMethod("OnCellDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                          Invoke(view, {New System.Windows.Forms.DataGridViewCellEventArgs(view.Columns("qty").Index, 1)})
      click(1)
      click(2)
      doubleClick()

      ' First round, qty not yet current: neither dirty nor marked changed, and the focus went to
      ' the record.
      Assert.False(grid.IsDirty)
      Assert.True(record.Focused)
      Assert.False(data.Rows(1).Field(Of Boolean)("COLUMN_HASCHANGED"))

      ' The cell, current now, double-clicked: an editor opened by the first click would take the second.
      grid.Focus()
      ' Second round: row 1's qty is now the current cell, so the first click could start an
      ' editor; the assert checks that none is open before the second click.
      click(1)
      Assert.False(view.IsCurrentCellInEditMode)
      click(2)
      doubleClick()
      Assert.True(record.Focused)

      ' A click on the current cell begins editing it too; leaving it as it was is no change.
      grid.Focus()
      click(1)
      ' Third round: a single click on the current cell opens its editor only after a delay, so
      ' the loop pumps messages until edit mode starts or 3 seconds pass.
      Dim waited = Stopwatch.StartNew()
      Do Until view.IsCurrentCellInEditMode OrElse waited.ElapsedMilliseconds > 3000
        System.Windows.Forms.Application.DoEvents()
      Loop
      Assert.True(view.IsCurrentCellInEditMode)
      ' The focus leaves with the value still 6, which must count as no change.
      record.Focus()

      Assert.False(grid.IsDirty)
      Assert.False(data.Rows(1).Field(Of Boolean)("COLUMN_HASCHANGED"))
    End Using
  End Sub

  ''' <summary>A line's empty note (Sales Lines) opened for typing and left with nothing typed: no change, and the note stays empty (DBNull), not "".</summary>
  <Fact>
  Public Sub AnEmptyTextCellLeftEmptyIsNoChange()
    ' Each test using a shared column set assigns its properties before building the grid, so no
    ' earlier test's columns remain in it.
    Removable_Columns.ProductName = New GridColumn("PRODUCTNAME", ColumnType.String, "Product")
    Removable_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X")
    Dim data = NewData()
    ' Row 1's name is DBNull, the value that must survive an edit that types nothing.
    data.Rows(1)("PRODUCTNAME") = DBNull.Value
    Dim grid As New Grid("Grid", GetType(Removable_Columns), "PRODUCTNAME", PermissionType.Full, False, False, False, False, False, False, Nothing, False, Nothing, Nothing, Nothing, False, False)
    Using form As New System.Windows.Forms.Form() With {.Size = New Size(600, 400)}
      grid.Dock = System.Windows.Forms.DockStyle.Fill
      form.Controls.Add(grid)
      form.Show()
      grid.Initialise()
      grid.RefreshGrid(data, Nothing)
      Dim view = grid.View
      grid.Focus()
      view.CurrentCell = view.Rows(1).Cells("PRODUCTNAME")
      view.BeginEdit(True)

      ' The editor opened on the null shows empty text; ending the edit with that text must
      ' neither write "" nor make the grid dirty.
      view.EndEdit()

      Assert.False(grid.IsDirty)
      Assert.True(data.Rows(1).IsNull("PRODUCTNAME"))
    End Using
  End Sub

  <Fact>
  Public Sub AColumnShowsNoMoreThanItsDesignAllows()
    Dim grid = NewGrid(NewData())
    ' The grid is given Enabled, yet each column stays within its own design: PRODUCTID
    ' (Invisible) hidden, PRODUCTNAME (ReadOnly) read-only, qty (Full) editable.
    grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
    grid.ApplyPermissionType()

    Assert.False(grid.View.Columns("PRODUCTID").Visible)
    Assert.True(grid.View.Columns("PRODUCTNAME").ReadOnly)
    Assert.False(grid.View.Columns("qty").ReadOnly)
    ' Setting the column's own modal permission and applying it on the column alone updates the
    ' view column, with no grid-wide ApplyPermissionType; the constructor rebuilds Qty for the
    ' next test.
    Grid_Columns.Qty.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
    Grid_Columns.Qty.ControlPermissions.ApplyPermissionType()
    Assert.True(grid.View.Columns("qty").ReadOnly)
  End Sub

  ''' <summary>A list built Visible, to be seen (Users), whose columns are designed Editable: its cells take no typing and its boxes no tick.</summary>
  <Fact>
  Public Sub AGridBuiltVisibleShowsItsCellsReadOnly()
    Flag_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Hidden)
    Flag_Columns.ProductName = New GridColumn("PRODUCTNAME", ColumnType.String, "Product", Nothing, PinnedColumnPosition.None, PermissionType.Editable)
    Flag_Columns.Selected = New GridColumn("SELECTED", ColumnType.CheckBox, "Locked?", Nothing, PinnedColumnPosition.None, PermissionType.Editable)
    Dim data = NewData()
    data.Columns.Add("SELECTED", GetType(Boolean)).DefaultValue = False
    ' Built with PermissionType.Visible; no form and no Initialise call, RefreshGrid alone builds
    ' the columns checked below.
    Dim grid As New Grid("Grid", GetType(Flag_Columns), "PRODUCTNAME", PermissionType.Visible, False, False, True, False, False, False, Nothing, False, Nothing, Nothing, Nothing, False, False)

    grid.RefreshGrid(data)

    ' Both columns are designed Editable, but the grid's Visible permission caps them, so both are
    ' read-only.
    Assert.True(grid.View.Columns("PRODUCTNAME").ReadOnly)
    Assert.True(grid.View.Columns("SELECTED").ReadOnly)
  End Sub

  ''' <summary>
  ''' A confirmed purchase order puts its lines grid, Supplier Note and Scheduled Delivery in the Denied state: each
  ''' shows its values locked (read-only), as an empty list shows its Export greyed; a column designed Denied (a key or
  ''' bookkeeping column) stays hidden.
  ''' </summary>
  <Fact>
  Public Sub AGridOrBoxInTheDeniedStateShowsItsValuesLocked()
    Dim grid = NewGrid(NewData())
    ' The Denied state keeps the grid and qty visible but makes qty read-only, instead of hiding
    ' them.
    grid.ControlPermissions.StatePermissionType = PermissionType.Denied
    grid.ApplyPermissionType()
    Assert.True(grid.Visible)
    Assert.True(grid.View.Columns("qty").Visible)
    Assert.True(grid.View.Columns("qty").ReadOnly)

    ' The same state on a text box and a button: the box stays visible with its inner TextBox
    ' read-only, the button visible but disabled.
    Dim note As New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox()
    note.ControlPermissions.StatePermissionType = PermissionType.Denied
    note.ControlPermissions.ApplyPermissionType()
    Assert.True(note.Visible)
    Assert.True(note.Controls.OfType(Of System.Windows.Forms.TextBox)().Single().ReadOnly)
    Dim export As New CloudStreet.WinForms.Controls.Buttons.Button()
    export.ControlPermissions.StatePermissionType = PermissionType.Denied
    export.ControlPermissions.ApplyPermissionType()
    Assert.True(export.Visible)
    Assert.False(export.Enabled)

    Dim errorButton As New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Denied)
    ' A column whose design permission is Denied maps to Hidden through PermissionOf, unlike the
    ' Denied state above, which leaves values visible.
    Assert.Equal(PermissionType.Hidden, Grid.PermissionOf(errorButton.ControlPermissions))
  End Sub

  <Fact>
  Public Sub ARowThatFailedToSaveShowsItsErrorText()
    Dim data = NewData()
    ' Only row 2 is flagged; its text becomes that row's ErrorText, while row 0 shows "".
    data.Rows(2)("COLUMN_ERRORFLAG") = True
    data.Rows(2)("COLUMN_ERRORTEXT") = "*Stock is allocated"
    Dim grid = NewGrid(data)

    Assert.Equal("", grid.View.Rows(0).ErrorText)
    Assert.Equal("*Stock is allocated", grid.View.Rows(2).ErrorText)
  End Sub

  <Fact>
  Public Sub ARowTakesTheColoursOfItsTrafficLight()
    ' The colour functions are replaced for this test: id 3 gives a red background, any other id
    ' green, and every id white text.
    Settings.WFSV.TrafficLightBGColour = Function(id) If(id = 3, Color.Red, Color.Green)
    Settings.WFSV.TrafficLightFGColour = Function(id) Color.White
    Dim data = NewData()
    ' TRAFFICLIGHTID exists only in the data, not in the column set; row 2 gets no value and stays
    ' DBNull.
    data.Columns.Add("TRAFFICLIGHTID", GetType(Integer))
    data.Rows(0)("TRAFFICLIGHTID") = 3
    data.Rows(1)("TRAFFICLIGHTID") = 1
    Dim grid = NewGrid(data)
    Dim colours As New Dictionary(Of Integer, Color())
    ' CellFormatting records the style per row index, so each entry holds the colours of the last
    ' cell formatted in that row.
    AddHandler grid.View.CellFormatting, Sub(sender, e) colours(e.RowIndex) = {e.CellStyle.BackColor, e.CellStyle.ForeColor}

    For i = 0 To 2
      ' FormattedValue is read only to raise CellFormatting for that cell; the value itself is
      ' unused.
      Dim shown = grid.View.Rows(i).Cells("PRODUCTNAME").FormattedValue
    Next

    Assert.Equal({Color.Red, Color.White}, colours(0))
    Assert.Equal({Color.Green, Color.White}, colours(1))
    ' Row 2 has no traffic-light id, so its background is not the red that id 3 gives.
    Assert.NotEqual(Color.Red, colours(2)(0))
    ' A button keeps a caption that reads on its face.
    Dim button = grid.View.Rows(0).Cells("GRID_DELIVEREDBUTTON").FormattedValue
    ' Row 0's entry now holds the button cell's style, whose forecolour is not the row's white.
    Assert.NotEqual(Color.White, colours(0)(1))
  End Sub

  <Fact>
  Public Sub SaveCountsGiveTheOutcome()
    Dim grid = NewGrid(NewData())
    ' One success and one error make HasError and IsPartialSuccess true and IsSuccess false; after
    ' ResetCounts all three read as for no saves and no errors.
    grid.SuccessCount += 1
    grid.ErrorCount += 1
    Assert.True(grid.HasError AndAlso grid.IsPartialSuccess AndAlso Not grid.IsSuccess)
    grid.ResetCounts()
    Assert.True(grid.IsSuccess AndAlso Not grid.HasError AndAlso Not grid.IsPartialSuccess)
  End Sub

  <Fact>
  Public Sub TypedValuesAreCheckedAgainstRequiredLengthAndRange()
    ' A value of only a space counts as missing; Qty's range 0 to 100 from its declaration gives
    ' the two bound messages, "lots" fails parsing, and "100" equals the maximum, so it passes and
    ' gives Nothing.
    Assert.Equal("Qty is required.", Grid.CheckValue(Grid_Columns.Qty, " "))
    Assert.Equal("Qty must be at most 100.", Grid.CheckValue(Grid_Columns.Qty, "150"))
    Assert.Equal("Qty must be at least 0.", Grid.CheckValue(Grid_Columns.Qty, "-1"))
    Assert.Equal("Qty must be a number.", Grid.CheckValue(Grid_Columns.Qty, "lots"))
    Assert.Null(Grid.CheckValue(Grid_Columns.Qty, "100"))
    Assert.Equal("Product may be at most 10 characters long.", Grid.CheckValue(Grid_Columns.ProductName, "Chateauneuf"))
  End Sub

  <Fact>
  Public Sub TheFooterTotalsTheRowsNotFlaggedDeleted()
    Dim data = NewData()
    ' Row 0 (12) is flagged deleted, so the sum is 6 + 3 = 9; ProductName has no summary type and
    ' gives Nothing, and SummaryText formats the sum with "n0" as "Qty: 9".
    data.Rows(0)("COLUMN_ISDELETED") = True
    Dim grid = NewGrid(data)

    Assert.Equal(9D, grid.SummaryValue(Grid_Columns.Qty))
    Assert.Null(grid.SummaryValue(Grid_Columns.ProductName))
    Assert.Equal("Qty: 9", grid.SummaryText())
  End Sub

  ''' <summary>Counts typed into Stocktake Items sorted by their column: one ended with Enter, one left for Save.</summary>
  <Fact>
  Public Sub ValuesTypedIntoTheColumnTheGridIsSortedByStayOnTheirRows()
    Dim data = NewData()
    Dim grid = NewGrid(data)
    Using form As New System.Windows.Forms.Form() With {.Size = New Size(600, 400)}
      Dim saveButton As New System.Windows.Forms.Button() With {.Dock = System.Windows.Forms.DockStyle.Bottom}
      grid.Dock = System.Windows.Forms.DockStyle.Fill
      form.Controls.Add(grid)
      form.Controls.Add(saveButton)
      form.Show()
      Dim view = grid.View
      ' Sorted ascending by qty the view order is Chablis 3, Rioja 6, Claret 12, so view row 0 is
      ' data row 2.
      view.Sort(view.Columns("qty"), System.ComponentModel.ListSortDirection.Ascending)
      grid.Focus()
      view.CurrentCell = view.Rows(0).Cells("qty")
      ' "50" goes to Chablis and Enter moves to the row below it as shown before the sort changes,
      ' Rioja; "70" stays in the editor until the focus moves to Save.
      For Each count In {"50", "70"}
        view.BeginEdit(True)
        view.EditingControl.Text = count
        view.NotifyCurrentCellDirty(True)
        ' ProcessDataGridViewKey is protected; Enter sent through it commits and moves down as a
        ' user's Enter would.
        If count = "50" Then GetType(System.Windows.Forms.DataGridView).GetMethod("ProcessDataGridViewKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                               Invoke(view, {New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Enter)})
      Next
      saveButton.Focus()

      ' The data keeps its own order, Claret 12, Rioja 70, Chablis 50, while the view shows them
      ' sorted again as 12, 50, 70; only Claret stays unchanged.
      Assert.Equal({12, 70, 50}, data.AsEnumerable.Select(Function(r) r.Field(Of Integer)("QTY")).ToArray())
      Assert.Equal({12, 50, 70}, view.Rows.Cast(Of System.Windows.Forms.DataGridViewRow).Select(Function(r) CInt(r.Cells("qty").Value)).ToArray())
      Assert.Equal({False, True, True}, data.AsEnumerable.Select(Function(r) r.Field(Of Boolean)("COLUMN_HASCHANGED")).ToArray())
    End Using
  End Sub

  ''' <summary>
  ''' Column set for the two tick-box tests; each assigns its properties before building the grid.
  ''' </summary>
  Friend Structure Flag_Columns
    Public Shared Property COLUMN_HASCHANGED As GridColumn
    Public Shared Property ProductName As GridColumn
    Public Shared Property Selected As GridColumn
  End Structure

  <Fact>
  Public Sub ClickingATickBoxTogglesItAndMarksTheRowChanged()
    Flag_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Hidden)
    Flag_Columns.ProductName = New GridColumn("PRODUCTNAME", ColumnType.String, "Product")
    Flag_Columns.Selected = New GridColumn("SELECTED", ColumnType.CheckBox, "Select")
    Dim data = NewData()
    data.Columns.Add("SELECTED", GetType(Boolean)).DefaultValue = False
    ' DefaultValue is set after the column is added, so the three existing rows hold DBNull; each
    ' is set to False explicitly, or Field(Of Boolean) would fail on them.
    data.AsEnumerable.ToList().ForEach(Sub(r) r("SELECTED") = False)
    Dim grid As New Grid("Grid", GetType(Flag_Columns), "PRODUCTNAME", PermissionType.Full, False, False, False, False, False, False, Nothing, False, Nothing, Nothing, Nothing, False, False)
    Dim changed As GridColumn = Nothing
    AddHandler grid.CellValueChanged, Sub(sender, column, row) changed = column
    Using form As New System.Windows.Forms.Form() With {.Size = New Size(600, 400)}
      grid.Dock = System.Windows.Forms.DockStyle.Fill
      form.Controls.Add(grid)
      form.Show()
      grid.Initialise()
      grid.RefreshGrid(data, Nothing)
      Dim view = grid.View
      Dim bounds = view.GetCellDisplayRectangle(view.Columns("SELECTED").Index, 1, False)
      Dim click As New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, bounds.Left + bounds.Width \ 2, bounds.Top + bounds.Height \ 2, 0)
      ' Down, up and click are all sent, the full sequence a real click on the box produces.
      For Each name In {"OnMouseDown", "OnMouseUp", "OnMouseClick"}
        GetType(System.Windows.Forms.DataGridView).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(view, {click})
      Next

      ' Only row 1 is ticked, it is marked changed, and CellValueChanged passed the SELECTED
      ' column object itself.
      Assert.Equal({False, True, False}, data.AsEnumerable.Select(Function(r) r.Field(Of Boolean)("SELECTED")).ToArray())
      Assert.True(data.Rows(1).Field(Of Boolean)("COLUMN_HASCHANGED"))
      Assert.Same(Flag_Columns.Selected, changed)
    End Using
  End Sub

  Friend Structure Removable_Columns
    Public Shared Property ProductName As GridColumn
    Public Shared Property DeleteButton As GridColumn
  End Structure

  <Fact>
  Public Sub ARowAddedAndRemovedWithItsButtonLeavesTheGridUsable()
    Removable_Columns.ProductName = New GridColumn("PRODUCTNAME", ColumnType.String, "Product")
    Removable_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X")
    Dim data = NewData()
    Dim grid As New Grid("Grid", GetType(Removable_Columns), "PRODUCTNAME", PermissionType.Full, False, False, False, False, False, False, Nothing, True, Nothing, Nothing, Nothing, False, False)
    ' Every button click deletes the current row, whichever button column was clicked.
    AddHandler grid.ButtonClick, Sub(sender, name, row) grid.DeleteCurrentRow()
    Using form As New System.Windows.Forms.Form() With {.Size = New Size(600, 400)}
      grid.Dock = System.Windows.Forms.DockStyle.Fill
      form.Controls.Add(grid)
      form.Show()
      grid.Initialise()
      grid.RefreshGrid(data, Nothing)
      Dim view = grid.View
      grid.Focus()
      Dim click = Sub(column As String, index As Integer)
                    Dim bounds = view.GetCellDisplayRectangle(view.Columns(column).Index, index, False)
                    Dim e As New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, bounds.Left + bounds.Width \ 2, bounds.Top + bounds.Height \ 2, 0)
                    For Each name In {"OnMouseDown", "OnMouseUp", "OnMouseClick"}
                      GetType(System.Windows.Forms.DataGridView).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(view, {e})
                    Next
                  End Sub
      ' The first click makes the empty row (view row 3) current and the second opens its editor;
      ' "Barolo" is then typed without being committed.
      click("PRODUCTNAME", 3)
      click("PRODUCTNAME", 3)
      view.EditingControl.Text = "Barolo"
      ' Deleting the new row while its name is being typed; the two clicks after it must find a
      ' working grid, with an empty row at index 3 that opens for editing and a current cell that
      ' still belongs to this view.
      click("GRID_DELETEBUTTON", 3)
      click("PRODUCTNAME", 3)
      click("PRODUCTNAME", 3)

      Assert.True(view.IsCurrentCellInEditMode)
      Assert.Same(view, view.CurrentCell.DataGridView)
      ' The data is still the 3 rows from NewData and the view 4 with the empty row, so "Barolo"
      ' was not kept.
      Assert.Equal(3, data.Rows.Count)
      Assert.Equal(4, view.Rows.Count)
    End Using
  End Sub

  ''' <summary>
  ''' A name typed into the empty row of a look-up list (Colours, Titles ...), left by Tab, Enter, a click on
  ''' another row or not left before Save: the screen's guard, on each change, asks whether the current row has a name.
  ''' </summary>
  <Fact>
  Public Sub ATypedNewRowIsTheCurrentRowWhenTheListChecksItsChange()
    Removable_Columns.ProductName = New GridColumn("PRODUCTNAME", ColumnType.String, "Product", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, 15)
    Removable_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X")
    ' Four ways of leaving the typed row; "Save" has no case below and is left by the focus move
    ' alone.
    For Each leaving In {"Save", "Tab", "Enter", "Row"}
      Dim data = NewData()
      Dim grid As New Grid("Grid", GetType(Removable_Columns), "PRODUCTNAME", PermissionType.Edit, False, False, False, False, False, False, Nothing, True, Nothing, Nothing, Nothing, False, False)
      Dim isValid As Boolean? = Nothing
      ' Each GridChanged records whether CurrentRow exists and has a name, the check a screen's
      ' guard makes; the last raise decides isValid.
      AddHandler grid.GridChanged, Sub(sender, row) isValid = grid.CurrentRow() IsNot Nothing AndAlso grid.CurrentRow().ValidationValue(Removable_Columns.ProductName) IsNot Nothing
      Using form As New System.Windows.Forms.Form() With {.Size = New Size(600, 400)}
        Dim saveButton As New System.Windows.Forms.Button() With {.Dock = System.Windows.Forms.DockStyle.Bottom}
        grid.Dock = System.Windows.Forms.DockStyle.Fill
        form.Controls.Add(grid)
        form.Controls.Add(saveButton)
        form.Show()
        grid.Initialise()
        grid.RefreshGrid(data, Nothing)
        Dim view = grid.View
        grid.Focus()
        view.CurrentCell = view.Rows(view.Rows.Count - 1).Cells("PRODUCTNAME")
        view.BeginEdit(True)
        view.EditingControl.Text = "Barolo"
        view.NotifyCurrentCellDirty(True)
        Dim processKey = GetType(System.Windows.Forms.DataGridView).GetMethod("ProcessDataGridViewKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Select Case leaving
          Case "Tab" : processKey.Invoke(view, {New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Tab)})
          Case "Enter" : processKey.Invoke(view, {New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Enter)})
          Case "Row" : view.CurrentCell = view.Rows(0).Cells("PRODUCTNAME")
        End Select
        ' DoEvents runs work posted by the key or row change before the focus leaves the grid.
        System.Windows.Forms.Application.DoEvents()
        saveButton.Focus()

        ' The way of leaving is the assert's message, so a failure names the case.
        Assert.True(isValid, leaving)
        Assert.Contains("Barolo", data.AsEnumerable.Select(Function(r) r.Field(Of String)("PRODUCTNAME")))
      End Using
    Next
  End Sub

  ''' <summary>Two names typed into the empty rows of a look-up list (Titles), the second row started with a click, then Save: both reach the data.</summary>
  <Fact>
  Public Sub ASecondRowStartedWithAClickIsKeptOnSave()
    Removable_Columns.ProductName = New GridColumn("PRODUCTNAME", ColumnType.String, "Product", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, 15)
    Removable_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X")
    Dim data = NewData()
    Dim grid As New Grid("Grid", GetType(Removable_Columns), "PRODUCTNAME", PermissionType.Edit, False, False, False, False, False, False, Nothing, True, Nothing, Nothing, Nothing, False, False)
    Using form As New System.Windows.Forms.Form() With {.Size = New Size(600, 400)}
      Dim saveButton As New System.Windows.Forms.Button() With {.Dock = System.Windows.Forms.DockStyle.Bottom}
      grid.Dock = System.Windows.Forms.DockStyle.Fill
      form.Controls.Add(grid)
      form.Controls.Add(saveButton)
      form.Show()
      grid.Initialise()
      grid.RefreshGrid(data, Nothing)
      Dim view = grid.View
      grid.Focus()
      ' The bounds of the empty row's name cell, taken once before the loop; each pass moves them
      ' down so the next click lands on the next empty row.
      Dim bounds = view.GetCellDisplayRectangle(view.Columns("PRODUCTNAME").Index, view.NewRowIndex, False)
      For Each name In {"Lord", "Lady"}
        ' The empty row as shown: the row being typed in shows the next one below it.
        Dim click As New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, bounds.Left + bounds.Width \ 2, bounds.Top + bounds.Height \ 2, 0)
        ' The offset is applied after the click is built, so it aims this pass at the current
        ' rectangle and the next pass one row lower.
        bounds.Offset(0, bounds.Height)
        For Each handler In {"OnMouseDown", "OnMouseUp"}
          GetType(System.Windows.Forms.DataGridView).GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(view, {click})
        Next
        System.Windows.Forms.Application.DoEvents()
        ' A key typed opens the cell, where the click has not.
        If Not view.IsCurrentCellInEditMode Then view.BeginEdit(True)
        ' Each name is set on the editor and the cell marked dirty; the second name is still in
        ' the editor when Save takes the focus.
        view.EditingControl.Text = name
        view.NotifyCurrentCellDirty(True)
      Next
      saveButton.Focus()

      ' Skip(3) passes the rows from NewData; both names follow in typing order, so the second,
      ' still being typed at Save, was committed when the focus moved.
      Assert.Equal({"Lord", "Lady"}, data.AsEnumerable.Skip(3).Select(Function(r) r.Field(Of String)("PRODUCTNAME")).ToArray())
    End Using
  End Sub

  ''' <summary>A name being typed into the empty row of a look-up list (Titles): the list's guard lights Save as it is typed, not only once the cell is left.</summary>
  <Fact>
  Public Sub AValueBeingTypedIsAChangeTheListChecks()
    Removable_Columns.ProductName = New GridColumn("PRODUCTNAME", ColumnType.String, "Product", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, 15)
    Removable_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X")
    Dim data = NewData()
    Dim grid As New Grid("Grid", GetType(Removable_Columns), "PRODUCTNAME", PermissionType.Edit, False, False, False, False, False, False, Nothing, True, Nothing, Nothing, Nothing, False, False)
    Dim isSaveEnabled As Boolean = False
    AddHandler grid.GridChanged, Sub(sender, row) isSaveEnabled = grid.IsDirty AndAlso grid.CurrentRow() IsNot Nothing AndAlso grid.CurrentRow().ValidationValue(Removable_Columns.ProductName) IsNot Nothing
    Using form As New System.Windows.Forms.Form() With {.Size = New Size(600, 400)}
      grid.Dock = System.Windows.Forms.DockStyle.Fill
      form.Controls.Add(grid)
      form.Show()
      grid.Initialise()
      grid.RefreshGrid(data, Nothing)
      Dim view = grid.View
      grid.Focus()
      view.CurrentCell = view.Rows(view.Rows.Count - 1).Cells("PRODUCTNAME")
      view.BeginEdit(True)

      ' Only the editor's Text is set, with no NotifyCurrentCellDirty; "Sir" must already make the
      ' guard true, and clearing it to "" makes it false because the row then has no name.
      view.EditingControl.Text = "Sir"
      Assert.True(isSaveEnabled)
      view.EditingControl.Text = ""
      Assert.False(isSaveEnabled)
    End Using
  End Sub

  Friend Structure Related_Columns
    Public Shared Property ProductName As GridColumn
    Public Shared Property RelatedButton As GridColumn
  End Structure

  <Fact>
  Public Sub AColumnGivenMenuItemsIsADropDownButton()
    Related_Columns.ProductName = New GridColumn("PRODUCTNAME", ColumnType.String, "Product")
    ' As Event Log's View Related >> is written.
    Related_Columns.RelatedButton = New GridColumn("GridDropdownButton", ColumnType.Dropdown, "View Related >>",
                                                   dropDownButtonMenuItems:=New List(Of DropDownButtonMenuItem) From {New DropDownButtonMenuItem("GRID_AUTOCOMPLETEBUTTON", "Force Complete")})
    ' The short constructor with four arguments; RefreshGrid without Initialise is enough to build
    ' the columns.
    Dim grid As New Grid("Grid", GetType(Related_Columns), "PRODUCTNAME", PermissionType.Full)
    grid.RefreshGrid(NewData())

    ' A Dropdown column given menu items appears as a plain DataGridViewButtonColumn.
    Assert.IsType(Of System.Windows.Forms.DataGridViewButtonColumn)(grid.View.Columns("GridDropdownButton"))
  End Sub

  <Fact>
  Public Sub AHyperlinkColumnIsAButton()
    Related_Columns.ProductName = New GridColumn("PRODUCTNAME", ColumnType.String, "Product")
    ' As Product Categories' Sub Categories >> is written.
    Related_Columns.RelatedButton = New GridColumn("GRID_VIEWPRODUCTSUBCATEGORYBUTTON", ColumnType.Hyperlink, "Sub Categories >>")
    Dim grid As New Grid("Grid", GetType(Related_Columns), "PRODUCTNAME", PermissionType.Full)
    grid.RefreshGrid(NewData())

    ' A Hyperlink column is likewise built as a DataGridViewButtonColumn.
    Assert.IsType(Of System.Windows.Forms.DataGridViewButtonColumn)(grid.View.Columns("GRID_VIEWPRODUCTSUBCATEGORYBUTTON"))
  End Sub

  ''' <summary>
  ''' Five string columns, each 300 wide, 1500 in all, set by reflection in the test below.
  ''' </summary>
  Friend Structure Wide_Columns
    Public Shared Property A As GridColumn
    Public Shared Property B As GridColumn
    Public Shared Property C As GridColumn
    Public Shared Property D As GridColumn
    Public Shared Property E As GridColumn
  End Structure

  <Fact>
  Public Sub TheScrollBarsEndBringsTheLastColumnIntoView()
    Dim data As New DataTable()
    For Each name In {"A", "B", "C", "D", "E"}
      data.Columns.Add(name, GetType(String))
      ' SetValue takes Nothing as target because the properties are shared; each property name
      ' matches its data column.
      GetType(Wide_Columns).GetProperty(name).SetValue(Nothing, New GridColumn(name, ColumnType.String, name, 300))
    Next
    data.Rows.Add("1", "2", "3", "4", "5")
    Dim grid As New Grid("Grid", GetType(Wide_Columns), "A", PermissionType.Full)
    ' The form is 600 wide, far less than the 1500 of columns, so the view needs a horizontal
    ' scroll bar.
    Using form As New System.Windows.Forms.Form() With {.Size = New Size(600, 300)}
      grid.Dock = System.Windows.Forms.DockStyle.Fill
      form.Controls.Add(grid)
      form.Show()
      grid.RefreshGrid(data)
      Dim view = grid.View
      view.Refresh()
      ' HorizontalScrollBar is protected, so it is read through reflection.
      Dim bar = DirectCast(GetType(System.Windows.Forms.DataGridView).GetProperty("HorizontalScrollBar", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(view), System.Windows.Forms.ScrollBar)
      ' Maximum - LargeChange + 1 is the highest value a user can scroll a WinForms scroll bar to;
      ' OnScroll with EndScroll then reports it as if the thumb were released there.
      bar.Value = bar.Maximum - bar.LargeChange + 1
      GetType(System.Windows.Forms.ScrollBar).GetMethod("OnScroll", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
        Invoke(bar, {New System.Windows.Forms.ScrollEventArgs(System.Windows.Forms.ScrollEventType.EndScroll, bar.Value)})

      Dim last = view.GetColumnDisplayRectangle(view.Columns("E").Index, False)
      ' Column E is fully in view: its whole width of 300, with its right edge inside the client
      ' area.
      Assert.Equal(300, last.Width)
      Assert.True(last.Right <= view.ClientSize.Width)
    End Using
  End Sub

  ''' <summary>
  ''' A name typed into the empty row of a look-up list (Titles), the next row started with a click, a letter typed there and
  ''' erased, then that row given up (Escape, a click on another row, the grid left): the row goes, no blank row stays once
  ''' the grid is left, and the list's guard lights Save again for the name typed before.
  ''' </summary>
  <Fact>
  Public Sub AGivenUpNewRowWhoseTextWasErasedLeavesSaveLitForTheRowsTypedBefore()
    Removable_Columns.ProductName = New GridColumn("PRODUCTNAME", ColumnType.String, "Product", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, 15)
    Removable_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X")
    ' Three ways of giving up the second new row: Escape, a click on the first row, and the focus
    ' moving to Save.
    For Each givingUp In {"Escape", "Row", "Leave"}
      Dim data = NewData()
      Dim grid As New Grid("Grid", GetType(Removable_Columns), "PRODUCTNAME", PermissionType.Edit, False, False, False, False, False, False, Nothing, True, Nothing, Nothing, Nothing, False, False)
      Dim isSaveEnabled As Boolean = False
      AddHandler grid.GridChanged, Sub(sender, row) isSaveEnabled = grid.IsDirty AndAlso grid.CurrentRow() IsNot Nothing AndAlso grid.CurrentRow().ValidationValue(Removable_Columns.ProductName) IsNot Nothing
      Using form As New System.Windows.Forms.Form() With {.Size = New Size(600, 400)}
        Dim saveButton As New System.Windows.Forms.Button() With {.Dock = System.Windows.Forms.DockStyle.Bottom}
        grid.Dock = System.Windows.Forms.DockStyle.Fill
        form.Controls.Add(grid)
        form.Controls.Add(saveButton)
        form.Show()
        grid.Initialise()
        grid.RefreshGrid(data, Nothing)
        Dim view = grid.View
        grid.Focus()
        Dim click = Sub(bounds As Rectangle)
                      Dim e As New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, bounds.Left + bounds.Width \ 2, bounds.Top + bounds.Height \ 2, 0)
                      For Each handler In {"OnMouseDown", "OnMouseUp"}
                        GetType(System.Windows.Forms.DataGridView).GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(view, {e})
                      Next
                      System.Windows.Forms.Application.DoEvents()
                    End Sub
        Dim emptyRow = view.GetCellDisplayRectangle(view.Columns("PRODUCTNAME").Index, view.NewRowIndex, False)
        ' Three passes: "Earl" into the empty row, "x" into the next empty row after a click, then
        ' "" erasing it in the same cell without a click.
        For Each typed In {"Earl", "x", ""}
          ' Only non-empty passes click and move the rectangle, so the "" pass stays in the row
          ' holding "x".
          If typed <> "" Then click(emptyRow)
          If Not view.IsCurrentCellInEditMode Then view.BeginEdit(True)
          view.EditingControl.Text = typed
          view.NotifyCurrentCellDirty(True)
          ' The empty row as shown: the row being typed in shows the next one below it.
          If typed <> "" Then emptyRow.Offset(0, emptyRow.Height)
        Next
        ' With the current row's name erased the guard is false, even though "Earl" waits in an
        ' earlier row.
        Assert.False(isSaveEnabled)

        Select Case givingUp
          Case "Escape"
            GetType(System.Windows.Forms.DataGridView).GetMethod("ProcessDataGridViewKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
              Invoke(view, {New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Escape)})
          Case "Row" : click(view.GetCellDisplayRectangle(view.Columns("PRODUCTNAME").Index, 0, False))
          Case "Leave" : saveButton.Focus()
        End Select
        System.Windows.Forms.Application.DoEvents()
        ' After giving up, the current row is one with a name again, so the last GridChanged
        ' leaves the guard true.
        Assert.True(isSaveEnabled, givingUp)
        saveButton.Focus()

        ' The data ends with "Earl" only; no blank row remains from the "x" row given up.
        Assert.Equal({"Claret", "Rioja", "Chablis", "Earl"}, data.AsEnumerable.Select(Function(r) r.Field(Of String)("PRODUCTNAME")).ToArray())
      End Using
    Next
  End Sub

  ''' <summary>
  ''' F1 right after F3 in Sales Order Details, on an order with lines and on one without: the shortcut takes nothing from the
  ''' empty line opened for typing and left untouched, so the screen stays clean, Main Details is chosen (its first field
  ''' takes the focus) and no line is added.
  ''' </summary>
  <Fact>
  Public Sub AShortcutPressedInAnUntouchedInsertedRowLeavesTheScreenClean()
    Removable_Columns.ProductName = New GridColumn("PRODUCTNAME", ColumnType.String, "Product")
    Removable_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X")
    ' Three lines and none; clearing the rows covers an order without lines, where the inserted
    ' row is the only one.
    For Each lineCount In {3, 0}
      Dim data = NewData()
      If lineCount = 0 Then data.Rows.Clear()
      Dim lines As New CloudStreet.WinForms.Layout.Tabs.Tab With {.Name = "SalesOrderLine"}
      Dim main As New CloudStreet.WinForms.Layout.Tabs.Tab With {.Name = "Main"}
      Dim tabs As New CloudStreet.WinForms.Layout.Tabs.TabStrip(New List(Of CloudStreet.WinForms.Layout.Tabs.Tab) From {lines, main}, "SalesOrderLine")
      Dim grid As New Grid("Grid", GetType(Removable_Columns), "PRODUCTNAME", PermissionType.Full, False, False, False, False, False, False, Nothing, True, Nothing, Nothing, Nothing, False, False)
      ' Main is set to View while the grid is dirty and back to NotSet when clean, so
      ' IsTabEnabled("Main") follows the grid's state.
      AddHandler grid.GridChanged, Sub(sender, row) main.ControlPermissions.ModalPermissionType = If(grid.IsDirty, PermissionType.View, PermissionType.NotSet)
      Using form As New System.Windows.Forms.Form() With {.Size = New Size(600, 400)}
        Dim field As New System.Windows.Forms.TextBox() With {.Dock = System.Windows.Forms.DockStyle.Bottom}
        grid.Dock = System.Windows.Forms.DockStyle.Fill
        form.Controls.Add(grid)
        form.Controls.Add(field)
        form.Controls.Add(tabs.TabDock)
        form.Show()
        grid.Initialise()
        grid.RefreshGrid(data, Nothing)
        grid.Focus()
        grid.InsertRow()

        ' CommitEditOfFocusedGrid is shared and takes the form; from the untouched inserted row it
        ' must commit nothing, so the grid stays clean and Main enabled.
        Grid.CommitEditOfFocusedGrid(form)
        ' As a shortcut would: Main is chosen only if enabled, then its field takes the focus.
        If tabs.IsTabEnabled("Main") Then
          tabs.SelectTab("Main")
          field.Focus()
        End If

        Assert.Equal("Main", tabs.SelectedTab)
        Assert.False(grid.IsDirty)
        ' The data still has lineCount rows: the inserted row was not added.
        Assert.Equal(lineCount, data.Rows.Count)
      End Using
    Next
  End Sub

  ''' <summary>
  ''' Column set for the sales-line tests; PRODUCTID is hidden here, and the screen's handler fills
  ''' it.
  ''' </summary>
  Friend Structure Line_Columns
    Public Shared Property ProductID As GridColumn
    Public Shared Property ProductName As GridColumn
    Public Shared Property Qty As GridColumn
  End Structure

  ''' <summary>
  ''' F3 in Sales Order Details on an order with lines and on one without, then one click into another cell of the empty line
  ''' opened for typing, or Tab, nothing typed, then F1: the line, which only the screen has filled (its order's id, written as the
  ''' editor opens), is no change, so the screen stays clean, Main Details is chosen and no line is added.
  ''' </summary>
  <Fact>
  Public Sub LeavingTheCellOfAnUntouchedInsertedRowLeavesTheScreenClean()
    Line_Columns.ProductID = New GridColumn("PRODUCTID", ColumnType.Hidden)
    Line_Columns.ProductName = New GridColumn("PRODUCTNAME", ColumnType.String, "Product")
    Line_Columns.Qty = New GridColumn("QTY", ColumnType.Numeric, "Qty")
    ' Each case is a way of leaving and a line count, split on the space: "Click 3" gives a click
    ' with 3 lines, "Tab 0" a Tab with none.
    For Each way In {"Click 3", "Click 0", "Tab 0"}
      Dim lineCount = CInt(way.Split(" "c)(1))
      Dim data = NewData()
      If lineCount = 0 Then data.Rows.Clear()
      Dim lines As New CloudStreet.WinForms.Layout.Tabs.Tab With {.Name = "SalesOrderLine"}
      Dim main As New CloudStreet.WinForms.Layout.Tabs.Tab With {.Name = "Main"}
      Dim tabs As New CloudStreet.WinForms.Layout.Tabs.TabStrip(New List(Of CloudStreet.WinForms.Layout.Tabs.Tab) From {lines, main}, "SalesOrderLine")
      Dim grid As New Grid("Grid", GetType(Line_Columns), "PRODUCTNAME", PermissionType.Full, False, False, False, False, False, False, Nothing, True, Nothing, Nothing, Nothing, False, False)
      AddHandler grid.GridChanged, Sub(sender, row) main.ControlPermissions.ModalPermissionType = If(grid.IsDirty, PermissionType.View, PermissionType.NotSet)
      ' When an editor opens on a row with no PRODUCTID, the handler writes 7, as the screen
      ' writes its order id; the grid must not count that as a user change.
      AddHandler grid.CellEditorInitialised, Sub(sender, column, row) If row.Value(Line_Columns.ProductID) Is Nothing Then row.Value(Line_Columns.ProductID) = 7
      Using form As New System.Windows.Forms.Form() With {.Size = New Size(600, 400)}
        Dim field As New System.Windows.Forms.TextBox() With {.Dock = System.Windows.Forms.DockStyle.Bottom}
        grid.Dock = System.Windows.Forms.DockStyle.Fill
        form.Controls.Add(grid)
        form.Controls.Add(field)
        form.Controls.Add(tabs.TabDock)
        form.Show()
        grid.Initialise()
        grid.RefreshGrid(data, Nothing)
        grid.Focus()
        grid.InsertRow()
        Dim view = grid.View
        ' The QTY cell of the view's NewRowIndex, the row InsertRow opened, is the click's target.
        Dim bounds = view.GetCellDisplayRectangle(view.Columns("QTY").Index, view.NewRowIndex, False)
        Dim click As New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, bounds.Left + bounds.Width \ 2, bounds.Top + bounds.Height \ 2, 0)
        ' A Tab goes through ProcessDataGridViewKey and a click through down and up; CType(click,
        ' Object) gives If a common type, since neither event argument converts to the other.
        For Each handler In If(way.StartsWith("Tab"), {"ProcessDataGridViewKey"}, {"OnMouseDown", "OnMouseUp"})
          GetType(System.Windows.Forms.DataGridView).GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(view, {If(way.StartsWith("Tab"), New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Tab), CType(click, Object))})
        Next
        System.Windows.Forms.Application.DoEvents()
        ' The grid is still clean after the cell is left, before the shortcut.
        Assert.False(grid.IsDirty, way)

        Grid.CommitEditOfFocusedGrid(form)
        If tabs.IsTabEnabled("Main") Then
          tabs.SelectTab("Main")
          field.Focus()
        End If

        Assert.Equal("Main", tabs.SelectedTab)
        Assert.False(grid.IsDirty, way)
        Assert.Equal(lineCount, data.Rows.Count)
      End Using
    Next
  End Sub

  ''' <summary>
  ''' F3 in Sales Order Details on an order with lines and on one without, then F9's Process, which refreshes the lines while the
  ''' empty line opened for typing is untouched: the grid shows the lines read again, clean, and no line is added.
  ''' </summary>
  <Fact>
  Public Sub RefreshingTheGridWhileAnUntouchedInsertedRowIsOpenShowsTheRowsReadAgain()
    Line_Columns.ProductID = New GridColumn("PRODUCTID", ColumnType.Hidden)
    Line_Columns.ProductName = New GridColumn("PRODUCTNAME", ColumnType.String, "Product")
    Line_Columns.Qty = New GridColumn("QTY", ColumnType.Numeric, "Qty")
    For Each lineCount In {3, 0}
      Dim data = NewData()
      If lineCount = 0 Then data.Rows.Clear()
      Dim grid As New Grid("Grid", GetType(Line_Columns), "PRODUCTNAME", PermissionType.Full, False, False, False, False, False, False, Nothing, True, Nothing, Nothing, Nothing, False, False)
      AddHandler grid.CellEditorInitialised, Sub(sender, column, row) If row.Value(Line_Columns.ProductID) Is Nothing Then row.Value(Line_Columns.ProductID) = 7
      Using form As New System.Windows.Forms.Form() With {.Size = New Size(600, 400)}
        grid.Dock = System.Windows.Forms.DockStyle.Fill
        form.Controls.Add(grid)
        form.Show()
        grid.Initialise()
        grid.RefreshGrid(data, Nothing)
        grid.Focus()
        grid.InsertRow()

        ' A new table with the same rows, as if read again from the store.
        Dim readAgain = NewData()
        If lineCount = 0 Then readAgain.Rows.Clear()
        grid.RefreshGrid(readAgain, Nothing)

        Assert.False(grid.IsDirty)
        Assert.Equal(lineCount, readAgain.Rows.Count)
        ' The view shows lineCount rows plus the empty row; the table read again gains no row from
        ' the inserted line.
        Assert.Equal(lineCount + 1, grid.View.Rows.Count)
      End Using
    Next
  End Sub

  <Fact>
  Public Sub ASaveThatSavedEveryRowCountsAsSavedSoTheScreenRecalculatesItsTotals()
    ' Sales Order Details recalculates the order's totals and line count after Save Lines only when
    ' IsPartialSuccess says rows were saved (BondedStockTransfer names it hasBeenSaved).
    Dim grid = NewGrid(NewData())
    ' Two successes with no errors make IsPartialSuccess true, as does one success with one error
    ' in the counts test.
    grid.SuccessCount += 2
    Assert.True(grid.IsPartialSuccess)
  End Sub

  <Fact>
  Public Sub AGridItsScreenPutsInAReadOnlyStateShowsItsCellsLocked()
    ' Sales Order Details puts a confirmed order's lines grid in the ReadOnly state ("the whole grid is read-only"), as a
    ' confirmed pick list's is put in View and a confirmed stock take's in Modal.
    For Each locked In {PermissionType.ReadOnly, PermissionType.View, PermissionType.Modal}
      Dim grid = NewGrid(NewData())
      grid.ControlPermissions.StatePermissionType = locked
      grid.ApplyPermissionType()
      Assert.True(grid.View.Columns("qty").ReadOnly)
    Next
  End Sub

  <Fact>
  Public Sub ARowsErrorTipIsHiddenWhenTheMouseLeavesTheGrid()
    ' Under Mono the tip shown over a row's error icon (a Currencies row that failed to save) stayed on screen after a
    ' switch of tab or screen, and clicks there landed in the grid.
    Dim data = NewData()
    ' Row 0 is flagged, so its row header shows the error icon that the pointer is moved over.
    data.Rows(0)("COLUMN_ERRORFLAG") = True
    data.Rows(0)("COLUMN_ERRORTEXT") = "The currency code is already used."
    Dim grid As New Grid("Grid", GetType(Grid_Columns), "PRODUCTNAME", PermissionType.Full, False, False, False, False, False, False, Nothing, False, Nothing, Nothing, Nothing, False, False)
    Using form As New System.Windows.Forms.Form() With {.Size = New Size(600, 400)}
      grid.Dock = System.Windows.Forms.DockStyle.Fill
      form.Controls.Add(grid)
      form.Show()
      grid.Initialise()
      grid.RefreshGrid(data, Nothing)
      Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
      Dim header = grid.View.GetCellDisplayRectangle(-1, 0, False)
      ' InternalErrorIconsBounds is internal; it gives the icon's rectangle within the header
      ' cell, and adding header.Top places the pointer over the icon in view coordinates.
      Dim icon = DirectCast(GetType(System.Windows.Forms.DataGridViewCell).GetProperty("InternalErrorIconsBounds", flags).GetValue(grid.View.Rows(0).HeaderCell), Rectangle)
      Dim hover As New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.None, 0, icon.Left + icon.Width \ 2 + 1, header.Top + icon.Top + icon.Height \ 2, 0)
      ' OnMouseMove over the icon starts the tip, and the loop pumps messages for a second so the
      ' tip can appear.
      GetType(System.Windows.Forms.DataGridView).GetMethod("OnMouseMove", flags).Invoke(grid.View, {hover})
      Dim shownAt = Date.Now
      Do While (Date.Now - shownAt).TotalMilliseconds < 1000
        System.Windows.Forms.Application.DoEvents()
      Loop
      ' The private tooltip_window field of the view, and then of its ToolTip, gives the control
      ' that draws the tip, whose Visible is checked.
      Dim tip = GetType(System.Windows.Forms.DataGridView).GetField("tooltip_window", flags).GetValue(grid.View)
      Dim tipWindow = DirectCast(GetType(System.Windows.Forms.ToolTip).GetField("tooltip_window", flags).GetValue(tip), System.Windows.Forms.Control)
      Assert.True(tipWindow.Visible)

      ' The pointer leaving the view must hide the tip at once, with no timer to wait for.
      GetType(System.Windows.Forms.DataGridView).GetMethod("OnMouseLeave", flags).Invoke(grid.View, {EventArgs.Empty})

      Assert.False(tipWindow.Visible)
    End Using
  End Sub

End Class
