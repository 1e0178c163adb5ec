Partial Public Class AppDBService


#Region " Silo Initialisation "

#Region "SalesOrderLine_ForeignAssetPendingList"

    ''' <summary>
    ''' The credentials are passed in only on the first read. Later reads return the cached
    ''' instance, so a change to AppDbCredentials after that point does not reach this helper.
    ''' Me.DBConnection must be set before the first read, or the credential lookup throws a
    ''' NullReferenceException.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetPendingList As GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetPendingList.API
        Get
            ' The single-line If guards only the construction. The flag assignment on the next
            ' line sits outside it and runs on every read. If the constructor throws, the field
            ' stays Nothing and the next read tries again.
            If _salesOrderLine_ForeignAssetPendingList Is Nothing Then _salesOrderLine_ForeignAssetPendingList = New GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetPendingList.API(Me.DBConnection.AppDbCredentials)
            ' This runs after construction, so a failed constructor leaves the flag False. Reading
            ' a cached helper sets the flag to True again, which changes nothing.
            _salesOrderLine_ForeignAssetPendingList_IsInstantiated = True
            Return _salesOrderLine_ForeignAssetPendingList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_ForeignAssetPendingSummaryList helper, declared in
    ''' the next region. Reading it never builds a helper. Check usage through this property,
    ''' because reading the helper property would set the flag itself.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetPendingSummaryList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ForeignAssetPendingSummaryList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_ForeignAssetPendingSummaryList"

    Public ReadOnly Property SalesOrderLine_ForeignAssetPendingSummaryList As GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetPendingSummaryList.API
        Get
            If _salesOrderLine_ForeignAssetPendingSummaryList Is Nothing Then _salesOrderLine_ForeignAssetPendingSummaryList = New GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetPendingSummaryList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_ForeignAssetPendingSummaryList_IsInstantiated = True
            Return _salesOrderLine_ForeignAssetPendingSummaryList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_InvalidImport helper in the next region. Reading it
    ''' builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_InvalidImport_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_InvalidImport_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_InvalidImport"

    Public ReadOnly Property SalesOrderLine_InvalidImport As GALROREN.Common.DAL.Silos.SalesOrderLine_InvalidImport.API
        Get
            If _salesOrderLine_InvalidImport Is Nothing Then _salesOrderLine_InvalidImport = New GALROREN.Common.DAL.Silos.SalesOrderLine_InvalidImport.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_InvalidImport_IsInstantiated = True
            Return _salesOrderLine_InvalidImport
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_InvalidServiceContractList helper in the next region.
    ''' Reading it leaves that helper unbuilt.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_InvalidServiceContractList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_InvalidServiceContractList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_InvalidServiceContractList"

    Public ReadOnly Property SalesOrderLine_InvalidServiceContractList As GALROREN.Common.DAL.Silos.SalesOrderLine_InvalidServiceContractList.API
        Get
            If _salesOrderLine_InvalidServiceContractList Is Nothing Then _salesOrderLine_InvalidServiceContractList = New GALROREN.Common.DAL.Silos.SalesOrderLine_InvalidServiceContractList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_InvalidServiceContractList_IsInstantiated = True
            Return _salesOrderLine_InvalidServiceContractList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_IsCheckedInServiceContractReq helper in the next
    ''' region. Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_IsCheckedInServiceContractReq_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_IsCheckedInServiceContractReq_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_IsCheckedInServiceContractReq"

    Public ReadOnly Property SalesOrderLine_IsCheckedInServiceContractReq As GALROREN.Common.DAL.Silos.SalesOrderLine_IsCheckedInServiceContractReq.API
        Get
            If _salesOrderLine_IsCheckedInServiceContractReq Is Nothing Then _salesOrderLine_IsCheckedInServiceContractReq = New GALROREN.Common.DAL.Silos.SalesOrderLine_IsCheckedInServiceContractReq.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_IsCheckedInServiceContractReq_IsInstantiated = True
            Return _salesOrderLine_IsCheckedInServiceContractReq
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_IsCheckedInServiceContractReqSummary helper in the
    ''' next region. Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_IsCheckedInServiceContractReqSummary_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_IsCheckedInServiceContractReqSummary_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_IsCheckedInServiceContractReqSummary"

    Public ReadOnly Property SalesOrderLine_IsCheckedInServiceContractReqSummary As GALROREN.Common.DAL.Silos.SalesOrderLine_IsCheckedInServiceContractReqSummary.API
        Get
            If _salesOrderLine_IsCheckedInServiceContractReqSummary Is Nothing Then _salesOrderLine_IsCheckedInServiceContractReqSummary = New GALROREN.Common.DAL.Silos.SalesOrderLine_IsCheckedInServiceContractReqSummary.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_IsCheckedInServiceContractReqSummary_IsInstantiated = True
            Return _salesOrderLine_IsCheckedInServiceContractReqSummary
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_LastCheckedIn helper in the next region. Reading it
    ''' does not construct that helper.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_LastCheckedIn_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_LastCheckedIn_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_LastCheckedIn"

    Public ReadOnly Property SalesOrderLine_LastCheckedIn As GALROREN.Common.DAL.Silos.SalesOrderLine_LastCheckedIn.API
        Get
            If _salesOrderLine_LastCheckedIn Is Nothing Then _salesOrderLine_LastCheckedIn = New GALROREN.Common.DAL.Silos.SalesOrderLine_LastCheckedIn.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_LastCheckedIn_IsInstantiated = True
            Return _salesOrderLine_LastCheckedIn
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_List helper in the next region. Reading it builds
    ''' nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_List_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_List_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_List"

    Public ReadOnly Property SalesOrderLine_List As GALROREN.Common.DAL.Silos.SalesOrderLine_List.API
        Get
            If _salesOrderLine_List Is Nothing Then _salesOrderLine_List = New GALROREN.Common.DAL.Silos.SalesOrderLine_List.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_List_IsInstantiated = True
            Return _salesOrderLine_List
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_MissingFileRefID helper in the next region. Reading
    ''' it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_MissingFileRefID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_MissingFileRefID_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_MissingFileRefID"

    Public ReadOnly Property SalesOrderLine_MissingFileRefID As GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.API
        Get
            If _salesOrderLine_MissingFileRefID Is Nothing Then _salesOrderLine_MissingFileRefID = New GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_MissingFileRefID_IsInstantiated = True
            Return _salesOrderLine_MissingFileRefID
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_MoreWorkReq helper in the next region. Reading it
    ''' does not construct that helper.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_MoreWorkReq_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_MoreWorkReq_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_MoreWorkReq"

    Public ReadOnly Property SalesOrderLine_MoreWorkReq As GALROREN.Common.DAL.Silos.SalesOrderLine_MoreWorkReq.API
        Get
            If _salesOrderLine_MoreWorkReq Is Nothing Then _salesOrderLine_MoreWorkReq = New GALROREN.Common.DAL.Silos.SalesOrderLine_MoreWorkReq.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_MoreWorkReq_IsInstantiated = True
            Return _salesOrderLine_MoreWorkReq
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_OperativeDestructionList helper in the next region.
    ''' Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_OperativeDestructionList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_OperativeDestructionList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_OperativeDestructionList"

    Public ReadOnly Property SalesOrderLine_OperativeDestructionList As GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList.API
        Get
            If _salesOrderLine_OperativeDestructionList Is Nothing Then _salesOrderLine_OperativeDestructionList = New GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_OperativeDestructionList_IsInstantiated = True
            Return _salesOrderLine_OperativeDestructionList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_OperativeProcessingCalc helper in the next region.
    ''' Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_OperativeProcessingCalc_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_OperativeProcessingCalc_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_OperativeProcessingCalc"

    Public ReadOnly Property SalesOrderLine_OperativeProcessingCalc As GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeProcessingCalc.API
        Get
            If _salesOrderLine_OperativeProcessingCalc Is Nothing Then _salesOrderLine_OperativeProcessingCalc = New GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeProcessingCalc.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_OperativeProcessingCalc_IsInstantiated = True
            Return _salesOrderLine_OperativeProcessingCalc
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_OperativeProcessingList helper in the next region.
    ''' Reading it does not construct that helper.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_OperativeProcessingList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_OperativeProcessingList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_OperativeProcessingList"

    Public ReadOnly Property SalesOrderLine_OperativeProcessingList As GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeProcessingList.API
        Get
            If _salesOrderLine_OperativeProcessingList Is Nothing Then _salesOrderLine_OperativeProcessingList = New GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeProcessingList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_OperativeProcessingList_IsInstantiated = True
            Return _salesOrderLine_OperativeProcessingList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_OperativeProcessingRefresh helper in the next region.
    ''' Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_OperativeProcessingRefresh_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_OperativeProcessingRefresh_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_OperativeProcessingRefresh"

    Public ReadOnly Property SalesOrderLine_OperativeProcessingRefresh As GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeProcessingRefresh.API
        Get
            If _salesOrderLine_OperativeProcessingRefresh Is Nothing Then _salesOrderLine_OperativeProcessingRefresh = New GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeProcessingRefresh.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_OperativeProcessingRefresh_IsInstantiated = True
            Return _salesOrderLine_OperativeProcessingRefresh
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_OperativeSummarySubTotalList helper in the next
    ''' region. Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_OperativeSummarySubTotalList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_OperativeSummarySubTotalList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_OperativeSummarySubTotalList"

    Public ReadOnly Property SalesOrderLine_OperativeSummarySubTotalList As GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeSummarySubTotalList.API
        Get
            If _salesOrderLine_OperativeSummarySubTotalList Is Nothing Then _salesOrderLine_OperativeSummarySubTotalList = New GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeSummarySubTotalList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_OperativeSummarySubTotalList_IsInstantiated = True
            Return _salesOrderLine_OperativeSummarySubTotalList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_OperativeSummaryTotalList helper in the next region.
    ''' Reading it does not construct that helper.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_OperativeSummaryTotalList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_OperativeSummaryTotalList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_OperativeSummaryTotalList"

    Public ReadOnly Property SalesOrderLine_OperativeSummaryTotalList As GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeSummaryTotalList.API
        Get
            If _salesOrderLine_OperativeSummaryTotalList Is Nothing Then _salesOrderLine_OperativeSummaryTotalList = New GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeSummaryTotalList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_OperativeSummaryTotalList_IsInstantiated = True
            Return _salesOrderLine_OperativeSummaryTotalList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_OriginalServiceContractID helper in the next region.
    ''' Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_OriginalServiceContractID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_OriginalServiceContractID_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_OriginalServiceContractID"

    Public ReadOnly Property SalesOrderLine_OriginalServiceContractID As GALROREN.Common.DAL.Silos.SalesOrderLine_OriginalServiceContractID.API
        Get
            If _salesOrderLine_OriginalServiceContractID Is Nothing Then _salesOrderLine_OriginalServiceContractID = New GALROREN.Common.DAL.Silos.SalesOrderLine_OriginalServiceContractID.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_OriginalServiceContractID_IsInstantiated = True
            Return _salesOrderLine_OriginalServiceContractID
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_OriginalServiceContractList helper in the next
    ''' region. Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_OriginalServiceContractList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_OriginalServiceContractList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_OriginalServiceContractList"

    Public ReadOnly Property SalesOrderLine_OriginalServiceContractList As GALROREN.Common.DAL.Silos.SalesOrderLine_OriginalServiceContractList.API
        Get
            If _salesOrderLine_OriginalServiceContractList Is Nothing Then _salesOrderLine_OriginalServiceContractList = New GALROREN.Common.DAL.Silos.SalesOrderLine_OriginalServiceContractList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_OriginalServiceContractList_IsInstantiated = True
            Return _salesOrderLine_OriginalServiceContractList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_Overnight helper in the next region. Reading it does
    ''' not construct that helper.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Overnight_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_Overnight_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_Overnight"

    Public ReadOnly Property SalesOrderLine_Overnight As GALROREN.Common.DAL.Silos.SalesOrderLine_Overnight.API
        Get
            If _salesOrderLine_Overnight Is Nothing Then _salesOrderLine_Overnight = New GALROREN.Common.DAL.Silos.SalesOrderLine_Overnight.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_Overnight_IsInstantiated = True
            Return _salesOrderLine_Overnight
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_ProcessingCheckedInList helper in the next region.
    ''' Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ProcessingCheckedInList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ProcessingCheckedInList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_ProcessingCheckedInList"

    Public ReadOnly Property SalesOrderLine_ProcessingCheckedInList As GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingCheckedInList.API
        Get
            If _salesOrderLine_ProcessingCheckedInList Is Nothing Then _salesOrderLine_ProcessingCheckedInList = New GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingCheckedInList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_ProcessingCheckedInList_IsInstantiated = True
            Return _salesOrderLine_ProcessingCheckedInList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_ProcessingCheckInPhotoList helper in the next region.
    ''' Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ProcessingCheckInPhotoList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ProcessingCheckInPhotoList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_ProcessingCheckInPhotoList"

    Public ReadOnly Property SalesOrderLine_ProcessingCheckInPhotoList As GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingCheckInPhotoList.API
        Get
            If _salesOrderLine_ProcessingCheckInPhotoList Is Nothing Then _salesOrderLine_ProcessingCheckInPhotoList = New GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingCheckInPhotoList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_ProcessingCheckInPhotoList_IsInstantiated = True
            Return _salesOrderLine_ProcessingCheckInPhotoList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_ProcessingComplete_ReportList helper in the next
    ''' region. Reading it does not construct that helper.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ProcessingComplete_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ProcessingComplete_ReportList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_ProcessingComplete_ReportList"

    Public ReadOnly Property SalesOrderLine_ProcessingComplete_ReportList As GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingComplete_ReportList.API
        Get
            If _salesOrderLine_ProcessingComplete_ReportList Is Nothing Then _salesOrderLine_ProcessingComplete_ReportList = New GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingComplete_ReportList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_ProcessingComplete_ReportList_IsInstantiated = True
            Return _salesOrderLine_ProcessingComplete_ReportList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_ProcessingDestructionList helper in the next region.
    ''' Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ProcessingDestructionList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ProcessingDestructionList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_ProcessingDestructionList"

    Public ReadOnly Property SalesOrderLine_ProcessingDestructionList As GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingDestructionList.API
        Get
            If _salesOrderLine_ProcessingDestructionList Is Nothing Then _salesOrderLine_ProcessingDestructionList = New GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingDestructionList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_ProcessingDestructionList_IsInstantiated = True
            Return _salesOrderLine_ProcessingDestructionList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_ProcessingForeignAssetDecisionList helper in the next
    ''' region. Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ProcessingForeignAssetDecisionList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ProcessingForeignAssetDecisionList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_ProcessingForeignAssetDecisionList"

    Public ReadOnly Property SalesOrderLine_ProcessingForeignAssetDecisionList As GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingForeignAssetDecisionList.API
        Get
            If _salesOrderLine_ProcessingForeignAssetDecisionList Is Nothing Then _salesOrderLine_ProcessingForeignAssetDecisionList = New GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingForeignAssetDecisionList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_ProcessingForeignAssetDecisionList_IsInstantiated = True
            Return _salesOrderLine_ProcessingForeignAssetDecisionList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_ProcessingList helper in the next region. Reading it
    ''' does not construct that helper.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ProcessingList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ProcessingList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_ProcessingList"

    Public ReadOnly Property SalesOrderLine_ProcessingList As GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingList.API
        Get
            If _salesOrderLine_ProcessingList Is Nothing Then _salesOrderLine_ProcessingList = New GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_ProcessingList_IsInstantiated = True
            Return _salesOrderLine_ProcessingList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_ProcessingRefresh helper in the next region. Reading
    ''' it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ProcessingRefresh_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ProcessingRefresh_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_ProcessingRefresh"

    Public ReadOnly Property SalesOrderLine_ProcessingRefresh As GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingRefresh.API
        Get
            If _salesOrderLine_ProcessingRefresh Is Nothing Then _salesOrderLine_ProcessingRefresh = New GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingRefresh.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_ProcessingRefresh_IsInstantiated = True
            Return _salesOrderLine_ProcessingRefresh
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_ProcessingSearch helper in the next region. Reading
    ''' it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ProcessingSearch_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ProcessingSearch_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_ProcessingSearch"

    Public ReadOnly Property SalesOrderLine_ProcessingSearch As GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingSearch.API
        Get
            If _salesOrderLine_ProcessingSearch Is Nothing Then _salesOrderLine_ProcessingSearch = New GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingSearch.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_ProcessingSearch_IsInstantiated = True
            Return _salesOrderLine_ProcessingSearch
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_ProcessingStocktakeAssetList helper in the next
    ''' region. Reading it does not construct that helper.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ProcessingStocktakeAssetList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ProcessingStocktakeAssetList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_ProcessingStocktakeAssetList"

    Public ReadOnly Property SalesOrderLine_ProcessingStocktakeAssetList As GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingStocktakeAssetList.API
        Get
            If _salesOrderLine_ProcessingStocktakeAssetList Is Nothing Then _salesOrderLine_ProcessingStocktakeAssetList = New GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingStocktakeAssetList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_ProcessingStocktakeAssetList_IsInstantiated = True
            Return _salesOrderLine_ProcessingStocktakeAssetList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_ProcessingSummaryList helper in the next region.
    ''' Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ProcessingSummaryList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ProcessingSummaryList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_ProcessingSummaryList"

    Public ReadOnly Property SalesOrderLine_ProcessingSummaryList As GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingSummaryList.API
        Get
            If _salesOrderLine_ProcessingSummaryList Is Nothing Then _salesOrderLine_ProcessingSummaryList = New GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingSummaryList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_ProcessingSummaryList_IsInstantiated = True
            Return _salesOrderLine_ProcessingSummaryList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_QuarantineList helper in the next region. Reading it
    ''' builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_QuarantineList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_QuarantineList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_QuarantineList"

    Public ReadOnly Property SalesOrderLine_QuarantineList As GALROREN.Common.DAL.Silos.SalesOrderLine_QuarantineList.API
        Get
            If _salesOrderLine_QuarantineList Is Nothing Then _salesOrderLine_QuarantineList = New GALROREN.Common.DAL.Silos.SalesOrderLine_QuarantineList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_QuarantineList_IsInstantiated = True
            Return _salesOrderLine_QuarantineList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_ReceivedAsset_ReportList helper in the next region.
    ''' Reading it does not construct that helper.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ReceivedAsset_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ReceivedAsset_ReportList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_ReceivedAsset_ReportList"

    Public ReadOnly Property SalesOrderLine_ReceivedAsset_ReportList As GALROREN.Common.DAL.Silos.SalesOrderLine_ReceivedAsset_ReportList.API
        Get
            If _salesOrderLine_ReceivedAsset_ReportList Is Nothing Then _salesOrderLine_ReceivedAsset_ReportList = New GALROREN.Common.DAL.Silos.SalesOrderLine_ReceivedAsset_ReportList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_ReceivedAsset_ReportList_IsInstantiated = True
            Return _salesOrderLine_ReceivedAsset_ReportList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_RepatAllOwnerEmailList helper in the next region.
    ''' Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_RepatAllOwnerEmailList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_RepatAllOwnerEmailList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_RepatAllOwnerEmailList"

    Public ReadOnly Property SalesOrderLine_RepatAllOwnerEmailList As GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAllOwnerEmailList.API
        Get
            If _salesOrderLine_RepatAllOwnerEmailList Is Nothing Then _salesOrderLine_RepatAllOwnerEmailList = New GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAllOwnerEmailList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_RepatAllOwnerEmailList_IsInstantiated = True
            Return _salesOrderLine_RepatAllOwnerEmailList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_RepatAllOwnerEmailSent helper in the next region.
    ''' Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_RepatAllOwnerEmailSent_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_RepatAllOwnerEmailSent_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_RepatAllOwnerEmailSent"

    Public ReadOnly Property SalesOrderLine_RepatAllOwnerEmailSent As GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAllOwnerEmailSent.API
        Get
            If _salesOrderLine_RepatAllOwnerEmailSent Is Nothing Then _salesOrderLine_RepatAllOwnerEmailSent = New GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAllOwnerEmailSent.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_RepatAllOwnerEmailSent_IsInstantiated = True
            Return _salesOrderLine_RepatAllOwnerEmailSent
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_RepatAssetActionList helper in the next region.
    ''' Reading it does not construct that helper.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_RepatAssetActionList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_RepatAssetActionList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_RepatAssetActionList"

    Public ReadOnly Property SalesOrderLine_RepatAssetActionList As GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetActionList.API
        Get
            If _salesOrderLine_RepatAssetActionList Is Nothing Then _salesOrderLine_RepatAssetActionList = New GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetActionList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_RepatAssetActionList_IsInstantiated = True
            Return _salesOrderLine_RepatAssetActionList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_RepatAssetActionText helper in the next region.
    ''' Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_RepatAssetActionText_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_RepatAssetActionText_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_RepatAssetActionText"

    Public ReadOnly Property SalesOrderLine_RepatAssetActionText As GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetActionText.API
        Get
            If _salesOrderLine_RepatAssetActionText Is Nothing Then _salesOrderLine_RepatAssetActionText = New GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetActionText.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_RepatAssetActionText_IsInstantiated = True
            Return _salesOrderLine_RepatAssetActionText
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_RepatAssetDecision helper in the next region. Reading
    ''' it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_RepatAssetDecision_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_RepatAssetDecision_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_RepatAssetDecision"

    Public ReadOnly Property SalesOrderLine_RepatAssetDecision As GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetDecision.API
        Get
            If _salesOrderLine_RepatAssetDecision Is Nothing Then _salesOrderLine_RepatAssetDecision = New GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetDecision.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_RepatAssetDecision_IsInstantiated = True
            Return _salesOrderLine_RepatAssetDecision
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_RepatAssetDecisionInProgressList helper in the next
    ''' region. Reading it does not construct that helper.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_RepatAssetDecisionInProgressList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_RepatAssetDecisionInProgressList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_RepatAssetDecisionInProgressList"

    Public ReadOnly Property SalesOrderLine_RepatAssetDecisionInProgressList As GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetDecisionInProgressList.API
        Get
            If _salesOrderLine_RepatAssetDecisionInProgressList Is Nothing Then _salesOrderLine_RepatAssetDecisionInProgressList = New GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetDecisionInProgressList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_RepatAssetDecisionInProgressList_IsInstantiated = True
            Return _salesOrderLine_RepatAssetDecisionInProgressList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_RepatAssetDecisionReviewList helper in the next
    ''' region. Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_RepatAssetDecisionReviewList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_RepatAssetDecisionReviewList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_RepatAssetDecisionReviewList"

    Public ReadOnly Property SalesOrderLine_RepatAssetDecisionReviewList As GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetDecisionReviewList.API
        Get
            If _salesOrderLine_RepatAssetDecisionReviewList Is Nothing Then _salesOrderLine_RepatAssetDecisionReviewList = New GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetDecisionReviewList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_RepatAssetDecisionReviewList_IsInstantiated = True
            Return _salesOrderLine_RepatAssetDecisionReviewList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_RepatAssetDispatchDestructionList helper in the next
    ''' region. Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_RepatAssetDispatchDestructionList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_RepatAssetDispatchDestructionList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_RepatAssetDispatchDestructionList"

    Public ReadOnly Property SalesOrderLine_RepatAssetDispatchDestructionList As GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetDispatchDestructionList.API
        Get
            If _salesOrderLine_RepatAssetDispatchDestructionList Is Nothing Then _salesOrderLine_RepatAssetDispatchDestructionList = New GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetDispatchDestructionList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_RepatAssetDispatchDestructionList_IsInstantiated = True
            Return _salesOrderLine_RepatAssetDispatchDestructionList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_RepatList helper in the next region. Reading it does
    ''' not construct that helper.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_RepatList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_RepatList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_RepatList"

    Public ReadOnly Property SalesOrderLine_RepatList As GALROREN.Common.DAL.Silos.SalesOrderLine_RepatList.API
        Get
            If _salesOrderLine_RepatList Is Nothing Then _salesOrderLine_RepatList = New GALROREN.Common.DAL.Silos.SalesOrderLine_RepatList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_RepatList_IsInstantiated = True
            Return _salesOrderLine_RepatList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_Repatriated_ReportList helper in the next region.
    ''' Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Repatriated_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_Repatriated_ReportList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_Repatriated_ReportList"

    Public ReadOnly Property SalesOrderLine_Repatriated_ReportList As GALROREN.Common.DAL.Silos.SalesOrderLine_Repatriated_ReportList.API
        Get
            If _salesOrderLine_Repatriated_ReportList Is Nothing Then _salesOrderLine_Repatriated_ReportList = New GALROREN.Common.DAL.Silos.SalesOrderLine_Repatriated_ReportList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_Repatriated_ReportList_IsInstantiated = True
            Return _salesOrderLine_Repatriated_ReportList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_RepatriationTransferList helper in the next region.
    ''' Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_RepatriationTransferList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_RepatriationTransferList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_RepatriationTransferList"

    Public ReadOnly Property SalesOrderLine_RepatriationTransferList As GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.API
        Get
            If _salesOrderLine_RepatriationTransferList Is Nothing Then _salesOrderLine_RepatriationTransferList = New GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_RepatriationTransferList_IsInstantiated = True
            Return _salesOrderLine_RepatriationTransferList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_RepatSuggestedOwnerEmailSent helper, declared in the
    ''' last region. Reading it does not construct that helper.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_RepatSuggestedOwnerEmailSent_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_RepatSuggestedOwnerEmailSent_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_RepatSuggestedOwnerEmailSent"

    Public ReadOnly Property SalesOrderLine_RepatSuggestedOwnerEmailSent As GALROREN.Common.DAL.Silos.SalesOrderLine_RepatSuggestedOwnerEmailSent.API
        Get
            If _salesOrderLine_RepatSuggestedOwnerEmailSent Is Nothing Then _salesOrderLine_RepatSuggestedOwnerEmailSent = New GALROREN.Common.DAL.Silos.SalesOrderLine_RepatSuggestedOwnerEmailSent.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_RepatSuggestedOwnerEmailSent_IsInstantiated = True
            Return _salesOrderLine_RepatSuggestedOwnerEmailSent
        End Get
    End Property

#End Region

#End Region

End Class
