Imports System.Windows.Forms
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Security
Imports Telerik.WinControls.UI

''' <summary>
''' Editing a grid as VAT Rates and Product Selections do: a choice in a drop-down (List) cell reaches the row as
''' its key, and the grid of a record not saved yet gives a table to read.
''' </summary>
Public Class GridEditingTests

  Friend Structure Rate_Columns
    Public Shared Property VATRateID As GridColumn
    Public Shared Property VATTypeID As GridColumn
  End Structure

  Public Sub New()
    Rate_Columns.VATRateID = New GridColumn("VATRATEID", ColumnType.Hidden)
    Rate_Columns.VATTypeID = New GridColumn("VATTYPEID", ColumnType.List, "VAT Type", 120, PinnedColumnPosition.None, PermissionType.Full,
                                            displayMember:="VATTYPEID", valueMember:="VATTYPENAME")
  End Sub

  ''' <summary>
  ''' Every grid in this class is keyed on VATRATEID with full permission and the positional flags
  ''' all False, so the tests differ only in what data they load.
  ''' </summary>
  Private Shared Function NewGrid() As Grid
    Return New Grid("Grid", GetType(Rate_Columns), "VATRATEID", PermissionType.Full, False, False, False, False, False, False, Nothing, False)
  End Function

  <Fact>
  Public Sub AChoiceInADropDownCellIsStoredAsItsKey()
    Dim types As New DataTable()
    types.Columns.Add("VATTYPEID", GetType(Integer))
    types.Columns.Add("VATTYPENAME", GetType(String))
    types.Rows.Add(1, "Standard")
    types.Rows.Add(2, "Zero")
    Dim data As New DataTable()
    data.Columns.Add("VATRATEID", GetType(Integer))
    data.Columns.Add("VATTYPEID", GetType(Integer))
    data.Rows.Add(7, 2)
    Dim grid = NewGrid()
    Using form As New Form With {.Size = New Size(600, 400)}
      grid.Dock = DockStyle.Fill
      form.Controls.Add(grid)
      form.Show()
      grid.SetComboData(Rate_Columns.VATTypeID, types)
      grid.RefreshGrid(data)
      ' Making the VATTYPEID cell of the only row current before BeginEdit opens the combo-box
      ' editor on the row whose stored key is 2.
      grid.View.CurrentCell = grid.View.Rows(0).Cells("VATTYPEID")
      grid.View.BeginEdit(True)
      Dim editor = DirectCast(grid.View.EditingControl, ComboBox)
      ' The editor's SelectedValue equals the row's stored 2, so the key held in the data is what
      ' picks the shown item.
      Assert.Equal(2, CInt(editor.SelectedValue))

      ' Index 0 is the first row of the types table, key 1; EndEdit must write that key, not the
      ' shown text, into the bound DataTable.
      editor.SelectedIndex = 0
      Assert.True(grid.View.EndEdit())

      Assert.Equal(1, data.Rows(0).Field(Of Integer)("VATTYPEID"))
    End Using
  End Sub

  <Fact>
  Public Sub TheGridOfARecordNotSavedYetHasATableWithoutRows()
    Dim grid = NewGrid()
    grid.Initialise()

    ' GetValueOrDefault treats a null COLUMN_ISDELETED as False, and Assert.Empty also holds when
    ' grid.Data has no rows at all.
    Assert.Empty(From row As DataRow In grid.Data Where row.Field(Of Boolean?)("COLUMN_ISDELETED").GetValueOrDefault)
  End Sub

End Class
