' Supplies the hooks run by the supplier-price import details screen. On initialise, the staged
' import data is deleted. On initialise, refresh and commit, the valid and invalid import sets are
' recounted and the counts are written into the tab captions. Commit asks for confirmation,
' commits the staged prices, deletes the staged rows, recounts and then refreshes the screen. Any
' failed data call stops the sequence and returns a CustomMethodError wrapping that call's result.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Framework
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Structures
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures


Namespace SupplierPriceImport.Details

    Public Class CustomMethods
        Inherits CloudStreet.WinForms.Base.CustomMethods

        Private _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Clears any previous import before counting, so the tab captions reflect the state after
        ''' that delete.
        ''' </summary>
        Friend Function PostInitialise() As ICustomMethodResult
            Dim procResult As ProcResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPriceImport_Delete.Execute

            If Not procResult.Success Then
                Return New CustomMethodError(procResult)
            End If

            Return ApplyCustomTabCount()
        End Function

        Friend Function PostRefresh() As ICustomMethodResult
            Return ApplyCustomTabCount()
        End Function

        ''' <summary>
        ''' Refreshes the screen once the Excel import dialog has been navigated. The dialog's
        ''' fields are not read here.
        ''' </summary>
        Friend Function EDITEXCELIMPORT_SUPPLIERPRICEBUTTON_PostNav(sender As Object, e As EventArgs, dialogFields As Screens.ExcelImport_SupplierPrice.Editor.Fields) As ICustomMethodResult
            _cfg.Refresh()
            Return New CustomMethodSuccess()
        End Function

        ''' <summary>
        ''' Shows the clicked grid row's ErrorMessage column in an OK message box.
        ''' </summary>
        Friend Function SupplierPrice_InvalidImportGrid_ViewErrorDetailsButton_Click(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow) As ICustomMethodResult
            With _cfg.Fields
                MessageBoxHelper.ShowOK(row.Value(Fields.SupplierPrice_InvalidImportGrid_Columns.ErrorMessage), True)
            End With
            Return New CustomMethodSuccess()
        End Function

        ''' <summary>
        ''' Any answer other than Yes returns a cancel result before any data call runs.
        ''' </summary>
        Friend Function CommitData(sender As Object, e As EventArgs) As ICustomMethodResult
            With _cfg.Fields
                If MessageBoxHelper.ShowYesNo("Are you sure you want to update this data?", False) <> DialogResult.Yes Then
                    Return New CustomMethodCancel()
                End If

                Dim procResult As ProcResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_Commit.Execute

                If Not procResult.Success Then
                    Return New CustomMethodError(procResult)
                End If

                ' Runs only after a successful commit. If the commit fails, this delete is skipped
                ' and the staged rows remain.
                procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPriceImport_Delete.Execute

                If Not procResult.Success Then
                    Return New CustomMethodError(procResult)
                End If

                Dim customTabResult = ApplyCustomTabCount()
                If Not customTabResult.Success Then Return customTabResult

                ' The screen is refreshed only when the commit, the delete and the recount have
                ' all succeeded.
                _cfg.Refresh()

                Return New CustomMethodSuccess()
            End With
        End Function

        ''' <summary>
        ''' Both datasets are fetched before any field changes. If either fetch fails, the stored
        ''' counts and the captions keep their old values. For example, 12 valid and 3 invalid rows
        ''' set the "Valid" tab to "Valid Records (12)" and the "Grid" tab to "Invalid Records (3)".
        ''' </summary>
        Private Function ApplyCustomTabCount() As ICustomMethodResult
            With _cfg.Fields
                Dim itemVal = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_ValidImport.Get
                If Not itemVal.Success Then Return New CustomMethodError(itemVal)

                Dim itemInval = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_InvalidImport.Get
                If Not itemInval.Success Then Return New CustomMethodError(itemInval)

                .VALIDROWSCOUNT = itemVal.Data.Rows.Count
                .INVALIDROWSCOUNT = itemInval.Data.Rows.Count

                .Tabs.SetCaption("Valid", $"Valid Records ({ .VALIDROWSCOUNT})")
                .Tabs.SetCaption("Grid", $"Invalid Records ({ .INVALIDROWSCOUNT})")
            End With

            Return New CustomMethodSuccess()
        End Function

    End Class
End Namespace
