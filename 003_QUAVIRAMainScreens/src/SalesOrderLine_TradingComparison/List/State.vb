' Holds a single read-only flag that is set once through the constructor.
Namespace SalesOrderLine_TradingComparison.List

	Public Structure State
		Public Sub New(ByVal HasNoGridData As Boolean)
			_HasNoGridData = HasNoGridData
		End Sub
		Public ReadOnly Property HasNoGridData As Boolean
	End Structure

End Namespace
