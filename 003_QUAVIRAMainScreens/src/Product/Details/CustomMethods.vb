' Supplies pre-navigation and pre-save hooks for the product details screen, which share the field
' set in the configuration passed at construction. Each hook returns cancel when the user declines
' a prompt, error when a data call fails, and success otherwise.
Namespace Product.Details


    Public Class CustomMethods
        Inherits CloudStreet.WinForms.Base.CustomMethods


        '==========================================================================================
        ' Current Configuration
        '==========================================================================================
        Private _cfg As Configuration

        '==========================================================================================
        ' Public Methods
        '==========================================================================================
        Friend Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Copies the current product only after the user confirms, then stores the returned ID in
        ''' NewProductID. Declining or a failed copy returns before NewProductID changes.
        ''' </summary>
        Friend Function AddCopyProductButton_PreNav(ByVal sender As Object, ByVal e As EventArgs) As QUAVIRA.Common.Structures.ICustomMethodResult
            With _cfg.Fields
                If CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to copy '" + .ProductNameTextBox.Value + "'?", False) <> DialogResult.Yes Then Return New QUAVIRA.Common.Structures.CustomMethodCancel

                ' create copy
                Dim result As QUAVIRA.Common.DAL.Framework.ProcResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_Copy.Execute(Nothing, .ProductID)
                ' The failed ProcResult is handed on so that the error result carries it.
                If Not result.Success Then Return New QUAVIRA.Common.Structures.CustomMethodError(result)

                ' set the new product ID
                .NewProductID = result.ReturnValue
            End With

            Return New QUAVIRA.Common.Structures.CustomMethodSuccess
        End Function

        Friend Function Main_PreSave(ByVal sender As Object, ByVal e As EventArgs) As QUAVIRA.Common.Structures.ICustomMethodResult
            With _cfg.Fields
                ' AndAlso short-circuits, so an active product or zero stock saves without asking.
                ' The prompt appears only for an unchecked box with TotalStockQty above zero.
                If .IsActiveCheckBox.IsChecked = False AndAlso .TotalStockQty > 0 AndAlso CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowYesNo("This product is currently in stock. Are you sure you want to mark this product as inactive?", False) <> DialogResult.Yes Then Return New QUAVIRA.Common.Structures.CustomMethodCancel
            End With

            ' Reached when no prompt was shown or the user confirmed it.
            Return New QUAVIRA.Common.Structures.CustomMethodSuccess
        End Function

    End Class

End Namespace
