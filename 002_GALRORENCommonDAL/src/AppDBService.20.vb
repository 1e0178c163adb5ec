Imports GALROREN.Common

Partial Public Class AppDBService

#Region "Silos"


  'StockLocation_DispatchLayerList
  Public ReadOnly Property StockLocation_DispatchLayerList() As Silos.StockLocation_DispatchLayerList.API
    Get
      ' The accessor is built on the first read of this property, and the same instance is
      ' returned on every later read. These getters assign the field only while it is Nothing.
      ' Reading the property is enough to create the accessor, so code that only needs to know
      ' whether it was used should read the matching _IsInstantiated property instead.
      If _stockLocation_DispatchLayerList Is Nothing Then
        ' The credentials are read from DBConnection.AppDbCredentials once, when the accessor is
        ' built. An accessor that already exists keeps what it was given and is not rebuilt if
        ' AppDbCredentials later returns a different value.
        _stockLocation_DispatchLayerList = New Silos.StockLocation_DispatchLayerList.API(DBConnection.AppDbCredentials)
      End If
      ' The flag is set only after construction returns. If the API constructor throws, the
      ' field and the flag both stay unset, and the next read tries construction again. The flag
      ' is also set again on every later read, which has no effect once it is True.
      _stockLocation_DispatchLayerList_IsInstantiated = True
      ' The caller gets the shared instance, so any state it keeps carries over to every other
      ' caller of this service.
      Return _stockLocation_DispatchLayerList
    End Get
  End Property
  ''' <summary>
  ''' Reading this flag never builds the accessor, so it can be checked without side effects. It
  ''' is False until StockLocation_DispatchLayerSimpleList has been read through to the end at
  ''' least once.
  ''' </summary>
  Public ReadOnly Property StockLocation_DispatchLayerSimpleList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_DispatchLayerSimpleList_IsInstantiated
    End Get
  End Property
  'StockLocation_DispatchLayerSimpleList
  Public ReadOnly Property StockLocation_DispatchLayerSimpleList() As Silos.StockLocation_DispatchLayerSimpleList.API
    Get
      ' This is the same pattern as StockLocation_DispatchLayerList: build on the first read,
      ' then reuse. Every accessor in this region follows it, so a new one must keep the Nothing
      ' check, the construction, the flag assignment and the return in this order.
      If _stockLocation_DispatchLayerSimpleList Is Nothing Then
        _stockLocation_DispatchLayerSimpleList = New Silos.StockLocation_DispatchLayerSimpleList.API(DBConnection.AppDbCredentials)
      End If
      ' If this line moved above the construction, a throwing constructor would leave the flag
      ' True while the field stayed Nothing.
      _stockLocation_DispatchLayerSimpleList_IsInstantiated = True
      Return _stockLocation_DispatchLayerSimpleList
    End Get
  End Property
  ''' <summary>
  ''' The flag only reports use. It says nothing about whether any database work through the
  ''' accessor succeeded.
  ''' </summary>
  Public ReadOnly Property StockLocation_DispatchPallet_IsInstantiated() As Boolean
    Get
      Return _stockLocation_DispatchPallet_IsInstantiated
    End Get
  End Property
  'StockLocation_DispatchPallet
  Public ReadOnly Property StockLocation_DispatchPallet() As Silos.StockLocation_DispatchPallet.API
    Get
      ' The check is on the field rather than the flag, so the flag's value never decides
      ' whether construction happens.
      If _stockLocation_DispatchPallet Is Nothing Then
        _stockLocation_DispatchPallet = New Silos.StockLocation_DispatchPallet.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_DispatchPallet_IsInstantiated = True
      Return _stockLocation_DispatchPallet
    End Get
  End Property
  ''' <summary>
  ''' The flag is False until StockLocation_DispatchPalletIsCompleteOrClosedList has been read
  ''' once, and stays True after that for as long as this service lives.
  ''' </summary>
  Public ReadOnly Property StockLocation_DispatchPalletIsCompleteOrClosedList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_DispatchPalletIsCompleteOrClosedList_IsInstantiated
    End Get
  End Property
  'StockLocation_DispatchPalletIsCompleteOrClosedList
  Public ReadOnly Property StockLocation_DispatchPalletIsCompleteOrClosedList() As Silos.StockLocation_DispatchPalletIsCompleteOrClosedList.API
    Get
      ' The accessor is only built after the first read, so the service costs nothing for
      ' accessors that are never used.
      If _stockLocation_DispatchPalletIsCompleteOrClosedList Is Nothing Then
        _stockLocation_DispatchPalletIsCompleteOrClosedList = New Silos.StockLocation_DispatchPalletIsCompleteOrClosedList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_DispatchPalletIsCompleteOrClosedList_IsInstantiated = True
      Return _stockLocation_DispatchPalletIsCompleteOrClosedList
    End Get
  End Property
  Public ReadOnly Property StockLocation_DispatchPalletLabel_IsInstantiated() As Boolean
    Get
      Return _stockLocation_DispatchPalletLabel_IsInstantiated
    End Get
  End Property
  'StockLocation_DispatchPalletLabel
  Public ReadOnly Property StockLocation_DispatchPalletLabel() As Silos.StockLocation_DispatchPalletLabel.API
    Get
      ' This label accessor and the other label accessors (StockLocation_HandlingUnitLabel,
      ' StockLocation_StockCageLabel) are separate instances with separate flags. Using one does
      ' not mark the others as used.
      If _stockLocation_DispatchPalletLabel Is Nothing Then
        _stockLocation_DispatchPalletLabel = New Silos.StockLocation_DispatchPalletLabel.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_DispatchPalletLabel_IsInstantiated = True
      Return _stockLocation_DispatchPalletLabel
    End Get
  End Property
  Public ReadOnly Property StockLocation_DispatchPalletList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_DispatchPalletList_IsInstantiated
    End Get
  End Property
  'StockLocation_DispatchPalletList
  Public ReadOnly Property StockLocation_DispatchPalletList() As Silos.StockLocation_DispatchPalletList.API
    Get
      ' The list and the single-item accessor for dispatch pallets are built independently.
      ' Reading StockLocation_DispatchPalletList does not create StockLocation_DispatchPallet.
      If _stockLocation_DispatchPalletList Is Nothing Then
        _stockLocation_DispatchPalletList = New Silos.StockLocation_DispatchPalletList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_DispatchPalletList_IsInstantiated = True
      Return _stockLocation_DispatchPalletList
    End Get
  End Property
  Public ReadOnly Property StockLocation_DispatchPalletParentStockLocationID_IsInstantiated() As Boolean
    Get
      Return _stockLocation_DispatchPalletParentStockLocationID_IsInstantiated
    End Get
  End Property
  'StockLocation_DispatchPalletParentStockLocationID
  Public ReadOnly Property StockLocation_DispatchPalletParentStockLocationID() As Silos.StockLocation_DispatchPalletParentStockLocationID.API
    Get
      ' The accessor is created with the same DBConnection.AppDbCredentials as its siblings.
      ' Accessors created at different times may still hold different credentials if that value
      ' changed in between.
      If _stockLocation_DispatchPalletParentStockLocationID Is Nothing Then
        _stockLocation_DispatchPalletParentStockLocationID = New Silos.StockLocation_DispatchPalletParentStockLocationID.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_DispatchPalletParentStockLocationID_IsInstantiated = True
      Return _stockLocation_DispatchPalletParentStockLocationID
    End Get
  End Property
  ''' <summary>
  ''' The flag reads False until the first successful read of StockLocation_EmptyStockCage.
  ''' </summary>
  Public ReadOnly Property StockLocation_EmptyStockCage_IsInstantiated() As Boolean
    Get
      Return _stockLocation_EmptyStockCage_IsInstantiated
    End Get
  End Property
  'StockLocation_EmptyStockCage
  Public ReadOnly Property StockLocation_EmptyStockCage() As Silos.StockLocation_EmptyStockCage.API
    Get
      ' Build on the first read, then reuse the instance.
      If _stockLocation_EmptyStockCage Is Nothing Then
        _stockLocation_EmptyStockCage = New Silos.StockLocation_EmptyStockCage.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_EmptyStockCage_IsInstantiated = True
      Return _stockLocation_EmptyStockCage
    End Get
  End Property
  Public ReadOnly Property StockLocation_GenerateStockCage_IsInstantiated() As Boolean
    Get
      Return _stockLocation_GenerateStockCage_IsInstantiated
    End Get
  End Property
  'StockLocation_GenerateStockCage
  Public ReadOnly Property StockLocation_GenerateStockCage() As Silos.StockLocation_GenerateStockCage.API
    Get
      ' A failed construction here leaves _stockLocation_GenerateStockCage as Nothing, so the
      ' next read attempts construction again.
      If _stockLocation_GenerateStockCage Is Nothing Then
        _stockLocation_GenerateStockCage = New Silos.StockLocation_GenerateStockCage.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_GenerateStockCage_IsInstantiated = True
      Return _stockLocation_GenerateStockCage
    End Get
  End Property
  Public ReadOnly Property StockLocation_HandlingUnit_IsInstantiated() As Boolean
    Get
      Return _stockLocation_HandlingUnit_IsInstantiated
    End Get
  End Property
  'StockLocation_HandlingUnit
  Public ReadOnly Property StockLocation_HandlingUnit() As Silos.StockLocation_HandlingUnit.API
    Get
      ' There is one StockLocation_HandlingUnit instance per AppDBService. A separate service
      ' instance has its own field and builds its own accessor.
      If _stockLocation_HandlingUnit Is Nothing Then
        _stockLocation_HandlingUnit = New Silos.StockLocation_HandlingUnit.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_HandlingUnit_IsInstantiated = True
      Return _stockLocation_HandlingUnit
    End Get
  End Property
  Public ReadOnly Property StockLocation_HandlingUnitLabel_IsInstantiated() As Boolean
    Get
      Return _stockLocation_HandlingUnitLabel_IsInstantiated
    End Get
  End Property
  'StockLocation_HandlingUnitLabel
  Public ReadOnly Property StockLocation_HandlingUnitLabel() As Silos.StockLocation_HandlingUnitLabel.API
    Get
      If _stockLocation_HandlingUnitLabel Is Nothing Then
        _stockLocation_HandlingUnitLabel = New Silos.StockLocation_HandlingUnitLabel.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_HandlingUnitLabel_IsInstantiated = True
      Return _stockLocation_HandlingUnitLabel
    End Get
  End Property
  Public ReadOnly Property StockLocation_HandlingUnitList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_HandlingUnitList_IsInstantiated
    End Get
  End Property
  'StockLocation_HandlingUnitList
  Public ReadOnly Property StockLocation_HandlingUnitList() As Silos.StockLocation_HandlingUnitList.API
    Get
      ' The same build-once pattern applies. The handling-unit list accessor is independent of
      ' StockLocation_HandlingUnit.
      If _stockLocation_HandlingUnitList Is Nothing Then
        _stockLocation_HandlingUnitList = New Silos.StockLocation_HandlingUnitList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_HandlingUnitList_IsInstantiated = True
      Return _stockLocation_HandlingUnitList
    End Get
  End Property
  Public ReadOnly Property StockLocation_HandlingUnitParentStockLocationID_IsInstantiated() As Boolean
    Get
      Return _stockLocation_HandlingUnitParentStockLocationID_IsInstantiated
    End Get
  End Property
  'StockLocation_HandlingUnitParentStockLocationID
  Public ReadOnly Property StockLocation_HandlingUnitParentStockLocationID() As Silos.StockLocation_HandlingUnitParentStockLocationID.API
    Get
      ' The flag below is set only when this getter finishes without an exception.
      If _stockLocation_HandlingUnitParentStockLocationID Is Nothing Then
        _stockLocation_HandlingUnitParentStockLocationID = New Silos.StockLocation_HandlingUnitParentStockLocationID.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_HandlingUnitParentStockLocationID_IsInstantiated = True
      Return _stockLocation_HandlingUnitParentStockLocationID
    End Get
  End Property
  Public ReadOnly Property StockLocation_ItemList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_ItemList_IsInstantiated
    End Get
  End Property
  'StockLocation_ItemList
  Public ReadOnly Property StockLocation_ItemList() As Silos.StockLocation_ItemList.API
    Get
      ' Reading StockLocation_ItemList does not create StockLocation_ItemReportList. Each
      ' accessor has its own field and flag.
      If _stockLocation_ItemList Is Nothing Then
        _stockLocation_ItemList = New Silos.StockLocation_ItemList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_ItemList_IsInstantiated = True
      Return _stockLocation_ItemList
    End Get
  End Property
  Public ReadOnly Property StockLocation_ItemReportList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_ItemReportList_IsInstantiated
    End Get
  End Property
  'StockLocation_ItemReportList
  Public ReadOnly Property StockLocation_ItemReportList() As Silos.StockLocation_ItemReportList.API
    Get
      If _stockLocation_ItemReportList Is Nothing Then
        _stockLocation_ItemReportList = New Silos.StockLocation_ItemReportList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_ItemReportList_IsInstantiated = True
      Return _stockLocation_ItemReportList
    End Get
  End Property
  Public ReadOnly Property StockLocation_Overnight_IsInstantiated() As Boolean
    Get
      Return _stockLocation_Overnight_IsInstantiated
    End Get
  End Property
  'StockLocation_Overnight
  Public ReadOnly Property StockLocation_Overnight() As Silos.StockLocation_Overnight.API
    Get
      ' Build on the first read, then reuse the instance.
      If _stockLocation_Overnight Is Nothing Then
        _stockLocation_Overnight = New Silos.StockLocation_Overnight.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_Overnight_IsInstantiated = True
      Return _stockLocation_Overnight
    End Get
  End Property
  Public ReadOnly Property StockLocation_SimpleList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_SimpleList_IsInstantiated
    End Get
  End Property
  'StockLocation_SimpleList
  Public ReadOnly Property StockLocation_SimpleList() As Silos.StockLocation_SimpleList.API
    Get
      If _stockLocation_SimpleList Is Nothing Then
        _stockLocation_SimpleList = New Silos.StockLocation_SimpleList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_SimpleList_IsInstantiated = True
      Return _stockLocation_SimpleList
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockCage_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockCage_IsInstantiated
    End Get
  End Property
  'StockLocation_StockCage
  Public ReadOnly Property StockLocation_StockCage() As Silos.StockLocation_StockCage.API
    Get
      ' The single stock cage accessor is kept apart from the list, count, search, label and
      ' mixed-asset accessors below. Each one is built only when it is read.
      If _stockLocation_StockCage Is Nothing Then
        _stockLocation_StockCage = New Silos.StockLocation_StockCage.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockCage_IsInstantiated = True
      Return _stockLocation_StockCage
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockCageByHandlingUnitList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockCageByHandlingUnitList_IsInstantiated
    End Get
  End Property
  'StockLocation_StockCageByHandlingUnitList
  Public ReadOnly Property StockLocation_StockCageByHandlingUnitList() As Silos.StockLocation_StockCageByHandlingUnitList.API
    Get
      If _stockLocation_StockCageByHandlingUnitList Is Nothing Then
        _stockLocation_StockCageByHandlingUnitList = New Silos.StockLocation_StockCageByHandlingUnitList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockCageByHandlingUnitList_IsInstantiated = True
      Return _stockLocation_StockCageByHandlingUnitList
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockCageCount_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockCageCount_IsInstantiated
    End Get
  End Property
  'StockLocation_StockCageCount
  Public ReadOnly Property StockLocation_StockCageCount() As Silos.StockLocation_StockCageCount.API
    Get
      ' The count accessor is built on the first read, like the others. Checking
      ' StockLocation_StockCageCount_IsInstantiated does not build it.
      If _stockLocation_StockCageCount Is Nothing Then
        _stockLocation_StockCageCount = New Silos.StockLocation_StockCageCount.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockCageCount_IsInstantiated = True
      Return _stockLocation_StockCageCount
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockCageLabel_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockCageLabel_IsInstantiated
    End Get
  End Property
  'StockLocation_StockCageLabel
  Public ReadOnly Property StockLocation_StockCageLabel() As Silos.StockLocation_StockCageLabel.API
    Get
      If _stockLocation_StockCageLabel Is Nothing Then
        _stockLocation_StockCageLabel = New Silos.StockLocation_StockCageLabel.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockCageLabel_IsInstantiated = True
      Return _stockLocation_StockCageLabel
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockCageList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockCageList_IsInstantiated
    End Get
  End Property
  'StockLocation_StockCageList
  Public ReadOnly Property StockLocation_StockCageList() As Silos.StockLocation_StockCageList.API
    Get
      If _stockLocation_StockCageList Is Nothing Then
        _stockLocation_StockCageList = New Silos.StockLocation_StockCageList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockCageList_IsInstantiated = True
      Return _stockLocation_StockCageList
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockCageMixedAsset_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockCageMixedAsset_IsInstantiated
    End Get
  End Property
  'StockLocation_StockCageMixedAsset
  Public ReadOnly Property StockLocation_StockCageMixedAsset() As Silos.StockLocation_StockCageMixedAsset.API
    Get
      ' StockLocation_StockCageMixedAsset and StockLocation_StockCageMixedAssetList each hold
      ' their own accessor. Neither is created by reading the other.
      If _stockLocation_StockCageMixedAsset Is Nothing Then
        _stockLocation_StockCageMixedAsset = New Silos.StockLocation_StockCageMixedAsset.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockCageMixedAsset_IsInstantiated = True
      Return _stockLocation_StockCageMixedAsset
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockCageMixedAssetList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockCageMixedAssetList_IsInstantiated
    End Get
  End Property
  'StockLocation_StockCageMixedAssetList
  Public ReadOnly Property StockLocation_StockCageMixedAssetList() As Silos.StockLocation_StockCageMixedAssetList.API
    Get
      If _stockLocation_StockCageMixedAssetList Is Nothing Then
        _stockLocation_StockCageMixedAssetList = New Silos.StockLocation_StockCageMixedAssetList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockCageMixedAssetList_IsInstantiated = True
      Return _stockLocation_StockCageMixedAssetList
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockCageParentStockLocationID_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockCageParentStockLocationID_IsInstantiated
    End Get
  End Property
  'StockLocation_StockCageParentStockLocationID
  Public ReadOnly Property StockLocation_StockCageParentStockLocationID() As Silos.StockLocation_StockCageParentStockLocationID.API
    Get
      If _stockLocation_StockCageParentStockLocationID Is Nothing Then
        _stockLocation_StockCageParentStockLocationID = New Silos.StockLocation_StockCageParentStockLocationID.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockCageParentStockLocationID_IsInstantiated = True
      Return _stockLocation_StockCageParentStockLocationID
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockCageSearch_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockCageSearch_IsInstantiated
    End Get
  End Property
  'StockLocation_StockCageSearch
  Public ReadOnly Property StockLocation_StockCageSearch() As Silos.StockLocation_StockCageSearch.API
    Get
      ' Build on the first read, then reuse the instance.
      If _stockLocation_StockCageSearch Is Nothing Then
        _stockLocation_StockCageSearch = New Silos.StockLocation_StockCageSearch.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockCageSearch_IsInstantiated = True
      Return _stockLocation_StockCageSearch
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockCageSimpleList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockCageSimpleList_IsInstantiated
    End Get
  End Property
  'StockLocation_StockCageSimpleList
  Public ReadOnly Property StockLocation_StockCageSimpleList() As Silos.StockLocation_StockCageSimpleList.API
    Get
      If _stockLocation_StockCageSimpleList Is Nothing Then
        _stockLocation_StockCageSimpleList = New Silos.StockLocation_StockCageSimpleList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockCageSimpleList_IsInstantiated = True
      Return _stockLocation_StockCageSimpleList
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockLayerList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockLayerList_IsInstantiated
    End Get
  End Property
  'StockLocation_StockLayerList
  Public ReadOnly Property StockLocation_StockLayerList() As Silos.StockLocation_StockLayerList.API
    Get
      ' Stock layers and dispatch layers each have a full list and a simple list, and each of
      ' those is a separate accessor.
      If _stockLocation_StockLayerList Is Nothing Then
        _stockLocation_StockLayerList = New Silos.StockLocation_StockLayerList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockLayerList_IsInstantiated = True
      Return _stockLocation_StockLayerList
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockLayerSimpleList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockLayerSimpleList_IsInstantiated
    End Get
  End Property
  'StockLocation_StockLayerSimpleList
  Public ReadOnly Property StockLocation_StockLayerSimpleList() As Silos.StockLocation_StockLayerSimpleList.API
    Get
      If _stockLocation_StockLayerSimpleList Is Nothing Then
        _stockLocation_StockLayerSimpleList = New Silos.StockLocation_StockLayerSimpleList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockLayerSimpleList_IsInstantiated = True
      Return _stockLocation_StockLayerSimpleList
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockLocation_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockLocation_IsInstantiated
    End Get
  End Property
  'StockLocation_StockLocation
  Public ReadOnly Property StockLocation_StockLocation() As Silos.StockLocation_StockLocation.API
    Get
      ' There is one instance for the life of this service. Later reads return it without
      ' checking the credentials again.
      If _stockLocation_StockLocation Is Nothing Then
        _stockLocation_StockLocation = New Silos.StockLocation_StockLocation.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockLocation_IsInstantiated = True
      Return _stockLocation_StockLocation
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockLocationList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockLocationList_IsInstantiated
    End Get
  End Property
  'StockLocation_StockLocationList
  Public ReadOnly Property StockLocation_StockLocationList() As Silos.StockLocation_StockLocationList.API
    Get
      If _stockLocation_StockLocationList Is Nothing Then
        _stockLocation_StockLocationList = New Silos.StockLocation_StockLocationList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockLocationList_IsInstantiated = True
      Return _stockLocation_StockLocationList
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockTakeSearch_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockTakeSearch_IsInstantiated
    End Get
  End Property
  'StockLocation_StockTakeSearch
  Public ReadOnly Property StockLocation_StockTakeSearch() As Silos.StockLocation_StockTakeSearch.API
    Get
      ' This accessor is separate from the StockTake group further down. Reading it does not
      ' create StockTake or any of the Stocktake_ accessors.
      If _stockLocation_StockTakeSearch Is Nothing Then
        _stockLocation_StockTakeSearch = New Silos.StockLocation_StockTakeSearch.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockTakeSearch_IsInstantiated = True
      Return _stockLocation_StockTakeSearch
    End Get
  End Property
  Public ReadOnly Property StockLocation_SuggestedDispatchPallet_IsInstantiated() As Boolean
    Get
      Return _stockLocation_SuggestedDispatchPallet_IsInstantiated
    End Get
  End Property
  'StockLocation_SuggestedDispatchPallet
  Public ReadOnly Property StockLocation_SuggestedDispatchPallet() As Silos.StockLocation_SuggestedDispatchPallet.API
    Get
      ' The suggestion accessors (dispatch pallet, stock cage by asset ID, stock cage check-in)
      ' are created independently of one another.
      If _stockLocation_SuggestedDispatchPallet Is Nothing Then
        _stockLocation_SuggestedDispatchPallet = New Silos.StockLocation_SuggestedDispatchPallet.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_SuggestedDispatchPallet_IsInstantiated = True
      Return _stockLocation_SuggestedDispatchPallet
    End Get
  End Property
  Public ReadOnly Property StockLocation_SuggestedStockCageByAssetID_IsInstantiated() As Boolean
    Get
      Return _stockLocation_SuggestedStockCageByAssetID_IsInstantiated
    End Get
  End Property
  'StockLocation_SuggestedStockCageByAssetID
  Public ReadOnly Property StockLocation_SuggestedStockCageByAssetID() As Silos.StockLocation_SuggestedStockCageByAssetID.API
    Get
      If _stockLocation_SuggestedStockCageByAssetID Is Nothing Then
        _stockLocation_SuggestedStockCageByAssetID = New Silos.StockLocation_SuggestedStockCageByAssetID.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_SuggestedStockCageByAssetID_IsInstantiated = True
      Return _stockLocation_SuggestedStockCageByAssetID
    End Get
  End Property
  Public ReadOnly Property StockLocation_SuggestedStockCageCheckIn_IsInstantiated() As Boolean
    Get
      Return _stockLocation_SuggestedStockCageCheckIn_IsInstantiated
    End Get
  End Property
  'StockLocation_SuggestedStockCageCheckIn
  Public ReadOnly Property StockLocation_SuggestedStockCageCheckIn() As Silos.StockLocation_SuggestedStockCageCheckIn.API
    Get
      If _stockLocation_SuggestedStockCageCheckIn Is Nothing Then
        _stockLocation_SuggestedStockCageCheckIn = New Silos.StockLocation_SuggestedStockCageCheckIn.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_SuggestedStockCageCheckIn_IsInstantiated = True
      Return _stockLocation_SuggestedStockCageCheckIn
    End Get
  End Property
  Public ReadOnly Property StockLocation_Summary_IsInstantiated() As Boolean
    Get
      Return _stockLocation_Summary_IsInstantiated
    End Get
  End Property
  'StockLocation_Summary
  Public ReadOnly Property StockLocation_Summary() As Silos.StockLocation_Summary.API
    Get
      ' Build on the first read, then reuse the instance.
      If _stockLocation_Summary Is Nothing Then
        _stockLocation_Summary = New Silos.StockLocation_Summary.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_Summary_IsInstantiated = True
      Return _stockLocation_Summary
    End Get
  End Property
  Public ReadOnly Property StockLocation_Validate_IsInstantiated() As Boolean
    Get
      Return _stockLocation_Validate_IsInstantiated
    End Get
  End Property
  'StockLocation_Validate
  Public ReadOnly Property StockLocation_Validate() As Silos.StockLocation_Validate.API
    Get
      ' A throwing constructor leaves both _stockLocation_Validate and its flag unset, so the
      ' next read retries.
      If _stockLocation_Validate Is Nothing Then
        _stockLocation_Validate = New Silos.StockLocation_Validate.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_Validate_IsInstantiated = True
      Return _stockLocation_Validate
    End Get
  End Property
  ''' <summary>
  ''' The StockLocationMovement flags follow the same rule as the StockLocation ones. They are
  ''' True only after their own getter has finished once.
  ''' </summary>
  Public ReadOnly Property StockLocationMovement_HandlingUnitStockCageList_IsInstantiated() As Boolean
    Get
      Return _stockLocationMovement_HandlingUnitStockCageList_IsInstantiated
    End Get
  End Property
  'StockLocationMovement_HandlingUnitStockCageList
  Public ReadOnly Property StockLocationMovement_HandlingUnitStockCageList() As Silos.StockLocationMovement_HandlingUnitStockCageList.API
    Get
      ' Build on the first read, then reuse the instance.
      If _stockLocationMovement_HandlingUnitStockCageList Is Nothing Then
        _stockLocationMovement_HandlingUnitStockCageList = New Silos.StockLocationMovement_HandlingUnitStockCageList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocationMovement_HandlingUnitStockCageList_IsInstantiated = True
      Return _stockLocationMovement_HandlingUnitStockCageList
    End Get
  End Property
  Public ReadOnly Property StockLocationMovement_ItemStockLocationList_IsInstantiated() As Boolean
    Get
      Return _stockLocationMovement_ItemStockLocationList_IsInstantiated
    End Get
  End Property
  'StockLocationMovement_ItemStockLocationList
  Public ReadOnly Property StockLocationMovement_ItemStockLocationList() As Silos.StockLocationMovement_ItemStockLocationList.API
    Get
      If _stockLocationMovement_ItemStockLocationList Is Nothing Then
        _stockLocationMovement_ItemStockLocationList = New Silos.StockLocationMovement_ItemStockLocationList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocationMovement_ItemStockLocationList_IsInstantiated = True
      Return _stockLocationMovement_ItemStockLocationList
    End Get
  End Property
  Public ReadOnly Property StockLocationMovement_List_IsInstantiated() As Boolean
    Get
      Return _stockLocationMovement_List_IsInstantiated
    End Get
  End Property
  'StockLocationMovement_List
  Public ReadOnly Property StockLocationMovement_List() As Silos.StockLocationMovement_List.API
    Get
      ' StockLocationMovement_List is created independently of the report, pick list and
      ' stocktake movement lists below.
      If _stockLocationMovement_List Is Nothing Then
        _stockLocationMovement_List = New Silos.StockLocationMovement_List.API(DBConnection.AppDbCredentials)
      End If
      _stockLocationMovement_List_IsInstantiated = True
      Return _stockLocationMovement_List
    End Get
  End Property
  Public ReadOnly Property StockLocationMovement_PickListList_IsInstantiated() As Boolean
    Get
      Return _stockLocationMovement_PickListList_IsInstantiated
    End Get
  End Property
  'StockLocationMovement_PickListList
  Public ReadOnly Property StockLocationMovement_PickListList() As Silos.StockLocationMovement_PickListList.API
    Get
      If _stockLocationMovement_PickListList Is Nothing Then
        _stockLocationMovement_PickListList = New Silos.StockLocationMovement_PickListList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocationMovement_PickListList_IsInstantiated = True
      Return _stockLocationMovement_PickListList
    End Get
  End Property
  Public ReadOnly Property StockLocationMovement_ReportList_IsInstantiated() As Boolean
    Get
      Return _stockLocationMovement_ReportList_IsInstantiated
    End Get
  End Property
  'StockLocationMovement_ReportList
  Public ReadOnly Property StockLocationMovement_ReportList() As Silos.StockLocationMovement_ReportList.API
    Get
      If _stockLocationMovement_ReportList Is Nothing Then
        _stockLocationMovement_ReportList = New Silos.StockLocationMovement_ReportList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocationMovement_ReportList_IsInstantiated = True
      Return _stockLocationMovement_ReportList
    End Get
  End Property
  Public ReadOnly Property StockLocationMovement_StocktakeList_IsInstantiated() As Boolean
    Get
      Return _stockLocationMovement_StocktakeList_IsInstantiated
    End Get
  End Property
  'StockLocationMovement_StocktakeList
  Public ReadOnly Property StockLocationMovement_StocktakeList() As Silos.StockLocationMovement_StocktakeList.API
    Get
      ' The stocktake movement list is separate from Stocktake_List. Reading one does not create
      ' the other.
      If _stockLocationMovement_StocktakeList Is Nothing Then
        _stockLocationMovement_StocktakeList = New Silos.StockLocationMovement_StocktakeList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocationMovement_StocktakeList_IsInstantiated = True
      Return _stockLocationMovement_StocktakeList
    End Get
  End Property
  Public ReadOnly Property StockLocationStatus_IsInstantiated() As Boolean
    Get
      Return _stockLocationStatus_IsInstantiated
    End Get
  End Property
  'StockLocationStatus
  Public ReadOnly Property StockLocationStatus() As Silos.StockLocationStatus.API
    Get
      ' Build on the first read, then reuse the instance.
      If _stockLocationStatus Is Nothing Then
        _stockLocationStatus = New Silos.StockLocationStatus.API(DBConnection.AppDbCredentials)
      End If
      _stockLocationStatus_IsInstantiated = True
      Return _stockLocationStatus
    End Get
  End Property
  Public ReadOnly Property StockLocationType_SimpleList_IsInstantiated() As Boolean
    Get
      Return _stockLocationType_SimpleList_IsInstantiated
    End Get
  End Property
  'StockLocationType_SimpleList
  Public ReadOnly Property StockLocationType_SimpleList() As Silos.StockLocationType_SimpleList.API
    Get
      If _stockLocationType_SimpleList Is Nothing Then
        _stockLocationType_SimpleList = New Silos.StockLocationType_SimpleList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocationType_SimpleList_IsInstantiated = True
      Return _stockLocationType_SimpleList
    End Get
  End Property
  ''' <summary>
  ''' Visual Basic names ignore case, so StockTake and the Stocktake_ members below differ only by
  ''' their suffixes. A new member named plainly Stocktake would clash with StockTake.
  ''' </summary>
  Public ReadOnly Property StockTake_IsInstantiated() As Boolean
    Get
      Return _stockTake_IsInstantiated
    End Get
  End Property
  'StockTake
  Public ReadOnly Property StockTake() As Silos.StockTake.API
    Get
      ' Build on the first read, then reuse the instance. Reading Stocktake_CalcTotals,
      ' Stocktake_Cancel or Stocktake_Complete does not create this accessor.
      If _stockTake Is Nothing Then
        _stockTake = New Silos.StockTake.API(DBConnection.AppDbCredentials)
      End If
      _stockTake_IsInstantiated = True
      Return _stockTake
    End Get
  End Property
  Public ReadOnly Property Stocktake_CalcTotals_IsInstantiated() As Boolean
    Get
      Return _stocktake_CalcTotals_IsInstantiated
    End Get
  End Property
  'Stocktake_CalcTotals
  Public ReadOnly Property Stocktake_CalcTotals() As Silos.Stocktake_CalcTotals.API
    Get
      ' The field name differs from _stockTake only by case and suffix. Because Visual Basic
      ' ignores case, keeping the suffix is what keeps the two apart.
      If _stocktake_CalcTotals Is Nothing Then
        _stocktake_CalcTotals = New Silos.Stocktake_CalcTotals.API(DBConnection.AppDbCredentials)
      End If
      _stocktake_CalcTotals_IsInstantiated = True
      Return _stocktake_CalcTotals
    End Get
  End Property
  Public ReadOnly Property Stocktake_Cancel_IsInstantiated() As Boolean
    Get
      Return _stocktake_Cancel_IsInstantiated
    End Get
  End Property
  'Stocktake_Cancel
  Public ReadOnly Property Stocktake_Cancel() As Silos.Stocktake_Cancel.API
    Get
      ' Each stocktake action accessor is built only when it is read. Reading it also marks it
      ' as used.
      If _stocktake_Cancel Is Nothing Then
        _stocktake_Cancel = New Silos.Stocktake_Cancel.API(DBConnection.AppDbCredentials)
      End If
      _stocktake_Cancel_IsInstantiated = True
      Return _stocktake_Cancel
    End Get
  End Property
  Public ReadOnly Property Stocktake_Complete_IsInstantiated() As Boolean
    Get
      Return _stocktake_Complete_IsInstantiated
    End Get
  End Property
  'Stocktake_Complete
  Public ReadOnly Property Stocktake_Complete() As Silos.Stocktake_Complete.API
    Get
      ' Build on the first read, then reuse the instance.
      If _stocktake_Complete Is Nothing Then
        _stocktake_Complete = New Silos.Stocktake_Complete.API(DBConnection.AppDbCredentials)
      End If
      _stocktake_Complete_IsInstantiated = True
      Return _stocktake_Complete
    End Get
  End Property
  Public ReadOnly Property Stocktake_List_IsInstantiated() As Boolean
    Get
      Return _stocktake_List_IsInstantiated
    End Get
  End Property
  'Stocktake_List
  Public ReadOnly Property Stocktake_List() As Silos.Stocktake_List.API
    Get
      ' Build on the first read, then reuse the instance.
      If _stocktake_List Is Nothing Then
        _stocktake_List = New Silos.Stocktake_List.API(DBConnection.AppDbCredentials)
      End If
      _stocktake_List_IsInstantiated = True
      Return _stocktake_List
    End Get
  End Property
  Public ReadOnly Property StockTake_Simple_IsInstantiated() As Boolean
    Get
      Return _stockTake_Simple_IsInstantiated
    End Get
  End Property
  'StockTake_Simple
  Public ReadOnly Property StockTake_Simple() As Silos.StockTake_Simple.API
    Get
      ' StockTake_Simple and StockTake keep separate fields and flags, so each has its own
      ' instance.
      If _stockTake_Simple Is Nothing Then
        _stockTake_Simple = New Silos.StockTake_Simple.API(DBConnection.AppDbCredentials)
      End If
      _stockTake_Simple_IsInstantiated = True
      Return _stockTake_Simple
    End Get
  End Property
#End Region

End Class
