' Event handlers for a WooCommerce import details screen. One asks for confirmation and then
' queues scheduled job 172 through DBSchedule_Immediate, reporting that the job was queued, not
' that it finished. The other shows the error text of a clicked log grid row. Each handler returns
' a cancel, error or success result object to the caller.
Imports QUAVIRA.Common.Helpers

Namespace WooCommerceImport.Details
Public Class CustomMethods
    Inherits CloudStreet.WinForms.Base.CustomMethods

    ''' <summary>
    ''' This field is set only by the constructor.
    ''' </summary>
    Dim _cfg As Configuration
    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    ' Custom Methods for control Field.ImportButton
    Friend Function ImportButton_Click(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
        ' Are you sure
        Dim dr As DialogResult = CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to execute the 'WooCommerce Import' process?")

        ' Any answer other than Yes returns a cancel result and queues nothing.
        If dr <> DialogResult.Yes Then Return New Common.Structures.CustomMethodCancel()

        ' Execute
        Dim rv = RENNONOR.DataLayer.DBSchedule_Immediate.Execute(172, Nothing)

        ' The failed schedule result is wrapped in the error object, and the queued message is
        ' skipped.
        If rv.Success = False Then Return New Common.Structures.CustomMethodError(rv)

        ' Message
        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("The 'WooCommerce Import' process has been queued for execution by the Job Manager Service")

        ' Success
        Return New Common.Structures.CustomMethodSuccess()
    End Function

    ' Custom Methods for control Fields.WooCommerceImport_LogGrid Column Fields.WooCommerceImport_LogGrid_Columns.ErrorMessage
    Friend Function WooCommerceImport_LogGrid_ErrorMessageButton_Click(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow) As Common.Structures.ICustomMethodResult
        With _cfg.Fields
            ' This shows the ErrorMessage column value of the row that was clicked.
            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(row.Value(Fields.WooCommerceImport_LogGrid_Columns.ErrorMessage), True)
        End With
        Return New Common.Structures.CustomMethodSuccess()
    End Function

End Class
End Namespace
