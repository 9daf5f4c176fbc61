' Runs the product-price import details form: it clears staged import rows, counts valid and
' invalid rows and commits the import when asked. PostInitialise and CommitData both run
' ProductPriceImport_Delete, and both finish with ApplyCustomTabCount. That method stores the two
' row counts on the shared Fields and writes them into the tab captions. A failed data call
' returns a CustomMethodError wrapping that call's result and skips the remaining steps.
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace ProductPriceImport.Details
	Public Class CustomMethods

		Inherits CloudStreet.WinForms.Base.CustomMethods
		Private _cfg As Configuration
		Friend Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub
		'Called once the form is displayed.
		Friend Function PostInitialise() As ICustomMethodResult
			' Empties the import staging data first, so the first tab counts are taken after the
			' deletion.
			Dim r As Framework.ProcResult = RENNONOR.DataLayer.ProductPriceImport_Delete.Execute()
			If Not r.Success Then Return New CustomMethodError(r)
			Return ApplyCustomTabCount()
		End Function

		'Called every time the form is refreshed. In this case we simply want to update
		'the captions on each tab.
		Friend Function PostRefresh() As ICustomMethodResult
			Return ApplyCustomTabCount()
		End Function

		Friend Function EDITEXCELIMPORT_PRODUCTPRICEBUTTON_PostNav(ByVal sender As Object, ByVal e As EventArgs, ByVal dialogFields As QUAVIRA.Main.Screens.ExcelImport_ProductPrice.Editor.Fields) As ICustomMethodResult
			' Refreshes the form on return from the product-price editor dialog; dialogFields is
			' not read.
			_cfg.Refresh()
			Return New CustomMethodSuccess
		End Function

		Friend Function ProductPrice_InvalidImportGrid_ViewErrorDetailsButton_Click(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow) As ICustomMethodResult
			With _cfg.Fields
				' Shows the clicked invalid row's ErrorMessage column in an OK message box.
				CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(row.Value(Fields.ProductPrice_InvalidImportGrid_Columns.ErrorMessage))
			End With
			Return New CustomMethodSuccess
		End Function

		Friend Function CommitData(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult
			With _cfg.Fields
				' Answering No returns CustomMethodCancel and commits nothing.
				If CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to update this data?") = System.Windows.Forms.DialogResult.No Then
					Return New CustomMethodCancel
				Else

					Dim r As Framework.ProcResult = RENNONOR.DataLayer.ProductPrice_Commit.Execute()
					If Not r.Success Then Return New CustomMethodError(r)

					' Staging data is deleted only after a successful commit, because a failed
					' commit has already returned.
					r = RENNONOR.DataLayer.ProductPriceImport_Delete.Execute()
					If Not r.Success Then Return New CustomMethodError(r)

					ApplyCustomTabCount()
					_cfg.Refresh()

					Return New CustomMethodSuccess

				End If
			End With
		End Function

		Private Function ApplyCustomTabCount() As ICustomMethodResult
			With _cfg.Fields
				Dim SP_validImport As Framework.CacheItem = RENNONOR.DataLayer.ProductPrice_validImport.Get()
				If Not SP_validImport.Success Then Return New CustomMethodError(SP_validImport)

				Dim SP_InvalidImport As Framework.CacheItem = RENNONOR.DataLayer.ProductPrice_InvalidImport.Get()
				If Not SP_InvalidImport.Success Then Return New CustomMethodError(SP_InvalidImport)

				.VALIDROWSCOUNT = SP_validImport.Data.Rows.Count
				.INVALIDROWSCOUNT = SP_InvalidImport.Data.Rows.Count

				' For example, 12 valid rows gives the caption "Valid Records (12)". The tab ids
				' must match these strings.
				.Tabs.SetCaption("ProductPrice_ValidImport", $"Valid Records ({ .VALIDROWSCOUNT })")
				.Tabs.SetCaption("ProductPrice_InvalidImport", $"Invalid Records ({ .INVALIDROWSCOUNT })")
				Return New CustomMethodSuccess
			End With
		End Function

	End Class
End Namespace
