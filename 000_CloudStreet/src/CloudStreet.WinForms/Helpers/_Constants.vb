Namespace CloudStreet.WinForms.Helpers

  ''' <summary>Names the framework gives things; screens name the grid's own columns by these (NameOf).</summary>
  Public Module _Constants

    ''' <summary>The columns and the delete button that a grid adds to its data for its row state.</summary>
    Public Class GridColumns
      Public Const COLUMN_ISVALID As String = "COLUMN_ISVALID"
      Public Const COLUMN_HASCHANGED As String = "COLUMN_HASCHANGED"
      Public Const COLUMN_ISDELETED As String = "COLUMN_ISDELETED"
      Public Const COLUMN_ERRORFLAG As String = "COLUMN_ERRORFLAG"
      Public Const COLUMN_ERRORBUTTON As String = "COLUMN_ERRORBUTTON"
      Public Const COLUMN_ERRORTEXT As String = "COLUMN_ERRORTEXT"
      Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"
    End Class

  End Module

End Namespace
