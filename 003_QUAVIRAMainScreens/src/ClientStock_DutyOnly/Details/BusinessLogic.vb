' Handles the screen's key presses, the Main-tab grid refresh and the grid button clicks, all
' through the Configuration passed in. KeyDown ignores F11 and Alt+C. Any exception becomes the
' configuration's abort state, which brings up the critical-error screen. RefreshGrids_MainTab
' initialises the grid once and reloads it through the data binder only when needed.
' Grid_ButtonClick opens sales order screens or line editor dialogs for the clicked row.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Grids
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace ClientStock_DutyOnly.Details
  Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Returning inside the Try still runs the Finally block, so an abort state already set on the
    ''' configuration still shows the error screen here.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
      Try
        With _cfg

          If (e.KeyCode = Keys.F11) Then
            Return
          End If

          If e.Alt And e.KeyCode = Keys.C Then
            Return
          End If

        End With
      Catch by As ScreenDataException
        _cfg.SetAbortAndClose(CInt(by.ErrorType), by.Message, Nothing, by.ParameterText, by.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ERROR_TYPE.ScreenFailure, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose = True Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub



    Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
      With _cfg
        If Not (.Fields.Grid.IsInitialised) Then
          .Fields.Grid.Initialise()
        End If

        ' A reload is skipped only when the screen is initialised, the grid is not dirty and the
        ' cached grid data is valid, so the first display always reloads.
        If (.IsInitialised AndAlso Not .Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid) Then
          'No refresh required.
          Return
        End If

        .DataBinder.Refresh_Grid()
        .Fields.Grid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
      End With
    End Sub



    ''' <summary>
    ''' Every case does nothing when the row's ProductID is Nothing. The first two buttons pass the
    ''' original order and line IDs, and the duty buttons pass the row's own IDs.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "GRID_EDITSALESORDERBUTTON"
            'Open the Sales Order screen
            If IsNothing(row.Value(.Grid_Columns.ProductID)) Then Return
            CloudStreet.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), New Screens.SalesOrder.Details.SpawnParameters() With {.SalesOrderID = row.Value(Fields.Grid_Columns.OriginalSalesOrderID)}, False)
          Case "GRID_EDITSALESORDERLINE_BONDEDBUTTON"
            'Open the Sales Order Line Bonded
            If IsNothing(row.Value(.Grid_Columns.ProductID)) Then Return
            Dim result = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(Screens.SalesOrderLine_Bonded.Editor.Configuration), New Screens.SalesOrderLine_Bonded.Editor.SpawnParameters() With {.SalesOrderLineID = row.Value(Fields.Grid_Columns.OriginalSalesOrderLineID)})
            ' Refreshes unless the dialog was cancelled without row-version validation; a Cancel
            ' with HasRowVersionValidation set still refreshes.
            If (result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation) Then _cfg.Refresh()

          Case "GRID_EDITDUTYSALESORDERBUTTON"
            'Open the Sales Order screen
            If IsNothing(row.Value(.Grid_Columns.ProductID)) Then Return
            CloudStreet.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), New Screens.SalesOrder.Details.SpawnParameters() With {.SalesOrderID = row.Value(Fields.Grid_Columns.SalesOrderID)}, False)
          Case "GRID_EDITSALESORDERLINE_DUTYPAIDBUTTON"
            If IsNothing(row.Value(.Grid_Columns.ProductID)) Then Return
            Dim result = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(Screens.SalesOrderLine_DutyPaid.Editor.Configuration), New Screens.SalesOrderLine_DutyPaid.Editor.SpawnParameters() With {.SalesOrderLineID = row.Value(Fields.Grid_Columns.SalesOrderLineID)})
            If (result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation) Then _cfg.Refresh()
        End Select
      End With
    End Sub



  End Class

End Namespace
