' Keeps, as shared module-level state, the cache handles for the stocktake asset editor's main
' data set and for five combo box lists. Callers assign these handles after loading data and call
' IsValid before reusing them. A False result means the main handle is missing, or a stale handle
' was found and cleared, so data must be reloaded.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace StocktakeAsset.Editor

	''' <summary>
	''' Auto-Generated Screen Data Class for the Screen - StocktakeAsset.Editor
	''' </summary>
	Module SCREENDATA

		''' <summary>
		''' Handle for the editor's main data set; IsValid returns False while it is Nothing, unlike
		''' the combo handles.
		''' </summary>
		Dim _CacheItem As CacheItem
		Property CacheItem() As CacheItem
			Get
				Return _CacheItem
			End Get
			Set(ByVal value As CacheItem)
				_CacheItem = value
			End Set
		End Property

		''' <summary>
		''' Optional combo list handle; IsValid checks both client combo handles against the same
		''' Client_OwnerList cache store.
		''' </summary>
		Dim _BadgeClientIDComboBox_CACHEITEM As CacheItem
		Property BadgeClientIDComboBox_CACHEITEM() As CacheItem
			Get
				Return _BadgeClientIDComboBox_CACHEITEM
			End Get
			Set(ByVal value As CacheItem)
				_BadgeClientIDComboBox_CACHEITEM = value
			End Set
		End Property

		Dim _LabelClientIDComboBox_CACHEITEM As CacheItem
		Property LabelClientIDComboBox_CACHEITEM() As CacheItem
			Get
				Return _LabelClientIDComboBox_CACHEITEM
			End Get
			Set(ByVal value As CacheItem)
				_LabelClientIDComboBox_CACHEITEM = value
			End Set
		End Property

		Dim _ManufacturerIDComboBox_CACHEITEM As CacheItem
		Property ManufacturerIDComboBox_CACHEITEM() As CacheItem
			Get
				Return _ManufacturerIDComboBox_CACHEITEM
			End Get
			Set(ByVal value As CacheItem)
				_ManufacturerIDComboBox_CACHEITEM = value
			End Set
		End Property

		Dim _ManufactureYearComboBox_CACHEITEM As CacheItem
		Property ManufactureYearComboBox_CACHEITEM() As CacheItem
			Get
				Return _ManufactureYearComboBox_CACHEITEM
			End Get
			Set(ByVal value As CacheItem)
				_ManufactureYearComboBox_CACHEITEM = value
			End Set
		End Property

		Dim _AssetModelIDComboBox_CACHEITEM As CacheItem
		Property AssetModelIDComboBox_CACHEITEM() As CacheItem
			Get
				Return _AssetModelIDComboBox_CACHEITEM
			End Get
			Set(ByVal value As CacheItem)
				_AssetModelIDComboBox_CACHEITEM = value
			End Set
		End Property

		''' <summary>
		''' Checks the main handle first, then each combo handle in declaration order, and stops at
		''' the first failure. It clears only the failing handle, so later handles stay unchecked
		''' until the next call. Because Or does not short-circuit, CacheExists and the expiry test
		''' both run each time. An ExpiryDateTime of 10:00 already fails at exactly 10:00, since the
		''' test is &lt;=.
		''' </summary>
		Function IsValid() As Boolean

			'//check the validity of our CACHEITEM objects and data sets
			If CacheItem Is Nothing Then Return False
			' A handle fails if the data layer no longer holds its ID or its expiry has been
			' reached. Once cleared, IsValid keeps returning False at the Nothing test until a new
			' handle is assigned.
			If Not APSV.DataLayer.StocktakeAsset.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
				CacheItem = Nothing
				Return False
			End If

			' Nothing passes here; only a handle that has been set is verified.
			If BadgeClientIDComboBox_CACHEITEM IsNot Nothing Then
				If Not APSV.DataLayer.Client_OwnerList.CacheExists(BadgeClientIDComboBox_CACHEITEM.CacheItemID) Or BadgeClientIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					BadgeClientIDComboBox_CACHEITEM = Nothing
					Return False
				End If
			End If
			If LabelClientIDComboBox_CACHEITEM IsNot Nothing Then
				If Not APSV.DataLayer.Client_OwnerList.CacheExists(LabelClientIDComboBox_CACHEITEM.CacheItemID) Or LabelClientIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					LabelClientIDComboBox_CACHEITEM = Nothing
					Return False
				End If
			End If
			If ManufacturerIDComboBox_CACHEITEM IsNot Nothing Then
				If Not APSV.DataLayer.Manufacturer.CacheExists(ManufacturerIDComboBox_CACHEITEM.CacheItemID) Or ManufacturerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					ManufacturerIDComboBox_CACHEITEM = Nothing
					Return False
				End If
			End If
			If ManufactureYearComboBox_CACHEITEM IsNot Nothing Then
				If Not APSV.DataLayer.ManufactureYear.CacheExists(ManufactureYearComboBox_CACHEITEM.CacheItemID) Or ManufactureYearComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					ManufactureYearComboBox_CACHEITEM = Nothing
					Return False
				End If
			End If
			If AssetModelIDComboBox_CACHEITEM IsNot Nothing Then
				If Not APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelIDComboBox_CACHEITEM.CacheItemID) Or AssetModelIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					AssetModelIDComboBox_CACHEITEM = Nothing
					Return False
				End If
			End If

			'//all CACHEITEM objects have been tested for validity
			Return True

		End Function

	End Module

End Namespace
