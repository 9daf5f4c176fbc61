' Three modules keep shared, module-level cache handles for the delivery method details and its
' two cost grids, and each module has an IsValid check. A caller stores a CacheItem after loading
' data and calls IsValid before reusing it. False means the handle is missing, no longer known to
' its data layer, or past its expiry. In the last two cases the stale handle is set to Nothing, so
' it has to be loaded again. Every caller shares the same module state.
Imports QUAVIRA.Common.Helpers

Namespace DeliveryMethod.Details

#Region " SCREENDATA "

	Module SCREENDATA

		''' <summary>
		''' Main cache handle, Nothing until a caller assigns one; IsValid fails while it is
		''' Nothing.
		''' </summary>
		Private _
			_CacheItem _
			As _
				QUAVIRA.Common.DAL. _
					Framework.CacheItem

		Public Property _
			CacheItem() _
			As _
				QUAVIRA.Common.DAL. _
					Framework.CacheItem
			Get
				Return _CacheItem
			End Get
			Set(ByVal Value _
				As _
				QUAVIRA.Common.DAL. _
					Framework.CacheItem)
				_CacheItem = Value
			End Set
		End Property

		''' <summary>
		''' Optional handle for the cost type combo list; while it is Nothing, IsValid skips its
		''' checks rather than failing.
		''' </summary>
		Private _
			_DeliveryCostTypeIDComboBox_CACHEITEM _
			As _
				QUAVIRA.Common.DAL. _
					Framework.CacheItem

		Public Property _
			DeliveryCostTypeIDComboBox_CACHEITEM() _
			As _
				QUAVIRA.Common.DAL. _
					Framework.CacheItem
			Get
				Return _DeliveryCostTypeIDComboBox_CACHEITEM
			End Get
			Set(ByVal Value _
				As _
				QUAVIRA.Common.DAL. _
					Framework.CacheItem)
				_DeliveryCostTypeIDComboBox_CACHEITEM = Value
			End Set
		End Property

		''' <summary>
		''' True only when the main handle is set, still exists in the DeliveryMethod cache and
		''' expires after Date.Now, and the combo handle, if set, passes the same two checks.
		''' </summary>
		Public Function IsValid() _
		As _
			Boolean

			If _CacheItem Is Nothing Then Return False

			' Or evaluates both operands, which works because _CacheItem is known to be set here;
			' an item whose ExpiryDateTime equals Date.Now already counts as expired, since the
			' test is strictly greater.
			If Not RENNONOR.DataLayer.DeliveryMethod.CacheExists( _
					_CacheItem.CacheItemID) _
				Or Not _CacheItem.ExpiryDateTime _
					> Date.Now Then
				' Clearing the handle makes later calls fail at the Nothing check until a fresh
				' item is assigned.
				_CacheItem = Nothing
				Return False
			End If

			If _DeliveryCostTypeIDComboBox_CACHEITEM _
			   IsNot Nothing Then
				If Not RENNONOR.DataLayer.DeliveryCostType _
						.CacheExists( _
							_DeliveryCostTypeIDComboBox_CACHEITEM _
								.CacheItemID) _
					Or Not _DeliveryCostTypeIDComboBox_CACHEITEM.ExpiryDateTime _
						> Date.Now Then
					' Only the combo handle is dropped here; the main handle stays set even though
					' the result is False.
					_DeliveryCostTypeIDComboBox_CACHEITEM _
						= Nothing
					Return False
				End If
			End If

			Return True
		End Function

	End Module

#End Region

#Region " DeliveryItemCostGrid_DATA "

	Module DeliveryItemCostGrid_DATA

		Private _CacheItem _
			As _
				QUAVIRA.Common.DAL. _
					Framework.CacheItem

		Public Property CacheItem() _
			As _
				QUAVIRA.Common.DAL. _
					Framework.CacheItem
			Get
				Return _CacheItem
			End Get
			Set(ByVal Value _
				As _
				QUAVIRA.Common.DAL. _
					Framework.CacheItem)
				_CacheItem = Value
			End Set
		End Property

		Private _ProductTypeID_CACHEITEM _
			As _
				QUAVIRA.Common.DAL. _
					Framework.CacheItem

		Public Property _
			ProductTypeID_CACHEITEM() _
			As _
				QUAVIRA.Common.DAL. _
					Framework.CacheItem
			Get
				Return _ProductTypeID_CACHEITEM
			End Get
			Set(ByVal Value _
				As _
				QUAVIRA.Common.DAL. _
					Framework.CacheItem)
				_ProductTypeID_CACHEITEM = Value
			End Set
		End Property

		''' <summary>
		''' Same rules as SCREENDATA.IsValid, checked against the DeliveryItemCost cache and, when
		''' set, the ProductType_SimpleList cache.
		''' </summary>
		Public Function IsValid() _
		As _
			Boolean

			If _CacheItem Is Nothing Then Return False

			If Not RENNONOR.DataLayer.DeliveryItemCost _
					.CacheExists( _
						_CacheItem.CacheItemID) _
				Or Not _CacheItem.ExpiryDateTime _
					> Date.Now Then
				_CacheItem = Nothing
				Return False
			End If

			If Not _ProductTypeID_CACHEITEM Is Nothing Then
				If Not RENNONOR.DataLayer.ProductType_SimpleList _
						.CacheExists( _
							_ProductTypeID_CACHEITEM _
								.CacheItemID) _
					Or Not _ProductTypeID_CACHEITEM _
						.ExpiryDateTime > Date.Now Then
					_ProductTypeID_CACHEITEM = _
						Nothing
					Return False
				End If
			End If

			Return True
		End Function

	End Module

#End Region

#Region " DeliveryBandCostGrid_DATA "

	Module DeliveryBandCostGrid_DATA

		Private _CacheItem _
			As _
				QUAVIRA.Common.DAL. _
					Framework.CacheItem

		Public Property _
			CacheItem() _
			As _
				QUAVIRA.Common.DAL. _
					Framework.CacheItem
			Get
				Return _CacheItem
			End Get
			Set(ByVal Value _
				As _
				QUAVIRA.Common.DAL. _
					Framework.CacheItem)
				_CacheItem = Value
			End Set
		End Property

		''' <summary>
		''' Single-handle form that checks only the DeliveryBandCost cache and the expiry time.
		''' </summary>
		Public Function IsValid() _
		As _
			Boolean

			If _CacheItem Is Nothing Then Return False

			If Not RENNONOR.DataLayer.DeliveryBandCost _
					.CacheExists( _
						_CacheItem.CacheItemID) _
				Or Not _CacheItem.ExpiryDateTime _
					> Date.Now Then
				_CacheItem = Nothing
				Return False
			End If

			Return True
		End Function

	End Module

#End Region

End Namespace
