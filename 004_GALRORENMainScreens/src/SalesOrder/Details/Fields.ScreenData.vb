Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Objects
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.RENNONOR

Namespace SalesOrder.Details

	Partial Public Class Fields
		Implements IFields

		''' <summary>
		''' Every column reference here is a Shared property, so there is one set for the whole
		''' application rather than one per grid or screen instance. Each stays Nothing until
		''' something assigns it, and reading a column before then returns Nothing.
		''' </summary>
		Friend Structure SalesOrderFileGrid_Columns
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn
			Public Shared Property FileRefID As GridColumn
			Public Shared Property SalesOrderFileID As GridColumn
			Public Shared Property SalesOrderID As GridColumn
			Public Shared Property FileRefFullName As GridColumn
			Public Shared Property LastUpdatedText As GridColumn
			Public Shared Property DownloadFileButton As GridColumn
			Public Shared Property ViewFileButton As GridColumn
			Public Shared Property DeleteButton As GridColumn
		End Structure
	End Class

	''' <summary>
	''' Module members are shared, so this cache state is held once per process and not per open
	''' screen. CacheItem is the order row that BusinessLogic.ApplyTabCount reads its tab counts
	''' from. The three combo caches sit beside it and are checked by IsValid.
	''' </summary>
	Module SCREENDATA

		Public Property CacheItem As CacheItem

		' combos etc
		Public Property CollectionAddressIDComboBox_CACHEITEM As CacheItem
		Public Property ClientInvoiceGroupTypeIDComboBox_CACHEITEM As CacheItem
		Public Property ClientInvoiceGroupIDComboBox_CACHEITEM As CacheItem

		''' <summary>
		''' Reports whether the held caches can still be used. The main CacheItem is required, but a
		''' combo cache that is Nothing is skipped rather than failing the check. At the first stale
		''' item, that item alone is set to Nothing and False is returned, so later items are not
		''' examined on that call.
		''' </summary>
		Public Function IsValid() As Boolean

			If CacheItem Is Nothing Then Return False

			' 01
			If DataLayer.SalesOrder.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
				' Because Or does not short-circuit, CacheExists is called and ExpiryDateTime is
				' read even when one test has already failed. An item whose ExpiryDateTime equals
				' Date.Now counts as expired. Once this is cleared, the next call returns False at
				' the Nothing check above.
				CacheItem = Nothing
				Return False
			End If

			' next for combos etc etc

			If CollectionAddressIDComboBox_CACHEITEM Is Nothing = False Then
				If DataLayer.Address_BySalesOrderID.CacheExists(CollectionAddressIDComboBox_CACHEITEM.CacheItemID) = False Or CollectionAddressIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
					' Clearing a stale combo cache means the next IsValid call skips it. That call
					' can then return True even though this combo has no cache.
					CollectionAddressIDComboBox_CACHEITEM = Nothing
					Return False
				End If
			End If

			If ClientInvoiceGroupTypeIDComboBox_CACHEITEM Is Nothing = False Then
				If DataLayer.ClientInvoiceGroupType.CacheExists(ClientInvoiceGroupTypeIDComboBox_CACHEITEM.CacheItemID) = False Or ClientInvoiceGroupTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
					ClientInvoiceGroupTypeIDComboBox_CACHEITEM = Nothing
					Return False
				End If
			End If

			If ClientInvoiceGroupIDComboBox_CACHEITEM Is Nothing = False Then
				If DataLayer.ClientInvoiceGroup.CacheExists(ClientInvoiceGroupIDComboBox_CACHEITEM.CacheItemID) = False Or ClientInvoiceGroupIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
					ClientInvoiceGroupIDComboBox_CACHEITEM = Nothing
					Return False
				End If
			End If

			Return True

		End Function

	End Module

	''' <summary>
	''' Follows the same pattern for the line grid's single cache. It returns False when the cache
	''' is Nothing or stale, and a stale item is cleared.
	''' </summary>
	Module SalesOrderLineGrid_DATA

		Public Property CacheItem As CacheItem

		Public Function IsValid() As Boolean

			If CacheItem Is Nothing Then Return False

			' 01
			If DataLayer.SalesOrderLine_List.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
				CacheItem = Nothing
				Return False
			End If

			Return True

		End Function

	End Module

	''' <summary>
	''' The list cache is required. The service contract and owner combo caches are optional and are
	''' checked only when present, as in SCREENDATA.IsValid.
	''' </summary>
	Module SalesOrderTransferLineGrid_DATA

		Public Property CacheItem As CacheItem

		' combos etc
		Public Property ServiceContractID_CACHEITEM As CacheItem
		Public Property SuggestedOwnerClientID_CACHEITEM As CacheItem

		Public Function IsValid() As Boolean

			If CacheItem Is Nothing Then Return False

			' 01
			If DataLayer.SalesOrderTransferLine_List.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
				CacheItem = Nothing
				Return False
			End If

			If ServiceContractID_CACHEITEM Is Nothing = False Then
				If DataLayer.ServiceContract_BySalesOrderID.CacheExists(ServiceContractID_CACHEITEM.CacheItemID) = False Or ServiceContractID_CACHEITEM.ExpiryDateTime <= Date.Now Then
					ServiceContractID_CACHEITEM = Nothing
					Return False
				End If
			End If

			If SuggestedOwnerClientID_CACHEITEM Is Nothing = False Then
				If DataLayer.Client_OwnerList.CacheExists(SuggestedOwnerClientID_CACHEITEM.CacheItemID) = False Or SuggestedOwnerClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
					SuggestedOwnerClientID_CACHEITEM = Nothing
					Return False
				End If
			End If

			Return True

		End Function

	End Module

	Module StockLocation_DeliveryPalletGrid_DATA

		Public Property CacheItem As CacheItem

		Public Function IsValid() As Boolean

			If CacheItem Is Nothing Then Return False

			' 01
			If DataLayer.StockLocation_DeliveryPalletList.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
				CacheItem = Nothing
				Return False
			End If

			Return True

		End Function

	End Module

	Module SalesOrderAssetTypeGrid_DATA

		Public Property CacheItem As CacheItem

		Public Function IsValid() As Boolean

			If CacheItem Is Nothing Then Return False

			' 01
			If DataLayer.SalesOrderAssetType_List.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
				CacheItem = Nothing
				Return False
			End If

			Return True

		End Function

	End Module

	Module SalesOrderFileGrid_DATA

		Public Property CacheItem As CacheItem

		Public Function IsValid() As Boolean

			If CacheItem Is Nothing Then Return False

			' 01
			If DataLayer.SalesOrderFile.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
				CacheItem = Nothing
				Return False
			End If

			Return True

		End Function

	End Module

	''' <summary>
	''' Unlike the modules above, each combo cache here is checked only when its filter combo box
	''' has Full permission. In that case a cache that is Nothing fails the check. With any other
	''' permission type the cache is ignored, even if it is stale or missing.
	''' </summary>
	Module TAB_SALESORDERLINE_FILTER_DATA

		' combos etc
		Public Property FilterAssetMatchTypeID_CACHEITEM As CacheItem
		Public Property AssetStatusID_CACHEITEM As CacheItem
		Public Property OriginalServiceContractID_CACHEITEM As CacheItem

		''' <summary>
		''' The checks run in order: asset match type, then asset status, then original service
		''' contract. The first failure returns False and clears only that cache.
		''' </summary>
		Public Function IsValid(fields As Fields) As Boolean

			If fields.SalesOrderLine_FilterAssetMatchTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = Security.PermissionType.Full Then
				If FilterAssetMatchTypeID_CACHEITEM Is Nothing Then Return False
				If DataLayer.AssetMatchType.CacheExists(FilterAssetMatchTypeID_CACHEITEM.CacheItemID) = False Or FilterAssetMatchTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
					FilterAssetMatchTypeID_CACHEITEM = Nothing
					Return False
				End If
			End If

			If fields.SalesOrderLine_AssetStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = Security.PermissionType.Full Then
				If AssetStatusID_CACHEITEM Is Nothing Then Return False
				If DataLayer.AssetStatus.CacheExists(AssetStatusID_CACHEITEM.CacheItemID) = False Or AssetStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then
					AssetStatusID_CACHEITEM = Nothing
					Return False
				End If
			End If

			If fields.SalesOrderLine_OriginalServiceContractIDFilterComboBox.ControlPermissions.CurrentPermissionType = Security.PermissionType.Full Then
				If OriginalServiceContractID_CACHEITEM Is Nothing Then Return False
				If DataLayer.ServiceContract_BySalesOrderID.CacheExists(OriginalServiceContractID_CACHEITEM.CacheItemID) = False Or OriginalServiceContractID_CACHEITEM.ExpiryDateTime <= Date.Now Then
					OriginalServiceContractID_CACHEITEM = Nothing
					Return False
				End If
			End If

			Return True

		End Function

	End Module

	''' <summary>
	''' Has a single permission-gated filter cache, and no list cache. When the combo box lacks Full
	''' permission this always returns True.
	''' </summary>
	Module TAB_SALESORDERTRANSFERLINE_FILTER_DATA

		' combos etc
		Public Property AssetTypeID_CACHEITEM As CacheItem

		Public Function IsValid(fields As Fields) As Boolean

			If fields.SalesOrderTransferLine_AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = Security.PermissionType.Full Then
				If AssetTypeID_CACHEITEM Is Nothing Then Return False
				If DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) = False Or AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
					AssetTypeID_CACHEITEM = Nothing
					Return False
				End If
			End If

			Return True

		End Function

	End Module

	''' <summary>
	''' The setters only ever raise HasSpawnCallValue and never lower it. For example, setting
	''' IsSalesOrderLineTab to True and then to False leaves HasSpawnCallValue True.
	''' </summary>
	Public Class SpawnParameters
		Implements ISpawnParameters

		''' <summary>
		''' Both flags start as False. None of the setters below changes
		''' HasVisibleFilterSpawnCallValue.
		''' </summary>
		Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

		''' <summary>
		''' The tab flags start as False rather than Nothing, so a getter returns False until a
		''' value is assigned.
		''' </summary>
		Private _IsSalesOrderLineTab As Boolean? = False
		Public Property IsSalesOrderLineTab As Boolean?
			Get
				Return Me._IsSalesOrderLineTab
			End Get
			Set(value As Boolean?)
				Me._IsSalesOrderLineTab = value
				If value IsNot Nothing Then
					' Only True marks a spawn value. Assigning False or Nothing stores the value
					' but leaves HasSpawnCallValue as it was.
					If value Then Me.HasSpawnCallValue = True
				End If
			End Set
		End Property

		Private _IsSalesOrderTransferLineTab As Boolean? = False
		Public Property IsSalesOrderTransferLineTab As Boolean?
			Get
				Return Me._IsSalesOrderTransferLineTab
			End Get
			Set(value As Boolean?)
				Me._IsSalesOrderTransferLineTab = value
				If value IsNot Nothing Then
					If value Then Me.HasSpawnCallValue = True
				End If
			End Set
		End Property

		Private _IsStockLocation_DeliveryPalletTab As Boolean? = False
		Public Property IsStockLocation_DeliveryPalletTab As Boolean?
			Get
				Return Me._IsStockLocation_DeliveryPalletTab
			End Get
			Set(value As Boolean?)
				Me._IsStockLocation_DeliveryPalletTab = value
				If value IsNot Nothing Then
					If value Then Me.HasSpawnCallValue = True
				End If
			End Set
		End Property

		''' <summary>
		''' Unlike the tab flags, the ID starts as Nothing.
		''' </summary>
		Private _SalesOrderID As Integer? = Nothing
		Public Property SalesOrderID As Integer?
			Get
				Return Me._SalesOrderID
			End Get
			Set(value As Integer?)
				Me._SalesOrderID = value
				' Any non-null ID, including 0 or a negative number, sets HasSpawnCallValue.
				' Assigning Nothing clears the stored ID but not the flag.
				If value IsNot Nothing Then
					Me.HasSpawnCallValue = True
				End If
			End Set
		End Property

	End Class

End Namespace
