' Declares two Friend structures that group GridColumn references inside the Fields partial class:
' one for the sales order line grid and one for the sales order credit line grid. Every member is
' a Shared auto-property with no initializer, so each starts as Nothing and stays Nothing until
' other code assigns it. Because the properties are Shared, a column assigned through one Fields
' instance is the same reference every other instance reads.
#Region " Imports "

Imports System.Drawing
Imports System.Data.SqlClient
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Extenders
Imports CloudStreet.WinForms.Controls.ToolBars
Imports CloudStreet.WinForms.Controls.Controls
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Events
Imports CloudStreet.WinForms.Enumerations
Imports CloudStreet.WinForms.EventArguments
Imports CloudStreet.WinForms.Interfaces
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Constants
Imports CloudStreet.Reporting
Imports CloudStreet.WinForms.Colorscheme
Imports System.Media
Imports Telerik.WinControls.UI
Imports QUAVIRA.Domain
Imports ICSharpCode.SharpZipLib.Zip
Imports QUAVIRA.Business.Reporting
Imports CloudStreet.WinForms.Screens
Imports QUAVIRA.Main.Controls

#End Region

Namespace SalesOrder.Details

	Partial Public Class Fields
		Implements IFields
#Region " Fields "

		''' <summary>
		''' Has no instance fields, so its members are reached through the type name, for example
		''' SalesOrderLineGrid_Columns.ItemQty, rather than through a value of the structure.
		''' </summary>
		Friend Structure SalesOrderLineGrid_Columns

			''' <summary>
			''' These first six COLUMN_ properties match, by name and order, the six at the top of
			''' the credit line structure.
			''' </summary>
			Public Shared Property COLUMN_ISVALID() As GridColumn

			Public Shared Property COLUMN_HASCHANGED() As GridColumn

			Public Shared Property COLUMN_ISDELETED() As GridColumn

			Public Shared Property COLUMN_ERRORFLAG() As GridColumn

			Public Shared Property COLUMN_ERRORBUTTON() As GridColumn

			Public Shared Property COLUMN_ERRORTEXT() As GridColumn

			Public Shared Property BatchSize As GridColumn

			Public Shared Property HasGiftVoucher As GridColumn

			Public Shared Property IsBonded As GridColumn

			Public Shared Property IsBroking As GridColumn

			Public Shared Property IsDutyPaidAndHasNoGiftVoucher As GridColumn

			Public Shared Property ItemListPrice As GridColumn

			Public Shared Property Notes As GridColumn

			Public Shared Property RelatedPurchaseOrderLineID As GridColumn

			Public Shared Property RequestedQty As GridColumn

			Public Shared Property SalesOrderID As GridColumn

			Public Shared Property SalesOrderLineID As GridColumn

			Public Shared Property TrafficLightID As GridColumn

			Public Shared Property WooCommerceID As GridColumn

			Public Shared Property SalesOrderLineNo As GridColumn

			Public Shared Property VoucherNoText As GridColumn

			Public Shared Property ProductID As GridColumn

			Public Shared Property DispatchRotationNo As GridColumn

			Public Shared Property ItemPrice As GridColumn

			Public Shared Property ItemQty As GridColumn

			Public Shared Property ShortQty As GridColumn

			Public Shared Property LinePrice As GridColumn

			Public Shared Property BrokingItemPrice As GridColumn

			Public Shared Property BrokingLinePrice As GridColumn

			Public Shared Property MagicNo As GridColumn

			Public Shared Property WooCommerceVoucherNo As GridColumn

			Public Shared Property ShortNotes As GridColumn

			''' <summary>
			''' Both action button columns come last here, while the credit line structure ends with
			''' an edit button column and has no delete button column.
			''' </summary>
			Public Shared Property EditSalesOrderLineButton As GridColumn

			Public Shared Property DeleteButton As GridColumn

		End Structure

		''' <summary>
		''' Parallels the line structure for credit lines. It repeats the names SalesOrderID and
		''' ShortNotes, but each structure has its own Shared properties, so assigning one
		''' structure's SalesOrderID leaves the other's untouched.
		''' </summary>
		Friend Structure SalesOrderCreditLineGrid_Columns

			Public Shared Property COLUMN_ISVALID() As GridColumn

			Public Shared Property COLUMN_HASCHANGED() As GridColumn

			Public Shared Property COLUMN_ISDELETED() As GridColumn

			Public Shared Property COLUMN_ERRORFLAG() As GridColumn

			Public Shared Property COLUMN_ERRORBUTTON() As GridColumn

			Public Shared Property COLUMN_ERRORTEXT() As GridColumn

			Public Shared Property SalesOrderCreditLineID() As GridColumn

			Public Shared Property SalesOrderID() As GridColumn

			Public Shared Property CreditTypeName As GridColumn

			Public Shared Property SalesOrderLineNoText As GridColumn

			Public Shared Property ProductFullName As GridColumn

			Public Shared Property CreditItemPrice As GridColumn

			Public Shared Property CreditItemQty As GridColumn

			''' <summary>
			''' The credit line price is held in three columns (excluding VAT, VAT, including VAT),
			''' whereas the line structure has single ItemPrice and LinePrice columns.
			''' </summary>
			Public Shared Property CreditLinePriceExcVAT As GridColumn

			Public Shared Property CreditLinePriceVAT As GridColumn

			Public Shared Property CreditLinePriceIncVAT As GridColumn

			Public Shared Property ShortNotes As GridColumn

			Public Shared Property EditSalesOrderCreditLineButton As GridColumn

		End Structure

#End Region

	End Class

End Namespace
