' Opens the client editor dialog with ClientTypeID 1, the agency filter and SalesOrderID. Unless
' the dialog is cancelled, it clears the search, reloads the grid, selects the new client and
' reuses Grid_ButtonClick to return it, and it always reports success.
Namespace Client_WithAdd.Selector

  Public Class CustomMethods
    Inherits CloudStreet.WinForms.Base.CustomMethods

    Private _cfg As Configuration

    Friend Sub New(config As Configuration)
      _cfg = config
    End Sub

    Friend Function Main_AddClientButton_Click(sender As Object, e As EventArgs) As QUAVIRA.Common.Structures.ICustomMethodResult
      Dim fld As Fields = _cfg.Fields
      Dim screenResult As CloudStreet.WinForms.Layout.Screens.ScreenResult = My.Forms.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.Client.Editor.Configuration), New QUAVIRA.Main.Screens.Client.Editor.SpawnParameters With {.ClientTypeID = 1, .IsWWAgency = _cfg.Fields.Main_IsWWAgencyFilter, .SalesOrderID = _cfg.Fields.SalesOrderID})
      If screenResult.Result <> DialogResult.Cancel Then
        fld.SearchTextBox.Value = Nothing
        fld.ClientID = CType(screenResult.Fields, Client.Editor.Fields).ClientID
        _cfg.DataBinder.Refresh_Grid()
        ' ClientID.Value throws if the editor returned no ID.
        fld.Grid.SelectRow(fld.ClientID.Value)
        _cfg.BusinessLogic.Grid_ButtonClick(sender, Fields.Grid_Columns.SelectButton.Name, fld.Grid.CurrentRow)
      End If
      Return New QUAVIRA.Common.Structures.CustomMethodSuccess

    End Function

  End Class

End Namespace
