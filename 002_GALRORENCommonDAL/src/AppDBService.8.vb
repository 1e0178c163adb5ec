Imports GALROREN.Common.DAL.Config
Imports GALROREN.Common.DAL.Generic.AppDb

Partial Public Class AppDBService

    ''' <summary>
    ''' Every module below follows one pattern. A Boolean property only reports, and a matching
    ''' accessor builds the module the first time it is read, then returns that same instance on
    ''' every later read. Reading an _IsInstantiated property never creates the module, so it
    ''' can be checked, for example before tidying up, without opening anything new. It stays
    ''' False until the matching accessor has been read at least once.
    ''' </summary>
    Public ReadOnly Property AssetPreCheckInStatus_IsInstantiated As Boolean
        Get
            Return _assetPreCheckInStatus_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The module is built on first read from DBConnection.AppDbCredentials. That is the only
    ''' point where credentials are handed to it; later reads return the stored instance and do
    ''' not look at the credentials again.
    ''' </summary>
    Public ReadOnly Property AssetPreCheckInStatus As Silos.AssetPreCheckInStatus.API
        Get
            ' If the constructor throws, the assignment never happens, the field stays Nothing
            ' and the next read tries again.
            If _assetPreCheckInStatus Is Nothing Then _assetPreCheckInStatus = New Silos.AssetPreCheckInStatus.API(DBConnection.AppDbCredentials)
            ' The flag is set after construction, so a failed construction leaves it False. It
            ' is written on every read, which changes nothing once it is True, and nothing in
            ' this class sets it back to False.
            _assetPreCheckInStatus_IsInstantiated = True
            ' All callers share this one instance for the life of the service, so any state
            ' the module holds is seen by every caller.
            Return _assetPreCheckInStatus
        End Get
    End Property

    ''' <summary>
    ''' Stays False until AssetServiceFile has been read; reading this builds nothing.
    ''' </summary>
    Public ReadOnly Property AssetServiceFile_IsInstantiated As Boolean
        Get
            Return _assetServiceFile_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetServiceFile As Silos.AssetServiceFile.API
        Get
            ' Built once from the credentials in effect at the first read; a throw leaves both
            ' the field and the flag unchanged.
            If _assetServiceFile Is Nothing Then _assetServiceFile = New Silos.AssetServiceFile.API(DBConnection.AppDbCredentials)
            _assetServiceFile_IsInstantiated = True
            Return _assetServiceFile
        End Get
    End Property

    ''' <summary>
    ''' Reports only; it does not build AssetServiceItem.
    ''' </summary>
    Public ReadOnly Property AssetServiceItem_IsInstantiated As Boolean
        Get
            Return _assetServiceItem_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetServiceItem As Silos.AssetServiceItem.API
        Get
            ' Same rule as above: the first read constructs the module, and every later read
            ' reuses it.
            If _assetServiceItem Is Nothing Then _assetServiceItem = New Silos.AssetServiceItem.API(DBConnection.AppDbCredentials)
            _assetServiceItem_IsInstantiated = True
            Return _assetServiceItem
        End Get
    End Property

    ''' <summary>
    ''' This flag is separate from the AssetServiceItem flag, so using one module never marks
    ''' the other as used.
    ''' </summary>
    Public ReadOnly Property AssetServiceItem_CodeAndFailureExport_IsInstantiated As Boolean
        Get
            Return _assetServiceItem_CodeAndFailureExport_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetServiceItem_CodeAndFailureExport As Silos.AssetServiceItem_CodeAndFailureExport.API
        Get
            ' Constructed on first read only; the flag below is reached only if construction
            ' succeeded.
            If _assetServiceItem_CodeAndFailureExport Is Nothing Then _assetServiceItem_CodeAndFailureExport = New Silos.AssetServiceItem_CodeAndFailureExport.API(DBConnection.AppDbCredentials)
            _assetServiceItem_CodeAndFailureExport_IsInstantiated = True
            Return _assetServiceItem_CodeAndFailureExport
        End Get
    End Property

    ''' <summary>
    ''' Stays False until the list module has been read at least once.
    ''' </summary>
    Public ReadOnly Property AssetServiceItem_CodeAndFailureList_IsInstantiated As Boolean
        Get
            Return _assetServiceItem_CodeAndFailureList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetServiceItem_CodeAndFailureList As Silos.AssetServiceItem_CodeAndFailureList.API
        Get
            ' The instance is created once and then shared by every caller of this property.
            If _assetServiceItem_CodeAndFailureList Is Nothing Then _assetServiceItem_CodeAndFailureList = New Silos.AssetServiceItem_CodeAndFailureList.API(DBConnection.AppDbCredentials)
            _assetServiceItem_CodeAndFailureList_IsInstantiated = True
            Return _assetServiceItem_CodeAndFailureList
        End Get
    End Property

    ''' <summary>
    ''' Reading this never triggers the refresh module's constructor.
    ''' </summary>
    Public ReadOnly Property AssetServiceItem_CodeAndFailureRefresh_IsInstantiated As Boolean
        Get
            Return _assetServiceItem_CodeAndFailureRefresh_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetServiceItem_CodeAndFailureRefresh As Silos.AssetServiceItem_CodeAndFailureRefresh.API
        Get
            ' Constructed lazily, so a service that never refreshes never creates this module.
            If _assetServiceItem_CodeAndFailureRefresh Is Nothing Then _assetServiceItem_CodeAndFailureRefresh = New Silos.AssetServiceItem_CodeAndFailureRefresh.API(DBConnection.AppDbCredentials)
            _assetServiceItem_CodeAndFailureRefresh_IsInstantiated = True
            Return _assetServiceItem_CodeAndFailureRefresh
        End Get
    End Property

    ''' <summary>
    ''' Tracks only AssetServiceItem_List, independent of the other AssetServiceItem flags.
    ''' </summary>
    Public ReadOnly Property AssetServiceItem_List_IsInstantiated As Boolean
        Get
            Return _assetServiceItem_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetServiceItem_List As Silos.AssetServiceItem_List.API
        Get
            ' The first read pays the construction cost; later reads return the stored field.
            If _assetServiceItem_List Is Nothing Then _assetServiceItem_List = New Silos.AssetServiceItem_List.API(DBConnection.AppDbCredentials)
            _assetServiceItem_List_IsInstantiated = True
            Return _assetServiceItem_List
        End Get
    End Property

    ''' <summary>
    ''' Stays False until AssetServiceItem_Refresh is read.
    ''' </summary>
    Public ReadOnly Property AssetServiceItem_Refresh_IsInstantiated As Boolean
        Get
            Return _assetServiceItem_Refresh_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetServiceItem_Refresh As Silos.AssetServiceItem_Refresh.API
        Get
            ' If the constructor fails, the next read retries with the credentials current at
            ' that time.
            If _assetServiceItem_Refresh Is Nothing Then _assetServiceItem_Refresh = New Silos.AssetServiceItem_Refresh.API(DBConnection.AppDbCredentials)
            _assetServiceItem_Refresh_IsInstantiated = True
            Return _assetServiceItem_Refresh
        End Get
    End Property

    ''' <summary>
    ''' Reports only; reading this has no side effect.
    ''' </summary>
    Public ReadOnly Property AssetServiceItemStatus_IsInstantiated As Boolean
        Get
            Return _assetServiceItemStatus_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetServiceItemStatus As Silos.AssetServiceItemStatus.API
        Get
            ' Built once on demand and reused afterwards.
            If _assetServiceItemStatus Is Nothing Then _assetServiceItemStatus = New Silos.AssetServiceItemStatus.API(DBConnection.AppDbCredentials)
            _assetServiceItemStatus_IsInstantiated = True
            Return _assetServiceItemStatus
        End Get
    End Property

    ''' <summary>
    ''' Separate from AssetStatus_CurrentList_IsInstantiated; each module keeps its own flag.
    ''' </summary>
    Public ReadOnly Property AssetStatus_IsInstantiated As Boolean
        Get
            Return _assetStatus_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetStatus As Silos.AssetStatus.API
        Get
            ' A throw here leaves _assetStatus as Nothing and the flag False.
            If _assetStatus Is Nothing Then _assetStatus = New Silos.AssetStatus.API(DBConnection.AppDbCredentials)
            _assetStatus_IsInstantiated = True
            Return _assetStatus
        End Get
    End Property

    ''' <summary>
    ''' Stays False until the current-list module has been read.
    ''' </summary>
    Public ReadOnly Property AssetStatus_CurrentList_IsInstantiated As Boolean
        Get
            Return _assetStatus_CurrentList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetStatus_CurrentList As Silos.AssetStatus_CurrentList.API
        Get
            ' Lazily built and then shared, like the modules above.
            If _assetStatus_CurrentList Is Nothing Then _assetStatus_CurrentList = New Silos.AssetStatus_CurrentList.API(DBConnection.AppDbCredentials)
            _assetStatus_CurrentList_IsInstantiated = True
            Return _assetStatus_CurrentList
        End Get
    End Property

    ''' <summary>
    ''' Reading this never creates the history refresh module.
    ''' </summary>
    Public ReadOnly Property AssetStatusHistory_Refresh_IsInstantiated As Boolean
        Get
            Return _assetStatusHistory_Refresh_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetStatusHistory_Refresh As Silos.AssetStatusHistory_Refresh.API
        Get
            ' Constructed on the first read only; the flag is set on that read and every later
            ' one.
            If _assetStatusHistory_Refresh Is Nothing Then _assetStatusHistory_Refresh = New Silos.AssetStatusHistory_Refresh.API(DBConnection.AppDbCredentials)
            _assetStatusHistory_Refresh_IsInstantiated = True
            Return _assetStatusHistory_Refresh
        End Get
    End Property

    ''' <summary>
    ''' Tracks only AssetStorage, not the AssetStorage_ modules that follow.
    ''' </summary>
    Public ReadOnly Property AssetStorage_IsInstantiated As Boolean
        Get
            Return _assetStorage_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetStorage As Silos.AssetStorage.API
        Get
            ' Built on first read from the current credentials, then reused.
            If _assetStorage Is Nothing Then _assetStorage = New Silos.AssetStorage.API(DBConnection.AppDbCredentials)
            _assetStorage_IsInstantiated = True
            Return _assetStorage
        End Get
    End Property

    ''' <summary>
    ''' Reports only; it does not build AssetStorage_Add.
    ''' </summary>
    Public ReadOnly Property AssetStorage_Add_IsInstantiated As Boolean
        Get
            Return _assetStorage_Add_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetStorage_Add As Silos.AssetStorage_Add.API
        Get
            ' One shared instance per service once this has been read.
            If _assetStorage_Add Is Nothing Then _assetStorage_Add = New Silos.AssetStorage_Add.API(DBConnection.AppDbCredentials)
            _assetStorage_Add_IsInstantiated = True
            Return _assetStorage_Add
        End Get
    End Property

    ''' <summary>
    ''' Stays False until AssetStorage_Auto has been read.
    ''' </summary>
    Public ReadOnly Property AssetStorage_Auto_IsInstantiated As Boolean
        Get
            Return _assetStorage_Auto_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetStorage_Auto As Silos.AssetStorage_Auto.API
        Get
            ' The flag is reached only after construction has succeeded.
            If _assetStorage_Auto Is Nothing Then _assetStorage_Auto = New Silos.AssetStorage_Auto.API(DBConnection.AppDbCredentials)
            _assetStorage_Auto_IsInstantiated = True
            Return _assetStorage_Auto
        End Get
    End Property

    ''' <summary>
    ''' Reading this never creates AssetStorage_End.
    ''' </summary>
    Public ReadOnly Property AssetStorage_End_IsInstantiated As Boolean
        Get
            Return _assetStorage_End_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetStorage_End As Silos.AssetStorage_End.API
        Get
            ' Created lazily and kept for the life of the service.
            If _assetStorage_End Is Nothing Then _assetStorage_End = New Silos.AssetStorage_End.API(DBConnection.AppDbCredentials)
            _assetStorage_End_IsInstantiated = True
            Return _assetStorage_End
        End Get
    End Property

    ''' <summary>
    ''' Separate from the report and summary list flags below.
    ''' </summary>
    Public ReadOnly Property AssetStorage_List_IsInstantiated As Boolean
        Get
            Return _assetStorage_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetStorage_List As Silos.AssetStorage_List.API
        Get
            ' The first read constructs the module; later reads return the same object.
            If _assetStorage_List Is Nothing Then _assetStorage_List = New Silos.AssetStorage_List.API(DBConnection.AppDbCredentials)
            _assetStorage_List_IsInstantiated = True
            Return _assetStorage_List
        End Get
    End Property

    ''' <summary>
    ''' Reports only; reading this has no side effect.
    ''' </summary>
    Public ReadOnly Property AssetStorage_Overnight_IsInstantiated As Boolean
        Get
            Return _assetStorage_Overnight_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetStorage_Overnight As Silos.AssetStorage_Overnight.API
        Get
            ' A failed construction leaves this module unbuilt and its flag False.
            If _assetStorage_Overnight Is Nothing Then _assetStorage_Overnight = New Silos.AssetStorage_Overnight.API(DBConnection.AppDbCredentials)
            _assetStorage_Overnight_IsInstantiated = True
            Return _assetStorage_Overnight
        End Get
    End Property

    ''' <summary>
    ''' Tracks only AssetStorage_ReportList; AssetStorage_Summary_ReportList has its own flag.
    ''' </summary>
    Public ReadOnly Property AssetStorage_ReportList_IsInstantiated As Boolean
        Get
            Return _assetStorage_ReportList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetStorage_ReportList As Silos.AssetStorage_ReportList.API
        Get
            ' Built once on demand, then shared.
            If _assetStorage_ReportList Is Nothing Then _assetStorage_ReportList = New Silos.AssetStorage_ReportList.API(DBConnection.AppDbCredentials)
            _assetStorage_ReportList_IsInstantiated = True
            Return _assetStorage_ReportList
        End Get
    End Property

    ''' <summary>
    ''' Stays False until the summary report module has been read.
    ''' </summary>
    Public ReadOnly Property AssetStorage_Summary_ReportList_IsInstantiated As Boolean
        Get
            Return _assetStorage_Summary_ReportList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetStorage_Summary_ReportList As Silos.AssetStorage_Summary_ReportList.API
        Get
            ' Same lazy construction; the credentials are read only on the first successful
            ' read.
            If _assetStorage_Summary_ReportList Is Nothing Then _assetStorage_Summary_ReportList = New Silos.AssetStorage_Summary_ReportList.API(DBConnection.AppDbCredentials)
            _assetStorage_Summary_ReportList_IsInstantiated = True
            Return _assetStorage_Summary_ReportList
        End Get
    End Property

    ''' <summary>
    ''' Distinct from AssetStorage_Summary_ReportList_IsInstantiated despite the similar name.
    ''' </summary>
    Public ReadOnly Property AssetStorage_SummaryList_IsInstantiated As Boolean
        Get
            Return _assetStorage_SummaryList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetStorage_SummaryList As Silos.AssetStorage_SummaryList.API
        Get
            ' Constructed on first read and reused afterwards.
            If _assetStorage_SummaryList Is Nothing Then _assetStorage_SummaryList = New Silos.AssetStorage_SummaryList.API(DBConnection.AppDbCredentials)
            _assetStorage_SummaryList_IsInstantiated = True
            Return _assetStorage_SummaryList
        End Get
    End Property

    ''' <summary>
    ''' Tracks AssetType alone, not the AssetType_ modules below.
    ''' </summary>
    Public ReadOnly Property AssetType_IsInstantiated As Boolean
        Get
            Return _assetType_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetType As Silos.AssetType.API
        Get
            ' If this constructor throws, the flag stays False and the next read retries.
            If _assetType Is Nothing Then _assetType = New Silos.AssetType.API(DBConnection.AppDbCredentials)
            _assetType_IsInstantiated = True
            Return _assetType
        End Get
    End Property

    ''' <summary>
    ''' Reports only; it does not build the module.
    ''' </summary>
    Public ReadOnly Property AssetType_ForeignAssetDecisionInProgress_IsInstantiated As Boolean
        Get
            Return _assetType_ForeignAssetDecisionInProgress_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetType_ForeignAssetDecisionInProgress As Silos.AssetType_ForeignAssetDecisionInProgress.API
        Get
            ' Built lazily; a service that never reads this property never creates the module.
            If _assetType_ForeignAssetDecisionInProgress Is Nothing Then _assetType_ForeignAssetDecisionInProgress = New Silos.AssetType_ForeignAssetDecisionInProgress.API(DBConnection.AppDbCredentials)
            _assetType_ForeignAssetDecisionInProgress_IsInstantiated = True
            Return _assetType_ForeignAssetDecisionInProgress
        End Get
    End Property

    ''' <summary>
    ''' Stays False until AssetType_MergeDuplicate has been read.
    ''' </summary>
    Public ReadOnly Property AssetType_MergeDuplicate_IsInstantiated As Boolean
        Get
            Return _assetType_MergeDuplicate_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetType_MergeDuplicate As Silos.AssetType_MergeDuplicate.API
        Get
            ' One instance, created on the first read and then shared.
            If _assetType_MergeDuplicate Is Nothing Then _assetType_MergeDuplicate = New Silos.AssetType_MergeDuplicate.API(DBConnection.AppDbCredentials)
            _assetType_MergeDuplicate_IsInstantiated = True
            Return _assetType_MergeDuplicate
        End Get
    End Property

    ''' <summary>
    ''' Separate from the ForeignAssetDecisionInProgress flag.
    ''' </summary>
    Public ReadOnly Property AssetType_RepatAssetDecisionInProgress_IsInstantiated As Boolean
        Get
            Return _assetType_RepatAssetDecisionInProgress_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetType_RepatAssetDecisionInProgress As Silos.AssetType_RepatAssetDecisionInProgress.API
        Get
            ' The flag is set only once construction has returned.
            If _assetType_RepatAssetDecisionInProgress Is Nothing Then _assetType_RepatAssetDecisionInProgress = New Silos.AssetType_RepatAssetDecisionInProgress.API(DBConnection.AppDbCredentials)
            _assetType_RepatAssetDecisionInProgress_IsInstantiated = True
            Return _assetType_RepatAssetDecisionInProgress
        End Get
    End Property

    ''' <summary>
    ''' Reading this never builds the simple list module.
    ''' </summary>
    Public ReadOnly Property AssetType_SimpleList_IsInstantiated As Boolean
        Get
            Return _assetType_SimpleList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetType_SimpleList As Silos.AssetType_SimpleList.API
        Get
            ' Constructed on demand and reused.
            If _assetType_SimpleList Is Nothing Then _assetType_SimpleList = New Silos.AssetType_SimpleList.API(DBConnection.AppDbCredentials)
            _assetType_SimpleList_IsInstantiated = True
            Return _assetType_SimpleList
        End Get
    End Property

    ''' <summary>
    ''' Tracks CalcInStockAsset only; the refresh module keeps its own flag.
    ''' </summary>
    Public ReadOnly Property CalcInStockAsset_IsInstantiated As Boolean
        Get
            Return _calcInStockAsset_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property CalcInStockAsset As Silos.CalcInStockAsset.API
        Get
            ' Built on first read from the current credentials.
            If _calcInStockAsset Is Nothing Then _calcInStockAsset = New Silos.CalcInStockAsset.API(DBConnection.AppDbCredentials)
            _calcInStockAsset_IsInstantiated = True
            Return _calcInStockAsset
        End Get
    End Property

    ''' <summary>
    ''' Stays False until CalcInStockAsset_Refresh has been read.
    ''' </summary>
    Public ReadOnly Property CalcInStockAsset_Refresh_IsInstantiated As Boolean
        Get
            Return _calcInStockAsset_Refresh_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property CalcInStockAsset_Refresh As Silos.CalcInStockAsset_Refresh.API
        Get
            ' A throw leaves both the field and the flag unchanged.
            If _calcInStockAsset_Refresh Is Nothing Then _calcInStockAsset_Refresh = New Silos.CalcInStockAsset_Refresh.API(DBConnection.AppDbCredentials)
            _calcInStockAsset_Refresh_IsInstantiated = True
            Return _calcInStockAsset_Refresh
        End Get
    End Property

    ''' <summary>
    ''' Reports only; reading it has no side effect.
    ''' </summary>
    Public ReadOnly Property CalcStockLocation_StockAnalysis_IsInstantiated As Boolean
        Get
            Return _calcStockLocation_StockAnalysis_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property CalcStockLocation_StockAnalysis As Silos.CalcStockLocation_StockAnalysis.API
        Get
            ' Created once, then shared by every caller.
            If _calcStockLocation_StockAnalysis Is Nothing Then _calcStockLocation_StockAnalysis = New Silos.CalcStockLocation_StockAnalysis.API(DBConnection.AppDbCredentials)
            _calcStockLocation_StockAnalysis_IsInstantiated = True
            Return _calcStockLocation_StockAnalysis
        End Get
    End Property

    ''' <summary>
    ''' Separate from CalcStockLocation_StockAnalysis_IsInstantiated.
    ''' </summary>
    Public ReadOnly Property CalcStockLocation_StockAnalysisRefresh_IsInstantiated As Boolean
        Get
            Return _calcStockLocation_StockAnalysisRefresh_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property CalcStockLocation_StockAnalysisRefresh As Silos.CalcStockLocation_StockAnalysisRefresh.API
        Get
            ' Lazily constructed; the first successful read fixes the instance.
            If _calcStockLocation_StockAnalysisRefresh Is Nothing Then _calcStockLocation_StockAnalysisRefresh = New Silos.CalcStockLocation_StockAnalysisRefresh.API(DBConnection.AppDbCredentials)
            _calcStockLocation_StockAnalysisRefresh_IsInstantiated = True
            Return _calcStockLocation_StockAnalysisRefresh
        End Get
    End Property

    ''' <summary>
    ''' Tracks Client alone, not the Client_ modules below.
    ''' </summary>
    Public ReadOnly Property Client_IsInstantiated As Boolean
        Get
            Return _client_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Client As Silos.Client.API
        Get
            ' Built on first read and reused for the life of the service.
            If _client Is Nothing Then _client = New Silos.Client.API(DBConnection.AppDbCredentials)
            _client_IsInstantiated = True
            Return _client
        End Get
    End Property

    ''' <summary>
    ''' Reading this never creates the dispatch module.
    ''' </summary>
    Public ReadOnly Property Client_DispatchToClientByDispatchLoadID_IsInstantiated As Boolean
        Get
            Return _client_DispatchToClientByDispatchLoadID_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Client_DispatchToClientByDispatchLoadID As Silos.Client_DispatchToClientByDispatchLoadID.API
        Get
            ' The first read constructs the module; the flag follows only on success.
            If _client_DispatchToClientByDispatchLoadID Is Nothing Then _client_DispatchToClientByDispatchLoadID = New Silos.Client_DispatchToClientByDispatchLoadID.API(DBConnection.AppDbCredentials)
            _client_DispatchToClientByDispatchLoadID_IsInstantiated = True
            Return _client_DispatchToClientByDispatchLoadID
        End Get
    End Property

    ''' <summary>
    ''' Stays False until Client_ImportCount has been read.
    ''' </summary>
    Public ReadOnly Property Client_ImportCount_IsInstantiated As Boolean
        Get
            Return _client_ImportCount_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Client_ImportCount As Silos.Client_ImportCount.API
        Get
            ' One shared instance once this has been read.
            If _client_ImportCount Is Nothing Then _client_ImportCount = New Silos.Client_ImportCount.API(DBConnection.AppDbCredentials)
            _client_ImportCount_IsInstantiated = True
            Return _client_ImportCount
        End Get
    End Property

    ''' <summary>
    ''' Reports only; it does not build Client_List.
    ''' </summary>
    Public ReadOnly Property Client_List_IsInstantiated As Boolean
        Get
            Return _client_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Client_List As Silos.Client_List.API
        Get
            ' Constructed on demand, then reused.
            If _client_List Is Nothing Then _client_List = New Silos.Client_List.API(DBConnection.AppDbCredentials)
            _client_List_IsInstantiated = True
            Return _client_List
        End Get
    End Property

    ''' <summary>
    ''' Stays False until Client_MergeDuplicate has been read.
    ''' </summary>
    Public ReadOnly Property Client_MergeDuplicate_IsInstantiated As Boolean
        Get
            Return _client_MergeDuplicate_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Client_MergeDuplicate As Silos.Client_MergeDuplicate.API
        Get
            ' A failed construction leaves this property able to retry on the next read.
            If _client_MergeDuplicate Is Nothing Then _client_MergeDuplicate = New Silos.Client_MergeDuplicate.API(DBConnection.AppDbCredentials)
            _client_MergeDuplicate_IsInstantiated = True
            Return _client_MergeDuplicate
        End Get
    End Property

    ''' <summary>
    ''' Separate from the Client_OwnerList flag.
    ''' </summary>
    Public ReadOnly Property Client_OwnerInclIndustryList_IsInstantiated As Boolean
        Get
            Return _client_OwnerInclIndustryList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Client_OwnerInclIndustryList As Silos.Client_OwnerInclIndustryList.API
        Get
            ' Built once from the credentials in effect at the first read.
            If _client_OwnerInclIndustryList Is Nothing Then _client_OwnerInclIndustryList = New Silos.Client_OwnerInclIndustryList.API(DBConnection.AppDbCredentials)
            _client_OwnerInclIndustryList_IsInstantiated = True
            Return _client_OwnerInclIndustryList
        End Get
    End Property

    ''' <summary>
    ''' Reading this never builds Client_OwnerList.
    ''' </summary>
    Public ReadOnly Property Client_OwnerList_IsInstantiated As Boolean
        Get
            Return _client_OwnerList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Client_OwnerList As Silos.Client_OwnerList.API
        Get
            ' Lazily created and then shared.
            If _client_OwnerList Is Nothing Then _client_OwnerList = New Silos.Client_OwnerList.API(DBConnection.AppDbCredentials)
            _client_OwnerList_IsInstantiated = True
            Return _client_OwnerList
        End Get
    End Property

    ''' <summary>
    ''' Distinct from Client_SimpleList_IsInstantiated.
    ''' </summary>
    Public ReadOnly Property Client_Simple_IsInstantiated As Boolean
        Get
            Return _client_Simple_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Client_Simple As Silos.Client_Simple.API
        Get
            ' Constructed on the first read only.
            If _client_Simple Is Nothing Then _client_Simple = New Silos.Client_Simple.API(DBConnection.AppDbCredentials)
            _client_Simple_IsInstantiated = True
            Return _client_Simple
        End Get
    End Property

    ''' <summary>
    ''' Stays False until Client_SimpleList has been read.
    ''' </summary>
    Public ReadOnly Property Client_SimpleList_IsInstantiated As Boolean
        Get
            Return _client_SimpleList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Client_SimpleList As Silos.Client_SimpleList.API
        Get
            ' One instance per service once it has been read.
            If _client_SimpleList Is Nothing Then _client_SimpleList = New Silos.Client_SimpleList.API(DBConnection.AppDbCredentials)
            _client_SimpleList_IsInstantiated = True
            Return _client_SimpleList
        End Get
    End Property

    ''' <summary>
    ''' Tracks ClientAsset alone, not the ClientAsset_ modules below.
    ''' </summary>
    Public ReadOnly Property ClientAsset_IsInstantiated As Boolean
        Get
            Return _clientAsset_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ClientAsset As Silos.ClientAsset.API
        Get
            ' Built on demand and reused.
            If _clientAsset Is Nothing Then _clientAsset = New Silos.ClientAsset.API(DBConnection.AppDbCredentials)
            _clientAsset_IsInstantiated = True
            Return _clientAsset
        End Get
    End Property

    ''' <summary>
    ''' Reports only; reading it has no side effect.
    ''' </summary>
    Public ReadOnly Property ClientAsset_TorviNo_ImportCount_IsInstantiated As Boolean
        Get
            Return _clientAsset_TorviNo_ImportCount_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ClientAsset_TorviNo_ImportCount As Silos.ClientAsset_TorviNo_ImportCount.API
        Get
            ' Created lazily; the flag is set only after construction succeeds.
            If _clientAsset_TorviNo_ImportCount Is Nothing Then _clientAsset_TorviNo_ImportCount = New Silos.ClientAsset_TorviNo_ImportCount.API(DBConnection.AppDbCredentials)
            _clientAsset_TorviNo_ImportCount_IsInstantiated = True
            Return _clientAsset_TorviNo_ImportCount
        End Get
    End Property

    ''' <summary>
    ''' Separate from the TorviNo import-count flag.
    ''' </summary>
    Public ReadOnly Property ClientAsset_ValbeTro_ImportCount_IsInstantiated As Boolean
        Get
            Return _clientAsset_ValbeTro_ImportCount_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ClientAsset_ValbeTro_ImportCount As Silos.ClientAsset_ValbeTro_ImportCount.API
        Get
            ' Built once on first read, then shared.
            If _clientAsset_ValbeTro_ImportCount Is Nothing Then _clientAsset_ValbeTro_ImportCount = New Silos.ClientAsset_ValbeTro_ImportCount.API(DBConnection.AppDbCredentials)
            _clientAsset_ValbeTro_ImportCount_IsInstantiated = True
            Return _clientAsset_ValbeTro_ImportCount
        End Get
    End Property

    ''' <summary>
    ''' Stays False until ClientAsset_SummaryList has been read.
    ''' </summary>
    Public ReadOnly Property ClientAsset_SummaryList_IsInstantiated As Boolean
        Get
            Return _clientAsset_SummaryList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ClientAsset_SummaryList As Silos.ClientAsset_SummaryList.API
        Get
            ' Constructed on demand and kept.
            If _clientAsset_SummaryList Is Nothing Then _clientAsset_SummaryList = New Silos.ClientAsset_SummaryList.API(DBConnection.AppDbCredentials)
            _clientAsset_SummaryList_IsInstantiated = True
            Return _clientAsset_SummaryList
        End Get
    End Property

    ''' <summary>
    ''' Each TorviNo import module below has its own flag; reading one never marks another as
    ''' used.
    ''' </summary>
    Public ReadOnly Property ClientAssetImport_TorviNo_Commit_IsInstantiated As Boolean
        Get
            Return _clientAssetImport_TorviNo_Commit_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ClientAssetImport_TorviNo_Commit As Silos.ClientAssetImport_TorviNo_Commit.API
        Get
            ' Built on first read; this accessor does not build or check any other import
            ' module.
            If _clientAssetImport_TorviNo_Commit Is Nothing Then _clientAssetImport_TorviNo_Commit = New Silos.ClientAssetImport_TorviNo_Commit.API(DBConnection.AppDbCredentials)
            _clientAssetImport_TorviNo_Commit_IsInstantiated = True
            Return _clientAssetImport_TorviNo_Commit
        End Get
    End Property

    Public ReadOnly Property ClientAssetImport_TorviNo_Delete_IsInstantiated As Boolean
        Get
            Return _clientAssetImport_TorviNo_Delete_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ClientAssetImport_TorviNo_Delete As Silos.ClientAssetImport_TorviNo_Delete.API
        Get
            ' A throw here leaves the field Nothing and the flag False.
            If _clientAssetImport_TorviNo_Delete Is Nothing Then _clientAssetImport_TorviNo_Delete = New Silos.ClientAssetImport_TorviNo_Delete.API(DBConnection.AppDbCredentials)
            _clientAssetImport_TorviNo_Delete_IsInstantiated = True
            Return _clientAssetImport_TorviNo_Delete
        End Get
    End Property

    Public ReadOnly Property ClientAssetImport_TorviNo_DeleteInvalid_IsInstantiated As Boolean
        Get
            Return _clientAssetImport_TorviNo_DeleteInvalid_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ClientAssetImport_TorviNo_DeleteInvalid As Silos.ClientAssetImport_TorviNo_DeleteInvalid.API
        Get
            ' Lazily created and then shared.
            If _clientAssetImport_TorviNo_DeleteInvalid Is Nothing Then _clientAssetImport_TorviNo_DeleteInvalid = New Silos.ClientAssetImport_TorviNo_DeleteInvalid.API(DBConnection.AppDbCredentials)
            _clientAssetImport_TorviNo_DeleteInvalid_IsInstantiated = True
            Return _clientAssetImport_TorviNo_DeleteInvalid
        End Get
    End Property

    Public ReadOnly Property ClientAssetImport_TorviNo_InvalidImport_IsInstantiated As Boolean
        Get
            Return _clientAssetImport_TorviNo_InvalidImport_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ClientAssetImport_TorviNo_InvalidImport As Silos.ClientAssetImport_TorviNo_InvalidImport.API
        Get
            ' Constructed only when first read.
            If _clientAssetImport_TorviNo_InvalidImport Is Nothing Then _clientAssetImport_TorviNo_InvalidImport = New Silos.ClientAssetImport_TorviNo_InvalidImport.API(DBConnection.AppDbCredentials)
            _clientAssetImport_TorviNo_InvalidImport_IsInstantiated = True
            Return _clientAssetImport_TorviNo_InvalidImport
        End Get
    End Property

    Public ReadOnly Property ClientAssetImport_TorviNo_Validate_IsInstantiated As Boolean
        Get
            Return _clientAssetImport_TorviNo_Validate_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ClientAssetImport_TorviNo_Validate As Silos.ClientAssetImport_TorviNo_Validate.API
        Get
            ' Built on demand; later reads return the same instance.
            If _clientAssetImport_TorviNo_Validate Is Nothing Then _clientAssetImport_TorviNo_Validate = New Silos.ClientAssetImport_TorviNo_Validate.API(DBConnection.AppDbCredentials)
            _clientAssetImport_TorviNo_Validate_IsInstantiated = True
            Return _clientAssetImport_TorviNo_Validate
        End Get
    End Property

    Public ReadOnly Property ClientAssetImport_TorviNo_ValidImport_IsInstantiated As Boolean
        Get
            Return _clientAssetImport_TorviNo_ValidImport_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ClientAssetImport_TorviNo_ValidImport As Silos.ClientAssetImport_TorviNo_ValidImport.API
        Get
            ' The flag is set only after construction returns.
            If _clientAssetImport_TorviNo_ValidImport Is Nothing Then _clientAssetImport_TorviNo_ValidImport = New Silos.ClientAssetImport_TorviNo_ValidImport.API(DBConnection.AppDbCredentials)
            _clientAssetImport_TorviNo_ValidImport_IsInstantiated = True
            Return _clientAssetImport_TorviNo_ValidImport
        End Get
    End Property

    ''' <summary>
    ''' Each ValbeTro import module below keeps its own flag.
    ''' </summary>
    Public ReadOnly Property ClientAssetImport_ValbeTro_Commit_IsInstantiated As Boolean
        Get
            Return _clientAssetImport_ValbeTro_Commit_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ClientAssetImport_ValbeTro_Commit As Silos.ClientAssetImport_ValbeTro_Commit.API
        Get
            ' Built on first read, independently of the other ValbeTro modules.
            If _clientAssetImport_ValbeTro_Commit Is Nothing Then _clientAssetImport_ValbeTro_Commit = New Silos.ClientAssetImport_ValbeTro_Commit.API(DBConnection.AppDbCredentials)
            _clientAssetImport_ValbeTro_Commit_IsInstantiated = True
            Return _clientAssetImport_ValbeTro_Commit
        End Get
    End Property

    Public ReadOnly Property ClientAssetImport_ValbeTro_Delete_IsInstantiated As Boolean
        Get
            Return _clientAssetImport_ValbeTro_Delete_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ClientAssetImport_ValbeTro_Delete As Silos.ClientAssetImport_ValbeTro_Delete.API
        Get
            ' A failed construction lets the next read retry.
            If _clientAssetImport_ValbeTro_Delete Is Nothing Then _clientAssetImport_ValbeTro_Delete = New Silos.ClientAssetImport_ValbeTro_Delete.API(DBConnection.AppDbCredentials)
            _clientAssetImport_ValbeTro_Delete_IsInstantiated = True
            Return _clientAssetImport_ValbeTro_Delete
        End Get
    End Property

    Public ReadOnly Property ClientAssetImport_ValbeTro_Validate_IsInstantiated As Boolean
        Get
            Return _clientAssetImport_ValbeTro_Validate_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ClientAssetImport_ValbeTro_Validate As Silos.ClientAssetImport_ValbeTro_Validate.API
        Get
            ' Constructed once and shared afterwards.
            If _clientAssetImport_ValbeTro_Validate Is Nothing Then _clientAssetImport_ValbeTro_Validate = New Silos.ClientAssetImport_ValbeTro_Validate.API(DBConnection.AppDbCredentials)
            _clientAssetImport_ValbeTro_Validate_IsInstantiated = True
            Return _clientAssetImport_ValbeTro_Validate
        End Get
    End Property

    ''' <summary>
    ''' Reading this only returns the stored flag; it builds nothing.
    ''' </summary>
    Public ReadOnly Property ClientAssetModel_IsInstantiated As Boolean
        Get
            Return _clientAssetModel_IsInstantiated
        End Get
    End Property

End Class
