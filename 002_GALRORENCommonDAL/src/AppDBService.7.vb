Imports GALROREN.Common.Extensions
Imports GALROREN.Common.Security
Imports GALROREN.Common.Util
Imports GALROREN.Common

Partial Public Class AppDBService

#Region "Silo API's"

    ''' <summary>
    ''' Tells a caller whether Address has been built without building it. Reading this property
    ''' never touches _address or the credentials.
    ''' </summary>
    Public ReadOnly Property Address_IsInstantiated As Boolean
        Get
            Return _address_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Creates the API on the first read and returns that same instance on every later read of
    ''' this AppDBService object. There is no setter, so callers cannot replace the instance
    ''' through this property.
    ''' </summary>
    Public ReadOnly Property Address As GALROREN.Common.DAL.Silos.Address.API
        Get
            ' This Nothing check keeps one instance per service object. Without it, every
            ' access would build a new API and read the credentials again.
            If _address Is Nothing Then
                ' DBConnection.AppDbCredentials is read only here, at first creation, and the
                ' instance is built with whatever it holds at that moment. Later reads of
                ' Address do not consult it again. If the constructor throws, _address stays
                ' Nothing and the next read tries again.
                _address = New GALROREN.Common.DAL.Silos.Address.API(DBConnection.AppDbCredentials)
            End If
            ' This runs on every read, not only the first. It must come after the assignment
            ' so that a constructor that throws leaves the flag False.
            _address_IsInstantiated = True
            Return _address
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag does not create the Address_ByDispatchOrderID instance.
    ''' </summary>
    Public ReadOnly Property Address_ByDispatchOrderID_IsInstantiated As Boolean
        Get
            Return _address_ByDispatchOrderID_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built once per service object from the credentials current at the first read. Later
    ''' reads return the cached instance.
    ''' </summary>
    Public ReadOnly Property Address_ByDispatchOrderID As GALROREN.Common.DAL.Silos.Address_ByDispatchOrderID.API
        Get
            If _address_ByDispatchOrderID Is Nothing Then
                _address_ByDispatchOrderID = New GALROREN.Common.DAL.Silos.Address_ByDispatchOrderID.API(DBConnection.AppDbCredentials)
            End If
            _address_ByDispatchOrderID_IsInstantiated = True
            Return _address_ByDispatchOrderID
        End Get
    End Property

    Public ReadOnly Property Address_BySalesOrderID_IsInstantiated As Boolean
        Get
            Return _address_BySalesOrderID_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as Address. The instance is created on the first read, and the flag
    ''' turns True only once construction succeeds.
    ''' </summary>
    Public ReadOnly Property Address_BySalesOrderID As GALROREN.Common.DAL.Silos.Address_BySalesOrderID.API
        Get
            If _address_BySalesOrderID Is Nothing Then
                _address_BySalesOrderID = New GALROREN.Common.DAL.Silos.Address_BySalesOrderID.API(DBConnection.AppDbCredentials)
            End If
            _address_BySalesOrderID_IsInstantiated = True
            Return _address_BySalesOrderID
        End Get
    End Property

    Public ReadOnly Property Address_Copy_IsInstantiated As Boolean
        Get
            Return _address_Copy_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created on the first read with the credentials current at that moment. Later changes to
    ''' AppDbCredentials do not reach this cached instance.
    ''' </summary>
    Public ReadOnly Property Address_Copy As GALROREN.Common.DAL.Silos.Address_Copy.API
        Get
            If _address_Copy Is Nothing Then
                _address_Copy = New GALROREN.Common.DAL.Silos.Address_Copy.API(DBConnection.AppDbCredentials)
            End If
            _address_Copy_IsInstantiated = True
            Return _address_Copy
        End Get
    End Property

    Public ReadOnly Property Address_DeleteOrphans_IsInstantiated As Boolean
        Get
            Return _address_DeleteOrphans_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' One instance per service object. If the constructor fails, the field stays Nothing and
    ''' the next read retries the construction.
    ''' </summary>
    Public ReadOnly Property Address_DeleteOrphans As GALROREN.Common.DAL.Silos.Address_DeleteOrphans.API
        Get
            If _address_DeleteOrphans Is Nothing Then
                _address_DeleteOrphans = New GALROREN.Common.DAL.Silos.Address_DeleteOrphans.API(DBConnection.AppDbCredentials)
            End If
            _address_DeleteOrphans_IsInstantiated = True
            Return _address_DeleteOrphans
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag does not create the ApprovalMethod instance.
    ''' </summary>
    Public ReadOnly Property ApprovalMethod_IsInstantiated As Boolean
        Get
            Return _approvalMethod_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on the first read and then reused. The flag is True only after construction has
    ''' succeeded.
    ''' </summary>
    Public ReadOnly Property ApprovalMethod As GALROREN.Common.DAL.Silos.ApprovalMethod.API
        Get
            If _approvalMethod Is Nothing Then
                _approvalMethod = New GALROREN.Common.DAL.Silos.ApprovalMethod.API(DBConnection.AppDbCredentials)
            End If
            _approvalMethod_IsInstantiated = True
            Return _approvalMethod
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag does not create the Asset instance.
    ''' </summary>
    Public ReadOnly Property Asset_IsInstantiated As Boolean
        Get
            Return _asset_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created once per service object from the credentials current at the first read. Every
    ''' later read returns that same object.
    ''' </summary>
    Public ReadOnly Property Asset As GALROREN.Common.DAL.Silos.Asset.API
        Get
            If _asset Is Nothing Then
                _asset = New GALROREN.Common.DAL.Silos.Asset.API(DBConnection.AppDbCredentials)
            End If
            _asset_IsInstantiated = True
            Return _asset
        End Get
    End Property

    Public ReadOnly Property Asset_AssetSerialNoSearch_IsInstantiated As Boolean
        Get
            Return _asset_AssetSerialNoSearch_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily created on the first read and cached. AppDbCredentials is not read again after
    ''' that point.
    ''' </summary>
    Public ReadOnly Property Asset_AssetSerialNoSearch As GALROREN.Common.DAL.Silos.Asset_AssetSerialNoSearch.API
        Get
            If _asset_AssetSerialNoSearch Is Nothing Then
                _asset_AssetSerialNoSearch = New GALROREN.Common.DAL.Silos.Asset_AssetSerialNoSearch.API(DBConnection.AppDbCredentials)
            End If
            _asset_AssetSerialNoSearch_IsInstantiated = True
            Return _asset_AssetSerialNoSearch
        End Get
    End Property

    Public ReadOnly Property Asset_ChangeFailureCategory_IsInstantiated As Boolean
        Get
            Return _asset_ChangeFailureCategory_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as Address. The flag turns True on the first read that completes
    ''' without an exception.
    ''' </summary>
    Public ReadOnly Property Asset_ChangeFailureCategory As GALROREN.Common.DAL.Silos.Asset_ChangeFailureCategory.API
        Get
            If _asset_ChangeFailureCategory Is Nothing Then
                _asset_ChangeFailureCategory = New GALROREN.Common.DAL.Silos.Asset_ChangeFailureCategory.API(DBConnection.AppDbCredentials)
            End If
            _asset_ChangeFailureCategory_IsInstantiated = True
            Return _asset_ChangeFailureCategory
        End Get
    End Property

    Public ReadOnly Property Asset_Destroy_IsInstantiated As Boolean
        Get
            Return _asset_Destroy_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built once on the first read. A constructor exception leaves both the field and the flag
    ''' unset, so the next read retries.
    ''' </summary>
    Public ReadOnly Property Asset_Destroy As GALROREN.Common.DAL.Silos.Asset_Destroy.API
        Get
            If _asset_Destroy Is Nothing Then
                _asset_Destroy = New GALROREN.Common.DAL.Silos.Asset_Destroy.API(DBConnection.AppDbCredentials)
            End If
            _asset_Destroy_IsInstantiated = True
            Return _asset_Destroy
        End Get
    End Property

    Public ReadOnly Property Asset_DestroyAll_IsInstantiated As Boolean
        Get
            Return _asset_DestroyAll_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created on the first read and then reused for the lifetime of this service object.
    ''' </summary>
    Public ReadOnly Property Asset_DestroyAll As GALROREN.Common.DAL.Silos.Asset_DestroyAll.API
        Get
            If _asset_DestroyAll Is Nothing Then
                _asset_DestroyAll = New GALROREN.Common.DAL.Silos.Asset_DestroyAll.API(DBConnection.AppDbCredentials)
            End If
            _asset_DestroyAll_IsInstantiated = True
            Return _asset_DestroyAll
        End Get
    End Property

    Public ReadOnly Property Asset_DispatchOrderProcessing_IsInstantiated As Boolean
        Get
            Return _asset_DispatchOrderProcessing_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The first read builds the instance with the credentials current then. Later reads return
    ''' the cached object.
    ''' </summary>
    Public ReadOnly Property Asset_DispatchOrderProcessing As GALROREN.Common.DAL.Silos.Asset_DispatchOrderProcessing.API
        Get
            If _asset_DispatchOrderProcessing Is Nothing Then
                _asset_DispatchOrderProcessing = New GALROREN.Common.DAL.Silos.Asset_DispatchOrderProcessing.API(DBConnection.AppDbCredentials)
            End If
            _asset_DispatchOrderProcessing_IsInstantiated = True
            Return _asset_DispatchOrderProcessing
        End Get
    End Property

    Public ReadOnly Property Asset_DispatchPalletList_IsInstantiated As Boolean
        Get
            Return _asset_DispatchPalletList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' One instance per service object. Reading the matching _IsInstantiated property does not
    ''' trigger its construction.
    ''' </summary>
    Public ReadOnly Property Asset_DispatchPalletList As GALROREN.Common.DAL.Silos.Asset_DispatchPalletList.API
        Get
            If _asset_DispatchPalletList Is Nothing Then
                _asset_DispatchPalletList = New GALROREN.Common.DAL.Silos.Asset_DispatchPalletList.API(DBConnection.AppDbCredentials)
            End If
            _asset_DispatchPalletList_IsInstantiated = True
            Return _asset_DispatchPalletList
        End Get
    End Property

    Public ReadOnly Property Asset_Editor_IsInstantiated As Boolean
        Get
            Return _asset_Editor_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily built and cached. The flag is set after the assignment, so a failed construction
    ''' leaves it False.
    ''' </summary>
    Public ReadOnly Property Asset_Editor As GALROREN.Common.DAL.Silos.Asset_Editor.API
        Get
            If _asset_Editor Is Nothing Then
                _asset_Editor = New GALROREN.Common.DAL.Silos.Asset_Editor.API(DBConnection.AppDbCredentials)
            End If
            _asset_Editor_IsInstantiated = True
            Return _asset_Editor
        End Get
    End Property

    Public ReadOnly Property Asset_Export_IsInstantiated As Boolean
        Get
            Return _asset_Export_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created on the first read from AppDbCredentials. Later changes to those credentials do
    ''' not reach this instance.
    ''' </summary>
    Public ReadOnly Property Asset_Export As GALROREN.Common.DAL.Silos.Asset_Export.API
        Get
            If _asset_Export Is Nothing Then
                _asset_Export = New GALROREN.Common.DAL.Silos.Asset_Export.API(DBConnection.AppDbCredentials)
            End If
            _asset_Export_IsInstantiated = True
            Return _asset_Export
        End Get
    End Property

    Public ReadOnly Property Asset_FindAndReplace_IsInstantiated As Boolean
        Get
            Return _asset_FindAndReplace_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as Address. The instance is built once and returned unchanged on every
    ''' later read.
    ''' </summary>
    Public ReadOnly Property Asset_FindAndReplace As GALROREN.Common.DAL.Silos.Asset_FindAndReplace.API
        Get
            If _asset_FindAndReplace Is Nothing Then
                _asset_FindAndReplace = New GALROREN.Common.DAL.Silos.Asset_FindAndReplace.API(DBConnection.AppDbCredentials)
            End If
            _asset_FindAndReplace_IsInstantiated = True
            Return _asset_FindAndReplace
        End Get
    End Property

    Public ReadOnly Property Asset_List_IsInstantiated As Boolean
        Get
            Return _asset_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on the first read. The flag is True only when the field holds an instance.
    ''' </summary>
    Public ReadOnly Property Asset_List As GALROREN.Common.DAL.Silos.Asset_List.API
        Get
            If _asset_List Is Nothing Then
                _asset_List = New GALROREN.Common.DAL.Silos.Asset_List.API(DBConnection.AppDbCredentials)
            End If
            _asset_List_IsInstantiated = True
            Return _asset_List
        End Get
    End Property

    Public ReadOnly Property Asset_MergeDuplicate_IsInstantiated As Boolean
        Get
            Return _asset_MergeDuplicate_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created once per service object. A constructor that throws leaves the field Nothing, so
    ''' the next read tries again.
    ''' </summary>
    Public ReadOnly Property Asset_MergeDuplicate As GALROREN.Common.DAL.Silos.Asset_MergeDuplicate.API
        Get
            If _asset_MergeDuplicate Is Nothing Then
                _asset_MergeDuplicate = New GALROREN.Common.DAL.Silos.Asset_MergeDuplicate.API(DBConnection.AppDbCredentials)
            End If
            _asset_MergeDuplicate_IsInstantiated = True
            Return _asset_MergeDuplicate
        End Get
    End Property

    Public ReadOnly Property Asset_MergeDuplicateAll_IsInstantiated As Boolean
        Get
            Return _asset_MergeDuplicateAll_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily created on the first read with the credentials current then, and reused
    ''' afterwards.
    ''' </summary>
    Public ReadOnly Property Asset_MergeDuplicateAll As GALROREN.Common.DAL.Silos.Asset_MergeDuplicateAll.API
        Get
            If _asset_MergeDuplicateAll Is Nothing Then
                _asset_MergeDuplicateAll = New GALROREN.Common.DAL.Silos.Asset_MergeDuplicateAll.API(DBConnection.AppDbCredentials)
            End If
            _asset_MergeDuplicateAll_IsInstantiated = True
            Return _asset_MergeDuplicateAll
        End Get
    End Property

    Public ReadOnly Property Asset_MissingStockLocationID_IsInstantiated As Boolean
        Get
            Return _asset_MissingStockLocationID_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' One cached instance per service object. The flag turns True once the first construction
    ''' succeeds.
    ''' </summary>
    Public ReadOnly Property Asset_MissingStockLocationID As GALROREN.Common.DAL.Silos.Asset_MissingStockLocationID.API
        Get
            If _asset_MissingStockLocationID Is Nothing Then
                _asset_MissingStockLocationID = New GALROREN.Common.DAL.Silos.Asset_MissingStockLocationID.API(DBConnection.AppDbCredentials)
            End If
            _asset_MissingStockLocationID_IsInstantiated = True
            Return _asset_MissingStockLocationID
        End Get
    End Property

    Public ReadOnly Property Asset_OverviewList_IsInstantiated As Boolean
        Get
            Return _asset_OverviewList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on the first read and then reused. Credentials are read only at that first
    ''' construction.
    ''' </summary>
    Public ReadOnly Property Asset_OverviewList As GALROREN.Common.DAL.Silos.Asset_OverviewList.API
        Get
            If _asset_OverviewList Is Nothing Then
                _asset_OverviewList = New GALROREN.Common.DAL.Silos.Asset_OverviewList.API(DBConnection.AppDbCredentials)
            End If
            _asset_OverviewList_IsInstantiated = True
            Return _asset_OverviewList
        End Get
    End Property

    Public ReadOnly Property Asset_Query_IsInstantiated As Boolean
        Get
            Return _asset_Query_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as Address. Reading the _IsInstantiated property does not build this
    ''' object.
    ''' </summary>
    Public ReadOnly Property Asset_Query As GALROREN.Common.DAL.Silos.Asset_Query.API
        Get
            If _asset_Query Is Nothing Then
                _asset_Query = New GALROREN.Common.DAL.Silos.Asset_Query.API(DBConnection.AppDbCredentials)
            End If
            _asset_Query_IsInstantiated = True
            Return _asset_Query
        End Get
    End Property

    Public ReadOnly Property Asset_Refresh_IsInstantiated As Boolean
        Get
            Return _asset_Refresh_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created on the first read. Every later read returns the same instance without reading
    ''' AppDbCredentials again.
    ''' </summary>
    Public ReadOnly Property Asset_Refresh As GALROREN.Common.DAL.Silos.Asset_Refresh.API
        Get
            If _asset_Refresh Is Nothing Then
                _asset_Refresh = New GALROREN.Common.DAL.Silos.Asset_Refresh.API(DBConnection.AppDbCredentials)
            End If
            _asset_Refresh_IsInstantiated = True
            Return _asset_Refresh
        End Get
    End Property

    Public ReadOnly Property Asset_Search_IsInstantiated As Boolean
        Get
            Return _asset_Search_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily built and cached for the lifetime of this service object.
    ''' </summary>
    Public ReadOnly Property Asset_Search As GALROREN.Common.DAL.Silos.Asset_Search.API
        Get
            If _asset_Search Is Nothing Then
                _asset_Search = New GALROREN.Common.DAL.Silos.Asset_Search.API(DBConnection.AppDbCredentials)
            End If
            _asset_Search_IsInstantiated = True
            Return _asset_Search
        End Get
    End Property

    Public ReadOnly Property Asset_SimpleSearch_IsInstantiated As Boolean
        Get
            Return _asset_SimpleSearch_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built once on the first read. A failed construction leaves the flag False and the field
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property Asset_SimpleSearch As GALROREN.Common.DAL.Silos.Asset_SimpleSearch.API
        Get
            If _asset_SimpleSearch Is Nothing Then
                _asset_SimpleSearch = New GALROREN.Common.DAL.Silos.Asset_SimpleSearch.API(DBConnection.AppDbCredentials)
            End If
            _asset_SimpleSearch_IsInstantiated = True
            Return _asset_SimpleSearch
        End Get
    End Property

    Public ReadOnly Property Asset_StockCageList_IsInstantiated As Boolean
        Get
            Return _asset_StockCageList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created on the first read from the credentials current then. Later reads return the
    ''' cached object.
    ''' </summary>
    Public ReadOnly Property Asset_StockCageList As GALROREN.Common.DAL.Silos.Asset_StockCageList.API
        Get
            If _asset_StockCageList Is Nothing Then
                _asset_StockCageList = New GALROREN.Common.DAL.Silos.Asset_StockCageList.API(DBConnection.AppDbCredentials)
            End If
            _asset_StockCageList_IsInstantiated = True
            Return _asset_StockCageList
        End Get
    End Property

    Public ReadOnly Property Asset_StockTakeSearch_IsInstantiated As Boolean
        Get
            Return _asset_StockTakeSearch_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' One instance per service object. The flag is set only after the assignment has
    ''' succeeded.
    ''' </summary>
    Public ReadOnly Property Asset_StockTakeSearch As GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.API
        Get
            If _asset_StockTakeSearch Is Nothing Then
                _asset_StockTakeSearch = New GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.API(DBConnection.AppDbCredentials)
            End If
            _asset_StockTakeSearch_IsInstantiated = True
            Return _asset_StockTakeSearch
        End Get
    End Property

    Public ReadOnly Property Asset_StocktakeSimpleSearch_IsInstantiated As Boolean
        Get
            Return _asset_StocktakeSimpleSearch_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as Address. The instance is built on the first read and reused
    ''' afterwards.
    ''' </summary>
    Public ReadOnly Property Asset_StocktakeSimpleSearch As GALROREN.Common.DAL.Silos.Asset_StocktakeSimpleSearch.API
        Get
            If _asset_StocktakeSimpleSearch Is Nothing Then
                _asset_StocktakeSimpleSearch = New GALROREN.Common.DAL.Silos.Asset_StocktakeSimpleSearch.API(DBConnection.AppDbCredentials)
            End If
            _asset_StocktakeSimpleSearch_IsInstantiated = True
            Return _asset_StocktakeSimpleSearch
        End Get
    End Property

    Public ReadOnly Property Asset_UpdateAssetType_IsInstantiated As Boolean
        Get
            Return _asset_UpdateAssetType_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily created once. Later changes to AppDbCredentials do not reach the cached instance.
    ''' </summary>
    Public ReadOnly Property Asset_UpdateAssetType As GALROREN.Common.DAL.Silos.Asset_UpdateAssetType.API
        Get
            If _asset_UpdateAssetType Is Nothing Then
                _asset_UpdateAssetType = New GALROREN.Common.DAL.Silos.Asset_UpdateAssetType.API(DBConnection.AppDbCredentials)
            End If
            _asset_UpdateAssetType_IsInstantiated = True
            Return _asset_UpdateAssetType
        End Get
    End Property

    Public ReadOnly Property Asset_Web_IsInstantiated As Boolean
        Get
            Return _asset_Web_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on the first read and cached. The flag turns True only after construction
    ''' succeeds.
    ''' </summary>
    Public ReadOnly Property Asset_Web As GALROREN.Common.DAL.Silos.Asset_Web.API
        Get
            If _asset_Web Is Nothing Then
                _asset_Web = New GALROREN.Common.DAL.Silos.Asset_Web.API(DBConnection.AppDbCredentials)
            End If
            _asset_Web_IsInstantiated = True
            Return _asset_Web
        End Get
    End Property

    Public ReadOnly Property Asset_WebList_IsInstantiated As Boolean
        Get
            Return _asset_WebList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created once per service object. Reading the matching _IsInstantiated property does not
    ''' create it.
    ''' </summary>
    Public ReadOnly Property Asset_WebList As GALROREN.Common.DAL.Silos.Asset_WebList.API
        Get
            If _asset_WebList Is Nothing Then
                _asset_WebList = New GALROREN.Common.DAL.Silos.Asset_WebList.API(DBConnection.AppDbCredentials)
            End If
            _asset_WebList_IsInstantiated = True
            Return _asset_WebList
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag does not create the AssetCheckIn instance.
    ''' </summary>
    Public ReadOnly Property AssetCheckIn_IsInstantiated As Boolean
        Get
            Return _assetCheckIn_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on the first read from the credentials current then, and reused on every later
    ''' read.
    ''' </summary>
    Public ReadOnly Property AssetCheckIn As GALROREN.Common.DAL.Silos.AssetCheckIn.API
        Get
            If _assetCheckIn Is Nothing Then
                _assetCheckIn = New GALROREN.Common.DAL.Silos.AssetCheckIn.API(DBConnection.AppDbCredentials)
            End If
            _assetCheckIn_IsInstantiated = True
            Return _assetCheckIn
        End Get
    End Property

    Public ReadOnly Property AssetCheckIn_ByUniqueIdentifier_IsInstantiated As Boolean
        Get
            Return _assetCheckIn_ByUniqueIdentifier_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as Address. A constructor exception leaves the field Nothing, so the
    ''' next read retries.
    ''' </summary>
    Public ReadOnly Property AssetCheckIn_ByUniqueIdentifier As GALROREN.Common.DAL.Silos.AssetCheckIn_ByUniqueIdentifier.API
        Get
            If _assetCheckIn_ByUniqueIdentifier Is Nothing Then
                _assetCheckIn_ByUniqueIdentifier = New GALROREN.Common.DAL.Silos.AssetCheckIn_ByUniqueIdentifier.API(DBConnection.AppDbCredentials)
            End If
            _assetCheckIn_ByUniqueIdentifier_IsInstantiated = True
            Return _assetCheckIn_ByUniqueIdentifier
        End Get
    End Property

    Public ReadOnly Property AssetCheckIn_Complete_IsInstantiated As Boolean
        Get
            Return _assetCheckIn_Complete_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily created and cached. AppDbCredentials is read only at the first construction.
    ''' </summary>
    Public ReadOnly Property AssetCheckIn_Complete As GALROREN.Common.DAL.Silos.AssetCheckIn_Complete.API
        Get
            If _assetCheckIn_Complete Is Nothing Then
                _assetCheckIn_Complete = New GALROREN.Common.DAL.Silos.AssetCheckIn_Complete.API(DBConnection.AppDbCredentials)
            End If
            _assetCheckIn_Complete_IsInstantiated = True
            Return _assetCheckIn_Complete
        End Get
    End Property

    Public ReadOnly Property AssetCheckIn_List_IsInstantiated As Boolean
        Get
            Return _assetCheckIn_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' One instance per service object. The flag is True exactly when the field has been
    ''' assigned.
    ''' </summary>
    Public ReadOnly Property AssetCheckIn_List As GALROREN.Common.DAL.Silos.AssetCheckIn_List.API
        Get
            If _assetCheckIn_List Is Nothing Then
                _assetCheckIn_List = New GALROREN.Common.DAL.Silos.AssetCheckIn_List.API(DBConnection.AppDbCredentials)
            End If
            _assetCheckIn_List_IsInstantiated = True
            Return _assetCheckIn_List
        End Get
    End Property

    Public ReadOnly Property AssetCheckInFile_IsInstantiated As Boolean
        Get
            Return _assetCheckInFile_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created on the first read and returned unchanged on every later read.
    ''' </summary>
    Public ReadOnly Property AssetCheckInFile As GALROREN.Common.DAL.Silos.AssetCheckInFile.API
        Get
            If _assetCheckInFile Is Nothing Then
                _assetCheckInFile = New GALROREN.Common.DAL.Silos.AssetCheckInFile.API(DBConnection.AppDbCredentials)
            End If
            _assetCheckInFile_IsInstantiated = True
            Return _assetCheckInFile
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag does not create the AssetEvent instance.
    ''' </summary>
    Public ReadOnly Property AssetEvent_IsInstantiated As Boolean
        Get
            Return _assetEvent_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built once per service object with the credentials current at the first read.
    ''' </summary>
    Public ReadOnly Property AssetEvent As GALROREN.Common.DAL.Silos.AssetEvent.API
        Get
            If _assetEvent Is Nothing Then
                _assetEvent = New GALROREN.Common.DAL.Silos.AssetEvent.API(DBConnection.AppDbCredentials)
            End If
            _assetEvent_IsInstantiated = True
            Return _assetEvent
        End Get
    End Property

    Public ReadOnly Property AssetEvent_Refresh_IsInstantiated As Boolean
        Get
            Return _assetEvent_Refresh_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as Address. The flag turns True after the first successful
    ''' construction.
    ''' </summary>
    Public ReadOnly Property AssetEvent_Refresh As GALROREN.Common.DAL.Silos.AssetEvent_Refresh.API
        Get
            If _assetEvent_Refresh Is Nothing Then
                _assetEvent_Refresh = New GALROREN.Common.DAL.Silos.AssetEvent_Refresh.API(DBConnection.AppDbCredentials)
            End If
            _assetEvent_Refresh_IsInstantiated = True
            Return _assetEvent_Refresh
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag does not create the AssetInstance instance.
    ''' </summary>
    Public ReadOnly Property AssetInstance_IsInstantiated As Boolean
        Get
            Return _assetInstance_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily created on the first read and cached for the lifetime of this service object.
    ''' </summary>
    Public ReadOnly Property AssetInstance As GALROREN.Common.DAL.Silos.AssetInstance.API
        Get
            If _assetInstance Is Nothing Then
                _assetInstance = New GALROREN.Common.DAL.Silos.AssetInstance.API(DBConnection.AppDbCredentials)
            End If
            _assetInstance_IsInstantiated = True
            Return _assetInstance
        End Get
    End Property

    Public ReadOnly Property AssetInstance_UpdateReverseRepairYNAnswerID_IsInstantiated As Boolean
        Get
            Return _assetInstance_UpdateReverseRepairYNAnswerID_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built once on the first read. Later changes to AppDbCredentials do not reach this
    ''' instance.
    ''' </summary>
    Public ReadOnly Property AssetInstance_UpdateReverseRepairYNAnswerID As GALROREN.Common.DAL.Silos.AssetInstance_UpdateReverseRepairYNAnswerID.API
        Get
            If _assetInstance_UpdateReverseRepairYNAnswerID Is Nothing Then
                _assetInstance_UpdateReverseRepairYNAnswerID = New GALROREN.Common.DAL.Silos.AssetInstance_UpdateReverseRepairYNAnswerID.API(DBConnection.AppDbCredentials)
            End If
            _assetInstance_UpdateReverseRepairYNAnswerID_IsInstantiated = True
            Return _assetInstance_UpdateReverseRepairYNAnswerID
        End Get
    End Property

    Public ReadOnly Property AssetMatchType_IsInstantiated As Boolean
        Get
            Return _assetMatchType_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created on the first read. A failed construction leaves both the field and the flag
    ''' unset.
    ''' </summary>
    Public ReadOnly Property AssetMatchType As GALROREN.Common.DAL.Silos.AssetMatchType.API
        Get
            If _assetMatchType Is Nothing Then
                _assetMatchType = New GALROREN.Common.DAL.Silos.AssetMatchType.API(DBConnection.AppDbCredentials)
            End If
            _assetMatchType_IsInstantiated = True
            Return _assetMatchType
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag does not create the AssetModel instance.
    ''' </summary>
    Public ReadOnly Property AssetModel_IsInstantiated As Boolean
        Get
            Return _assetModel_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' One instance per service object, built from the credentials current at the first read.
    ''' </summary>
    Public ReadOnly Property AssetModel As GALROREN.Common.DAL.Silos.AssetModel.API
        Get
            If _assetModel Is Nothing Then
                _assetModel = New GALROREN.Common.DAL.Silos.AssetModel.API(DBConnection.AppDbCredentials)
            End If
            _assetModel_IsInstantiated = True
            Return _assetModel
        End Get
    End Property

    Public ReadOnly Property AssetModel_ByServiceContract_IsInstantiated As Boolean
        Get
            Return _assetModel_ByServiceContract_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as Address. The instance is created once and reused afterwards.
    ''' </summary>
    Public ReadOnly Property AssetModel_ByServiceContract As GALROREN.Common.DAL.Silos.AssetModel_ByServiceContract.API
        Get
            If _assetModel_ByServiceContract Is Nothing Then
                _assetModel_ByServiceContract = New GALROREN.Common.DAL.Silos.AssetModel_ByServiceContract.API(DBConnection.AppDbCredentials)
            End If
            _assetModel_ByServiceContract_IsInstantiated = True
            Return _assetModel_ByServiceContract
        End Get
    End Property

    Public ReadOnly Property AssetModel_ForeignAssetDecisionInProgress_IsInstantiated As Boolean
        Get
            Return _assetModel_ForeignAssetDecisionInProgress_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily built on the first read. The flag is set only after the assignment succeeds.
    ''' </summary>
    Public ReadOnly Property AssetModel_ForeignAssetDecisionInProgress As GALROREN.Common.DAL.Silos.AssetModel_ForeignAssetDecisionInProgress.API
        Get
            If _assetModel_ForeignAssetDecisionInProgress Is Nothing Then
                _assetModel_ForeignAssetDecisionInProgress = New GALROREN.Common.DAL.Silos.AssetModel_ForeignAssetDecisionInProgress.API(DBConnection.AppDbCredentials)
            End If
            _assetModel_ForeignAssetDecisionInProgress_IsInstantiated = True
            Return _assetModel_ForeignAssetDecisionInProgress
        End Get
    End Property

    Public ReadOnly Property AssetModel_InclAllModels_IsInstantiated As Boolean
        Get
            Return _assetModel_InclAllModels_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created once per service object and returned unchanged on every later read.
    ''' </summary>
    Public ReadOnly Property AssetModel_InclAllModels As GALROREN.Common.DAL.Silos.AssetModel_InclAllModels.API
        Get
            If _assetModel_InclAllModels Is Nothing Then
                _assetModel_InclAllModels = New GALROREN.Common.DAL.Silos.AssetModel_InclAllModels.API(DBConnection.AppDbCredentials)
            End If
            _assetModel_InclAllModels_IsInstantiated = True
            Return _assetModel_InclAllModels
        End Get
    End Property

    Public ReadOnly Property AssetModel_InclUnknown_IsInstantiated As Boolean
        Get
            Return _assetModel_InclUnknown_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on the first read with the credentials current then. Later reads return the cached
    ''' instance.
    ''' </summary>
    Public ReadOnly Property AssetModel_InclUnknown As GALROREN.Common.DAL.Silos.AssetModel_InclUnknown.API
        Get
            If _assetModel_InclUnknown Is Nothing Then
                _assetModel_InclUnknown = New GALROREN.Common.DAL.Silos.AssetModel_InclUnknown.API(DBConnection.AppDbCredentials)
            End If
            _assetModel_InclUnknown_IsInstantiated = True
            Return _assetModel_InclUnknown
        End Get
    End Property

    Public ReadOnly Property AssetModel_MergeDuplicate_IsInstantiated As Boolean
        Get
            Return _assetModel_MergeDuplicate_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as Address. A constructor exception leaves the field Nothing, so the
    ''' next read retries.
    ''' </summary>
    Public ReadOnly Property AssetModel_MergeDuplicate As GALROREN.Common.DAL.Silos.AssetModel_MergeDuplicate.API
        Get
            If _assetModel_MergeDuplicate Is Nothing Then
                _assetModel_MergeDuplicate = New GALROREN.Common.DAL.Silos.AssetModel_MergeDuplicate.API(DBConnection.AppDbCredentials)
            End If
            _assetModel_MergeDuplicate_IsInstantiated = True
            Return _assetModel_MergeDuplicate
        End Get
    End Property

    Public ReadOnly Property AssetModel_RepatAssetDecisionInProgress_IsInstantiated As Boolean
        Get
            Return _assetModel_RepatAssetDecisionInProgress_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily created and cached. Reading the matching _IsInstantiated property does not build
    ''' it.
    ''' </summary>
    Public ReadOnly Property AssetModel_RepatAssetDecisionInProgress As GALROREN.Common.DAL.Silos.AssetModel_RepatAssetDecisionInProgress.API
        Get
            If _assetModel_RepatAssetDecisionInProgress Is Nothing Then
                _assetModel_RepatAssetDecisionInProgress = New GALROREN.Common.DAL.Silos.AssetModel_RepatAssetDecisionInProgress.API(DBConnection.AppDbCredentials)
            End If
            _assetModel_RepatAssetDecisionInProgress_IsInstantiated = True
            Return _assetModel_RepatAssetDecisionInProgress
        End Get
    End Property

    Public ReadOnly Property AssetModel_SimpleList_IsInstantiated As Boolean
        Get
            Return _assetModel_SimpleList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' One instance per service object. AppDbCredentials is read only at its first
    ''' construction.
    ''' </summary>
    Public ReadOnly Property AssetModel_SimpleList As GALROREN.Common.DAL.Silos.AssetModel_SimpleList.API
        Get
            If _assetModel_SimpleList Is Nothing Then
                _assetModel_SimpleList = New GALROREN.Common.DAL.Silos.AssetModel_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            _assetModel_SimpleList_IsInstantiated = True
            Return _assetModel_SimpleList
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag does not create the AssetPreCheckIn instance.
    ''' </summary>
    Public ReadOnly Property AssetPreCheckIn_IsInstantiated As Boolean
        Get
            Return _assetPreCheckIn_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on the first read and reused for the lifetime of this service object.
    ''' </summary>
    Public ReadOnly Property AssetPreCheckIn As GALROREN.Common.DAL.Silos.AssetPreCheckIn.API
        Get
            If _assetPreCheckIn Is Nothing Then
                _assetPreCheckIn = New GALROREN.Common.DAL.Silos.AssetPreCheckIn.API(DBConnection.AppDbCredentials)
            End If
            _assetPreCheckIn_IsInstantiated = True
            Return _assetPreCheckIn
        End Get
    End Property

    Public ReadOnly Property AssetPreCheckIn_List_IsInstantiated As Boolean
        Get
            Return _assetPreCheckIn_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created once. The flag turns True only after construction has succeeded.
    ''' </summary>
    Public ReadOnly Property AssetPreCheckIn_List As GALROREN.Common.DAL.Silos.AssetPreCheckIn_List.API
        Get
            If _assetPreCheckIn_List Is Nothing Then
                _assetPreCheckIn_List = New GALROREN.Common.DAL.Silos.AssetPreCheckIn_List.API(DBConnection.AppDbCredentials)
            End If
            _assetPreCheckIn_List_IsInstantiated = True
            Return _assetPreCheckIn_List
        End Get
    End Property

    Public ReadOnly Property AssetPreCheckInItem_IsInstantiated As Boolean
        Get
            Return _assetPreCheckInItem_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as Address. The instance is built on the first read from the
    ''' credentials current then.
    ''' </summary>
    Public ReadOnly Property AssetPreCheckInItem As GALROREN.Common.DAL.Silos.AssetPreCheckInItem.API
        Get
            If _assetPreCheckInItem Is Nothing Then
                _assetPreCheckInItem = New GALROREN.Common.DAL.Silos.AssetPreCheckInItem.API(DBConnection.AppDbCredentials)
            End If
            _assetPreCheckInItem_IsInstantiated = True
            Return _assetPreCheckInItem
        End Get
    End Property

    Public ReadOnly Property AssetPreCheckInItem_ExportList_IsInstantiated As Boolean
        Get
            Return _assetPreCheckInItem_ExportList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily created and cached. Later changes to AppDbCredentials do not reach this instance.
    ''' </summary>
    Public ReadOnly Property AssetPreCheckInItem_ExportList As GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.API
        Get
            If _assetPreCheckInItem_ExportList Is Nothing Then
                _assetPreCheckInItem_ExportList = New GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.API(DBConnection.AppDbCredentials)
            End If
            _assetPreCheckInItem_ExportList_IsInstantiated = True
            Return _assetPreCheckInItem_ExportList
        End Get
    End Property

    Public ReadOnly Property AssetPreCheckInItem_FullList_IsInstantiated As Boolean
        Get
            Return _assetPreCheckInItem_FullList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' One instance per service object. A failed construction leaves the flag False.
    ''' </summary>
    Public ReadOnly Property AssetPreCheckInItem_FullList As GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.API
        Get
            If _assetPreCheckInItem_FullList Is Nothing Then
                _assetPreCheckInItem_FullList = New GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.API(DBConnection.AppDbCredentials)
            End If
            _assetPreCheckInItem_FullList_IsInstantiated = True
            Return _assetPreCheckInItem_FullList
        End Get
    End Property

    Public ReadOnly Property AssetPreCheckInItem_List_IsInstantiated As Boolean
        Get
            Return _assetPreCheckInItem_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on the first read and returned unchanged on every later read.
    ''' </summary>
    Public ReadOnly Property AssetPreCheckInItem_List As GALROREN.Common.DAL.Silos.AssetPreCheckInItem_List.API
        Get
            If _assetPreCheckInItem_List Is Nothing Then
                _assetPreCheckInItem_List = New GALROREN.Common.DAL.Silos.AssetPreCheckInItem_List.API(DBConnection.AppDbCredentials)
            End If
            _assetPreCheckInItem_List_IsInstantiated = True
            Return _assetPreCheckInItem_List
        End Get
    End Property

    Public ReadOnly Property AssetPreCheckInItem_Search_IsInstantiated As Boolean
        Get
            Return _assetPreCheckInItem_Search_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as Address. The flag is True exactly when the field holds an instance.
    ''' </summary>
    Public ReadOnly Property AssetPreCheckInItem_Search As GALROREN.Common.DAL.Silos.AssetPreCheckInItem_Search.API
        Get
            If _assetPreCheckInItem_Search Is Nothing Then
                _assetPreCheckInItem_Search = New GALROREN.Common.DAL.Silos.AssetPreCheckInItem_Search.API(DBConnection.AppDbCredentials)
            End If
            _assetPreCheckInItem_Search_IsInstantiated = True
            Return _assetPreCheckInItem_Search
        End Get
    End Property

    Public ReadOnly Property AssetPreCheckInItem_SummaryList_IsInstantiated As Boolean
        Get
            Return _assetPreCheckInItem_SummaryList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created on the first read with the credentials current then, and cached afterwards.
    ''' </summary>
    Public ReadOnly Property AssetPreCheckInItem_SummaryList As GALROREN.Common.DAL.Silos.AssetPreCheckInItem_SummaryList.API
        Get
            If _assetPreCheckInItem_SummaryList Is Nothing Then
                _assetPreCheckInItem_SummaryList = New GALROREN.Common.DAL.Silos.AssetPreCheckInItem_SummaryList.API(DBConnection.AppDbCredentials)
            End If
            _assetPreCheckInItem_SummaryList_IsInstantiated = True
            Return _assetPreCheckInItem_SummaryList
        End Get
    End Property

#End Region

End Class
