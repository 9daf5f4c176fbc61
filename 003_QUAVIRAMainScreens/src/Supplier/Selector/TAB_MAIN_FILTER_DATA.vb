Option Explicit On
Option Strict On
Option Compare Binary

Imports CloudStreet.Reporting
Imports QUAVIRA.Common.DAL.Fields
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Security

Namespace Supplier.Selector

Friend Module TAB_MAIN_FILTER_DATA

	''' <summary>
	''' Always returns True without reading fields, so no main filter value blocks the search.
	''' </summary>
	Public Function IsValid(ByVal fields As Fields) As Boolean

		'Return false if there is any validation which fails
		Return True

	End Function

End Module


End Namespace
