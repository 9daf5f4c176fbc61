' Holds the optional filter values a caller can pass when it spawns this screen. Each setter
' stores its value and sets HasSpawnCallValue once a real value arrives. No setter here ever
' clears that flag, so it stays True even if the value is later reset.
' DataBinder.RefreshTabFilters_MainTab reads these properties and copies every one that has a
' value into the matching Fields filter, but only while the main tab is not yet initialised.
Imports CloudStreet.WinForms

Namespace ExcelExport_ProductPrice.Editor
Public Class SpawnParameters
	Implements Interfaces.ISpawnParameters

#Region " SpawnParams "

	Public Property HasSpawnCallValue As Boolean _
		Implements Interfaces.ISpawnParameters.HasSpawnCallValue

	''' <summary>
	''' No setter in this class sets this flag; it keeps whatever value is assigned directly.
	''' </summary>
	Public Property HasVisibleFilterSpawnCallValue As Boolean _
		Implements Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

	Private _Main_ClientTypeID As Integer?
	Public Property Main_ClientTypeID As Integer?
		Get
			Return _Main_ClientTypeID
		End Get
		Set(Value As Integer?)
			_Main_ClientTypeID = Value
			' Any non-null ID counts, including 0, so passing an ID of 0 still marks the screen as
			' spawned with a value.
			If Value.HasValue Then HasSpawnCallValue = True
		End Set
	End Property

	Private _Main_DBSearchText As String
	Public Property Main_DBSearchText As String
		Get
			Return _Main_DBSearchText
		End Get
		Set(Value As String)
			_Main_DBSearchText = Value
			' The string test is Nothing only, so any non-Nothing text, however short, sets the
			' flag.
			If Value IsNot Nothing Then HasSpawnCallValue = True
		End Set
	End Property

	''' <summary>
	''' The Boolean backing fields start at False, not Nothing, so HasValue is already True.
	''' DataBinder therefore copies False into the filter even when the caller never set the flag.
	''' </summary>
	Private _Main_IsBiodynamic As Boolean? = False
	Public Property Main_IsBiodynamic As Boolean?
		Get
			Return _Main_IsBiodynamic
		End Get
		Set(Value As Boolean?)
			_Main_IsBiodynamic = Value
			' A nullable Boolean in an If counts only True as true. Setting True raises the flag;
			' setting False or Nothing stores the value but leaves HasSpawnCallValue unchanged.
			If Value Then HasSpawnCallValue = True
		End Set
	End Property

	Private _Main_IsFineWine As Boolean? = False
	Public Property Main_IsFineWine As Boolean?
		Get
			Return _Main_IsFineWine
		End Get
		Set(Value As Boolean?)
			_Main_IsFineWine = Value
			If Value Then HasSpawnCallValue = True
		End Set
	End Property

	Private _Main_IsOrganic As Boolean? = False
	Public Property Main_IsOrganic As Boolean?
		Get
			Return _Main_IsOrganic
		End Get
		Set(Value As Boolean?)
			_Main_IsOrganic = Value
			If Value Then HasSpawnCallValue = True
		End Set
	End Property

	Private _Main_IsSparkling As Boolean? = False
	Public Property Main_IsSparkling As Boolean?
		Get
			Return _Main_IsSparkling
		End Get
		Set(Value As Boolean?)
			_Main_IsSparkling = Value
			If Value Then HasSpawnCallValue = True
		End Set
	End Property

	Private _Main_ProducerID As Integer?
	Public Property Main_ProducerID As Integer?
		Get
			Return _Main_ProducerID
		End Get
		Set(Value As Integer?)
			_Main_ProducerID = Value
			If Value.HasValue Then HasSpawnCallValue = True
		End Set
	End Property

	Private _Main_ProductCategoryID As Integer?
	Public Property Main_ProductCategoryID As Integer?
		Get
			Return _Main_ProductCategoryID
		End Get
		Set(Value As Integer?)
			_Main_ProductCategoryID = Value
			If Value.HasValue Then HasSpawnCallValue = True
		End Set
	End Property

	Private _Main_ProductID As Integer?
	Public Property Main_ProductID As Integer?
		Get
			Return _Main_ProductID
		End Get
		Set(Value As Integer?)
			_Main_ProductID = Value
			If Value.HasValue Then HasSpawnCallValue = True
		End Set
	End Property

	Private _Main_ProductSubCategoryID As Integer?
	Public Property Main_ProductSubCategoryID As Integer?
		Get
			Return _Main_ProductSubCategoryID
		End Get
		Set(Value As Integer?)
			_Main_ProductSubCategoryID = Value
			If Value.HasValue Then HasSpawnCallValue = True
		End Set
	End Property

	Private _Main_ProductTypeID As Integer?
	Public Property Main_ProductTypeID As Integer?
		Get
			Return _Main_ProductTypeID
		End Get
		Set(Value As Integer?)
			_Main_ProductTypeID = Value
			If Value.HasValue Then HasSpawnCallValue = True
		End Set
	End Property

	Private _Main_StockTypeID As Integer?
	Public Property Main_StockTypeID As Integer?
		Get
			Return _Main_StockTypeID
		End Get
		Set(Value As Integer?)
			_Main_StockTypeID = Value
			If Value.HasValue Then HasSpawnCallValue = True
		End Set
	End Property

	Private _Main_SupplierID As Integer?
	Public Property Main_SupplierID As Integer?
		Get
			Return _Main_SupplierID
		End Get
		Set(Value As Integer?)
			_Main_SupplierID = Value
			If Value.HasValue Then HasSpawnCallValue = True
		End Set
	End Property

#End Region

End Class
End Namespace
