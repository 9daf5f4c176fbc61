Namespace CloudStreet.WinForms.Controls.Grids

  ''' <summary>
  ''' One row of a grid, as the screens see it: its values by GridColumn (DBNull reads as Nothing) and whether
  ''' it is new.
  ''' </summary>
  Public Class GridRow

    Private ReadOnly _row As DataGridViewRow

    Friend Sub New(row As DataGridViewRow)
      _row = row
    End Sub

    ''' <summary>The row of the grid's data behind this row (a row being added included), or Nothing.</summary>
    Friend ReadOnly Property DataRow As DataRow
      Get
        If _row.Index < 0 Then Return Nothing
        Dim view = TryCast(_row.DataBoundItem, DataRowView)
        Return If(view Is Nothing, Nothing, view.Row)
      End Get
    End Property

    ''' <summary>The value of the column in this row (also row(column)); setting it writes the row's data.</summary>
    Default Public Property Value(column As GridColumn) As Object
      Get
        Dim row = DataRow
        Dim dataColumn = Grid.DataColumnOf(row, column)
        If dataColumn Is Nothing Then Return Nothing
        Dim v = row(dataColumn)
        Return If(TypeOf v Is DBNull, Nothing, v)
      End Get
      Set(value As Object)
        Dim row = DataRow
        Dim dataColumn = Grid.DataColumnOf(row, column)
        If dataColumn Is Nothing Then Return
        row(dataColumn) = If(value, DBNull.Value)
        If _row.DataGridView IsNot Nothing AndAlso _row.Index >= 0 Then _row.DataGridView.InvalidateRow(_row.Index)
      End Set
    End Property

    ''' <summary>
    ''' The value of the column as the user sees it now, the cell being typed in included; Nothing when empty.
    ''' </summary>
    Public ReadOnly Property ValidationValue(column As GridColumn) As Object
      Get
        Dim cell = Grid.CellOf(_row, column)
        If cell IsNot Nothing AndAlso cell.IsInEditMode Then
          Dim edited = cell.EditedFormattedValue
          If edited Is Nothing OrElse TypeOf edited Is DBNull OrElse (TypeOf edited Is String AndAlso CStr(edited) = "") Then Return Nothing
          Try
            Dim parsed = cell.ParseFormattedValue(edited, cell.InheritedStyle, Nothing, Nothing)
            Return If(TypeOf parsed Is DBNull, Nothing, parsed)
          Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is ArgumentException
            Return Nothing
          End Try
        End If
        Dim v = Value(column)
        If TypeOf v Is String AndAlso CStr(v) = "" Then Return Nothing
        Return v
      End Get
    End Property

    ''' <summary>A row the user is adding and has not yet left (or the grid's empty new row).</summary>
    Public ReadOnly Property IsNewRow As Boolean
      Get
        If _row.IsNewRow Then Return True
        Dim view = TryCast(_row.DataBoundItem, DataRowView)
        Return view IsNot Nothing AndAlso view.IsNew
      End Get
    End Property

    ''' <summary>A row added to the grid's data, not loaded with it.</summary>
    Public ReadOnly Property IsAdded As Boolean
      Get
        If IsNewRow Then Return True
        Dim row = DataRow
        Return row IsNot Nothing AndAlso row.RowState = DataRowState.Added
      End Get
    End Property

  End Class

End Namespace
