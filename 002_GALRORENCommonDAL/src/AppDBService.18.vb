Imports GALROREN.Common.Helpers

Partial Public Class AppDBService

    ''' <summary>
    ''' Each operation below comes as a pair: a flag property and a lazily built API property. The
    ''' API object is built on the first read and kept in a field, so later reads on the same
    ''' AppDBService return that one object. The flag shows whether a given API was ever opened,
    ''' without building it.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_RepatSummaryList_IsInstantiated As Boolean
        Get
            ' This returns the stored field only. Unlike the API property, it never constructs
            ' anything, so checking it has no side effect.
            Return _salesOrderLine_RepatSummaryList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The first read builds the API with the credentials DBConnection.AppDbCredentials holds at
    ''' that moment. Later reads reuse that instance, so credentials changed afterwards do not reach
    ''' an API that is already built.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_RepatSummaryList As GALROREN.Common.DAL.Silos.SalesOrderLine_RepatSummaryList.API
        Get
            ' If the constructor throws, the exception leaves the getter before the flag is set.
            ' The field then stays Nothing and the next read tries again.
            If _salesOrderLine_RepatSummaryList Is Nothing Then _salesOrderLine_RepatSummaryList = New GALROREN.Common.DAL.Silos.SalesOrderLine_RepatSummaryList.API(DBConnection.AppDbCredentials)
            ' This runs on every read, not only the first, so the flag is True from the first
            ' successful read onward. Nothing in this class sets it back to False.
            _salesOrderLine_RepatSummaryList_IsInstantiated = True
            ' Callers may keep this reference, since each read returns the same object.
            Return _salesOrderLine_RepatSummaryList
        End Get
    End Property
    ''' <summary>
    ''' False until SalesOrderLine_ReportList has been read once. Checking it does not open that
    ''' API.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ReportList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' This follows the same pattern: the API is built once from the current app credentials and
    ''' then shared.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ReportList As GALROREN.Common.DAL.Silos.SalesOrderLine_ReportList.API
        Get
            If _salesOrderLine_ReportList Is Nothing Then _salesOrderLine_ReportList = New GALROREN.Common.DAL.Silos.SalesOrderLine_ReportList.API(DBConnection.AppDbCredentials)
            _salesOrderLine_ReportList_IsInstantiated = True
            Return _salesOrderLine_ReportList
        End Get
    End Property
    ''' <summary>
    ''' Shows whether SalesOrderLine_SalesOrderLineInvoiceStatusID has been read. Reading the flag
    ''' leaves that API unbuilt.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_SalesOrderLineInvoiceStatusID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_SalesOrderLineInvoiceStatusID_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_SalesOrderLineInvoiceStatusID As GALROREN.Common.DAL.Silos.SalesOrderLine_SalesOrderLineInvoiceStatusID.API
        Get
            If _salesOrderLine_SalesOrderLineInvoiceStatusID Is Nothing Then _salesOrderLine_SalesOrderLineInvoiceStatusID = New GALROREN.Common.DAL.Silos.SalesOrderLine_SalesOrderLineInvoiceStatusID.API(DBConnection.AppDbCredentials)
            _salesOrderLine_SalesOrderLineInvoiceStatusID_IsInstantiated = True
            Return _salesOrderLine_SalesOrderLineInvoiceStatusID
        End Get
    End Property
    ''' <summary>
    ''' True only after a read of SalesOrderLine_ServiceContractID has finished without a
    ''' constructor exception.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ServiceContractID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ServiceContractID_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_ServiceContractID As GALROREN.Common.DAL.Silos.SalesOrderLine_ServiceContractID.API
        Get
            If _salesOrderLine_ServiceContractID Is Nothing Then _salesOrderLine_ServiceContractID = New GALROREN.Common.DAL.Silos.SalesOrderLine_ServiceContractID.API(DBConnection.AppDbCredentials)
            _salesOrderLine_ServiceContractID_IsInstantiated = True
            Return _salesOrderLine_ServiceContractID
        End Get
    End Property
    ''' <summary>
    ''' Stays False while SalesOrderLine_ServiceContractTransferList is never read, even if other
    ''' APIs here are open.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ServiceContractTransferList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ServiceContractTransferList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_ServiceContractTransferList As GALROREN.Common.DAL.Silos.SalesOrderLine_ServiceContractTransferList.API
        Get
            If _salesOrderLine_ServiceContractTransferList Is Nothing Then _salesOrderLine_ServiceContractTransferList = New GALROREN.Common.DAL.Silos.SalesOrderLine_ServiceContractTransferList.API(DBConnection.AppDbCredentials)
            _salesOrderLine_ServiceContractTransferList_IsInstantiated = True
            Return _salesOrderLine_ServiceContractTransferList
        End Get
    End Property
    ''' <summary>
    ''' Each API keeps its own flag, so SalesOrderLine_SimpleList being open says nothing about the
    ''' other lists.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_SimpleList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_SimpleList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_SimpleList As GALROREN.Common.DAL.Silos.SalesOrderLine_SimpleList.API
        Get
            If _salesOrderLine_SimpleList Is Nothing Then _salesOrderLine_SimpleList = New GALROREN.Common.DAL.Silos.SalesOrderLine_SimpleList.API(DBConnection.AppDbCredentials)
            _salesOrderLine_SimpleList_IsInstantiated = True
            Return _salesOrderLine_SimpleList
        End Get
    End Property
    ''' <summary>
    ''' Checking this does not create the SalesOrderLine_StockLayerStockLocationEditor API.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_StockLayerStockLocationEditor_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_StockLayerStockLocationEditor_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_StockLayerStockLocationEditor As GALROREN.Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.API
        Get
            If _salesOrderLine_StockLayerStockLocationEditor Is Nothing Then _salesOrderLine_StockLayerStockLocationEditor = New GALROREN.Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.API(DBConnection.AppDbCredentials)
            _salesOrderLine_StockLayerStockLocationEditor_IsInstantiated = True
            Return _salesOrderLine_StockLayerStockLocationEditor
        End Get
    End Property
    ''' <summary>
    ''' Becomes True on the first read of SalesOrderLine_StockLayerStockLocationID and is never
    ''' cleared here.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_StockLayerStockLocationID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_StockLayerStockLocationID_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_StockLayerStockLocationID As GALROREN.Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationID.API
        Get
            If _salesOrderLine_StockLayerStockLocationID Is Nothing Then _salesOrderLine_StockLayerStockLocationID = New GALROREN.Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationID.API(DBConnection.AppDbCredentials)
            _salesOrderLine_StockLayerStockLocationID_IsInstantiated = True
            Return _salesOrderLine_StockLayerStockLocationID
        End Get
    End Property
    ''' <summary>
    ''' SalesOrderLine_Stored_ReportList and SalesOrderLine_ReportList are separate APIs with
    ''' separate flags.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Stored_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_Stored_ReportList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_Stored_ReportList As GALROREN.Common.DAL.Silos.SalesOrderLine_Stored_ReportList.API
        Get
            If _salesOrderLine_Stored_ReportList Is Nothing Then _salesOrderLine_Stored_ReportList = New GALROREN.Common.DAL.Silos.SalesOrderLine_Stored_ReportList.API(DBConnection.AppDbCredentials)
            _salesOrderLine_Stored_ReportList_IsInstantiated = True
            Return _salesOrderLine_Stored_ReportList
        End Get
    End Property
    ''' <summary>
    ''' False until SalesOrderLine_Summary_ReportList is first read on this service instance.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Summary_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_Summary_ReportList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_Summary_ReportList As GALROREN.Common.DAL.Silos.SalesOrderLine_Summary_ReportList.API
        Get
            If _salesOrderLine_Summary_ReportList Is Nothing Then _salesOrderLine_Summary_ReportList = New GALROREN.Common.DAL.Silos.SalesOrderLine_Summary_ReportList.API(DBConnection.AppDbCredentials)
            _salesOrderLine_Summary_ReportList_IsInstantiated = True
            Return _salesOrderLine_Summary_ReportList
        End Get
    End Property
    ''' <summary>
    ''' Shows whether SalesOrderLine_TriageAsset_ReportList has been opened, without opening it.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_TriageAsset_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_TriageAsset_ReportList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_TriageAsset_ReportList As GALROREN.Common.DAL.Silos.SalesOrderLine_TriageAsset_ReportList.API
        Get
            If _salesOrderLine_TriageAsset_ReportList Is Nothing Then _salesOrderLine_TriageAsset_ReportList = New GALROREN.Common.DAL.Silos.SalesOrderLine_TriageAsset_ReportList.API(DBConnection.AppDbCredentials)
            _salesOrderLine_TriageAsset_ReportList_IsInstantiated = True
            Return _salesOrderLine_TriageAsset_ReportList
        End Get
    End Property
    ''' <summary>
    ''' True from the first read of SalesOrderLine_UndoApproveAllForDispatch onward.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_UndoApproveAllForDispatch_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_UndoApproveAllForDispatch_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_UndoApproveAllForDispatch As GALROREN.Common.DAL.Silos.SalesOrderLine_UndoApproveAllForDispatch.API
        Get
            If _salesOrderLine_UndoApproveAllForDispatch Is Nothing Then _salesOrderLine_UndoApproveAllForDispatch = New GALROREN.Common.DAL.Silos.SalesOrderLine_UndoApproveAllForDispatch.API(DBConnection.AppDbCredentials)
            _salesOrderLine_UndoApproveAllForDispatch_IsInstantiated = True
            Return _salesOrderLine_UndoApproveAllForDispatch
        End Get
    End Property
    ''' <summary>
    ''' Checking this leaves the SalesOrderLine_UndoDestructionApproval API unbuilt.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_UndoDestructionApproval_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_UndoDestructionApproval_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_UndoDestructionApproval As GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDestructionApproval.API
        Get
            If _salesOrderLine_UndoDestructionApproval Is Nothing Then _salesOrderLine_UndoDestructionApproval = New GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDestructionApproval.API(DBConnection.AppDbCredentials)
            _salesOrderLine_UndoDestructionApproval_IsInstantiated = True
            Return _salesOrderLine_UndoDestructionApproval
        End Get
    End Property
    ''' <summary>
    ''' Stays False if the SalesOrderLine_UndoDispatchApprovalList constructor has only ever thrown.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_UndoDispatchApprovalList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_UndoDispatchApprovalList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_UndoDispatchApprovalList As GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.API
        Get
            If _salesOrderLine_UndoDispatchApprovalList Is Nothing Then _salesOrderLine_UndoDispatchApprovalList = New GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.API(DBConnection.AppDbCredentials)
            _salesOrderLine_UndoDispatchApprovalList_IsInstantiated = True
            Return _salesOrderLine_UndoDispatchApprovalList
        End Get
    End Property
    ''' <summary>
    ''' Shows whether SalesOrderLine_UndoForeignAssetDecision has been read at least once.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_UndoForeignAssetDecision_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_UndoForeignAssetDecision_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_UndoForeignAssetDecision As GALROREN.Common.DAL.Silos.SalesOrderLine_UndoForeignAssetDecision.API
        Get
            If _salesOrderLine_UndoForeignAssetDecision Is Nothing Then _salesOrderLine_UndoForeignAssetDecision = New GALROREN.Common.DAL.Silos.SalesOrderLine_UndoForeignAssetDecision.API(DBConnection.AppDbCredentials)
            _salesOrderLine_UndoForeignAssetDecision_IsInstantiated = True
            Return _salesOrderLine_UndoForeignAssetDecision
        End Get
    End Property
    ''' <summary>
    ''' Reading this does not build SalesOrderLine_UndoIncorrectlyDestroyedAsset.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_UndoIncorrectlyDestroyedAsset_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_UndoIncorrectlyDestroyedAsset_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_UndoIncorrectlyDestroyedAsset As GALROREN.Common.DAL.Silos.SalesOrderLine_UndoIncorrectlyDestroyedAsset.API
        Get
            If _salesOrderLine_UndoIncorrectlyDestroyedAsset Is Nothing Then _salesOrderLine_UndoIncorrectlyDestroyedAsset = New GALROREN.Common.DAL.Silos.SalesOrderLine_UndoIncorrectlyDestroyedAsset.API(DBConnection.AppDbCredentials)
            _salesOrderLine_UndoIncorrectlyDestroyedAsset_IsInstantiated = True
            Return _salesOrderLine_UndoIncorrectlyDestroyedAsset
        End Get
    End Property
    ''' <summary>
    ''' True only once SalesOrderLine_UndoRepatAssetDecision holds a constructed API.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_UndoRepatAssetDecision_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_UndoRepatAssetDecision_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_UndoRepatAssetDecision As GALROREN.Common.DAL.Silos.SalesOrderLine_UndoRepatAssetDecision.API
        Get
            If _salesOrderLine_UndoRepatAssetDecision Is Nothing Then _salesOrderLine_UndoRepatAssetDecision = New GALROREN.Common.DAL.Silos.SalesOrderLine_UndoRepatAssetDecision.API(DBConnection.AppDbCredentials)
            _salesOrderLine_UndoRepatAssetDecision_IsInstantiated = True
            Return _salesOrderLine_UndoRepatAssetDecision
        End Get
    End Property
    ''' <summary>
    ''' False until SalesOrderLine_UpdateOwnerClient is first read. It is never reset in this class.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_UpdateOwnerClient_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_UpdateOwnerClient_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_UpdateOwnerClient As GALROREN.Common.DAL.Silos.SalesOrderLine_UpdateOwnerClient.API
        Get
            If _salesOrderLine_UpdateOwnerClient Is Nothing Then _salesOrderLine_UpdateOwnerClient = New GALROREN.Common.DAL.Silos.SalesOrderLine_UpdateOwnerClient.API(DBConnection.AppDbCredentials)
            _salesOrderLine_UpdateOwnerClient_IsInstantiated = True
            Return _salesOrderLine_UpdateOwnerClient
        End Get
    End Property
    ''' <summary>
    ''' Checking this has no effect on whether SalesOrderLine_UpdateServiceContract gets built.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_UpdateServiceContract_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_UpdateServiceContract_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_UpdateServiceContract As GALROREN.Common.DAL.Silos.SalesOrderLine_UpdateServiceContract.API
        Get
            If _salesOrderLine_UpdateServiceContract Is Nothing Then _salesOrderLine_UpdateServiceContract = New GALROREN.Common.DAL.Silos.SalesOrderLine_UpdateServiceContract.API(DBConnection.AppDbCredentials)
            _salesOrderLine_UpdateServiceContract_IsInstantiated = True
            Return _salesOrderLine_UpdateServiceContract
        End Get
    End Property
    ''' <summary>
    ''' SalesOrderLine_Validate and SalesOrderLineImport_Validate are tracked by different flags.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Validate_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_Validate_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_Validate As GALROREN.Common.DAL.Silos.SalesOrderLine_Validate.API
        Get
            If _salesOrderLine_Validate Is Nothing Then _salesOrderLine_Validate = New GALROREN.Common.DAL.Silos.SalesOrderLine_Validate.API(DBConnection.AppDbCredentials)
            _salesOrderLine_Validate_IsInstantiated = True
            Return _salesOrderLine_Validate
        End Get
    End Property
    ''' <summary>
    ''' Shows whether SalesOrderLine_ValidImport has been opened on this service instance.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ValidImport_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ValidImport_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_ValidImport As GALROREN.Common.DAL.Silos.SalesOrderLine_ValidImport.API
        Get
            If _salesOrderLine_ValidImport Is Nothing Then _salesOrderLine_ValidImport = New GALROREN.Common.DAL.Silos.SalesOrderLine_ValidImport.API(DBConnection.AppDbCredentials)
            _salesOrderLine_ValidImport_IsInstantiated = True
            Return _salesOrderLine_ValidImport
        End Get
    End Property
    ''' <summary>
    ''' Reading this leaves SalesOrderLine_WebAuditTrail unbuilt if it was never read.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_WebAuditTrail_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_WebAuditTrail_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_WebAuditTrail As GALROREN.Common.DAL.Silos.SalesOrderLine_WebAuditTrail.API
        Get
            If _salesOrderLine_WebAuditTrail Is Nothing Then _salesOrderLine_WebAuditTrail = New GALROREN.Common.DAL.Silos.SalesOrderLine_WebAuditTrail.API(DBConnection.AppDbCredentials)
            _salesOrderLine_WebAuditTrail_IsInstantiated = True
            Return _salesOrderLine_WebAuditTrail
        End Get
    End Property
    ''' <summary>
    ''' Tracks only SalesOrderLineFile itself, not SalesOrderLineFile_Import.
    ''' </summary>
    Public ReadOnly Property SalesOrderLineFile_IsInstantiated As Boolean
        Get
            Return _salesOrderLineFile_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' SalesOrderLineFile and SalesOrderLineFile_Import each hold their own API object.
    ''' </summary>
    Public ReadOnly Property SalesOrderLineFile As GALROREN.Common.DAL.Silos.SalesOrderLineFile.API
        Get
            If _salesOrderLineFile Is Nothing Then _salesOrderLineFile = New GALROREN.Common.DAL.Silos.SalesOrderLineFile.API(DBConnection.AppDbCredentials)
            _salesOrderLineFile_IsInstantiated = True
            Return _salesOrderLineFile
        End Get
    End Property
    ''' <summary>
    ''' False until SalesOrderLineFile_Import is first read successfully.
    ''' </summary>
    Public ReadOnly Property SalesOrderLineFile_Import_IsInstantiated As Boolean
        Get
            Return _salesOrderLineFile_Import_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLineFile_Import As GALROREN.Common.DAL.Silos.SalesOrderLineFile_Import.API
        Get
            If _salesOrderLineFile_Import Is Nothing Then _salesOrderLineFile_Import = New GALROREN.Common.DAL.Silos.SalesOrderLineFile_Import.API(DBConnection.AppDbCredentials)
            _salesOrderLineFile_Import_IsInstantiated = True
            Return _salesOrderLineFile_Import
        End Get
    End Property
    ''' <summary>
    ''' Shows whether SalesOrderLineImport_Delete has been opened, without opening it.
    ''' </summary>
    Public ReadOnly Property SalesOrderLineImport_Delete_IsInstantiated As Boolean
        Get
            Return _salesOrderLineImport_Delete_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLineImport_Delete As GALROREN.Common.DAL.Silos.SalesOrderLineImport_Delete.API
        Get
            If _salesOrderLineImport_Delete Is Nothing Then _salesOrderLineImport_Delete = New GALROREN.Common.DAL.Silos.SalesOrderLineImport_Delete.API(DBConnection.AppDbCredentials)
            _salesOrderLineImport_Delete_IsInstantiated = True
            Return _salesOrderLineImport_Delete
        End Get
    End Property
    ''' <summary>
    ''' Separate from the SalesOrderLineImport_Delete flag, even though the names are close.
    ''' </summary>
    Public ReadOnly Property SalesOrderLineImport_DeleteInvalid_IsInstantiated As Boolean
        Get
            Return _salesOrderLineImport_DeleteInvalid_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLineImport_DeleteInvalid As GALROREN.Common.DAL.Silos.SalesOrderLineImport_DeleteInvalid.API
        Get
            If _salesOrderLineImport_DeleteInvalid Is Nothing Then _salesOrderLineImport_DeleteInvalid = New GALROREN.Common.DAL.Silos.SalesOrderLineImport_DeleteInvalid.API(DBConnection.AppDbCredentials)
            _salesOrderLineImport_DeleteInvalid_IsInstantiated = True
            Return _salesOrderLineImport_DeleteInvalid
        End Get
    End Property
    ''' <summary>
    ''' True from the first successful read of SalesOrderLineImport_Validate onward.
    ''' </summary>
    Public ReadOnly Property SalesOrderLineImport_Validate_IsInstantiated As Boolean
        Get
            Return _salesOrderLineImport_Validate_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLineImport_Validate As GALROREN.Common.DAL.Silos.SalesOrderLineImport_Validate.API
        Get
            If _salesOrderLineImport_Validate Is Nothing Then _salesOrderLineImport_Validate = New GALROREN.Common.DAL.Silos.SalesOrderLineImport_Validate.API(DBConnection.AppDbCredentials)
            _salesOrderLineImport_Validate_IsInstantiated = True
            Return _salesOrderLineImport_Validate
        End Get
    End Property
    ''' <summary>
    ''' Tracks the plain SalesOrderLoad API only, not the _Cancel, _List or _Search ones.
    ''' </summary>
    Public ReadOnly Property SalesOrderLoad_IsInstantiated As Boolean
        Get
            Return _salesOrderLoad_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' SalesOrderLoad and its _Cancel, _List and _Search variants are built independently, and each
    ''' uses the credentials current at its own first read.
    ''' </summary>
    Public ReadOnly Property SalesOrderLoad As GALROREN.Common.DAL.Silos.SalesOrderLoad.API
        Get
            If _salesOrderLoad Is Nothing Then _salesOrderLoad = New GALROREN.Common.DAL.Silos.SalesOrderLoad.API(DBConnection.AppDbCredentials)
            _salesOrderLoad_IsInstantiated = True
            Return _salesOrderLoad
        End Get
    End Property
    ''' <summary>
    ''' Checking this does not build SalesOrderLoad_Cancel.
    ''' </summary>
    Public ReadOnly Property SalesOrderLoad_Cancel_IsInstantiated As Boolean
        Get
            Return _salesOrderLoad_Cancel_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLoad_Cancel As GALROREN.Common.DAL.Silos.SalesOrderLoad_Cancel.API
        Get
            If _salesOrderLoad_Cancel Is Nothing Then _salesOrderLoad_Cancel = New GALROREN.Common.DAL.Silos.SalesOrderLoad_Cancel.API(DBConnection.AppDbCredentials)
            _salesOrderLoad_Cancel_IsInstantiated = True
            Return _salesOrderLoad_Cancel
        End Get
    End Property
    ''' <summary>
    ''' False until SalesOrderLoad_List has been read on this service instance.
    ''' </summary>
    Public ReadOnly Property SalesOrderLoad_List_IsInstantiated As Boolean
        Get
            Return _salesOrderLoad_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLoad_List As GALROREN.Common.DAL.Silos.SalesOrderLoad_List.API
        Get
            If _salesOrderLoad_List Is Nothing Then _salesOrderLoad_List = New GALROREN.Common.DAL.Silos.SalesOrderLoad_List.API(DBConnection.AppDbCredentials)
            _salesOrderLoad_List_IsInstantiated = True
            Return _salesOrderLoad_List
        End Get
    End Property
    ''' <summary>
    ''' Shows whether SalesOrderLoad_Search has been opened at least once.
    ''' </summary>
    Public ReadOnly Property SalesOrderLoad_Search_IsInstantiated As Boolean
        Get
            Return _salesOrderLoad_Search_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLoad_Search As GALROREN.Common.DAL.Silos.SalesOrderLoad_Search.API
        Get
            If _salesOrderLoad_Search Is Nothing Then _salesOrderLoad_Search = New GALROREN.Common.DAL.Silos.SalesOrderLoad_Search.API(DBConnection.AppDbCredentials)
            _salesOrderLoad_Search_IsInstantiated = True
            Return _salesOrderLoad_Search
        End Get
    End Property
    ''' <summary>
    ''' Stays False while SalesOrderLoadStatus is never read through this service.
    ''' </summary>
    Public ReadOnly Property SalesOrderLoadStatus_IsInstantiated As Boolean
        Get
            Return _salesOrderLoadStatus_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLoadStatus As GALROREN.Common.DAL.Silos.SalesOrderLoadStatus.API
        Get
            If _salesOrderLoadStatus Is Nothing Then _salesOrderLoadStatus = New GALROREN.Common.DAL.Silos.SalesOrderLoadStatus.API(DBConnection.AppDbCredentials)
            _salesOrderLoadStatus_IsInstantiated = True
            Return _salesOrderLoadStatus
        End Get
    End Property
    ''' <summary>
    ''' Checking this leaves SalesOrderMode_Overnight unbuilt.
    ''' </summary>
    Public ReadOnly Property SalesOrderMode_Overnight_IsInstantiated As Boolean
        Get
            Return _salesOrderMode_Overnight_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderMode_Overnight As GALROREN.Common.DAL.Silos.SalesOrderMode_Overnight.API
        Get
            If _salesOrderMode_Overnight Is Nothing Then _salesOrderMode_Overnight = New GALROREN.Common.DAL.Silos.SalesOrderMode_Overnight.API(DBConnection.AppDbCredentials)
            _salesOrderMode_Overnight_IsInstantiated = True
            Return _salesOrderMode_Overnight
        End Get
    End Property
    ''' <summary>
    ''' True only after SalesOrderMode_Update has been constructed without an exception.
    ''' </summary>
    Public ReadOnly Property SalesOrderMode_Update_IsInstantiated As Boolean
        Get
            Return _salesOrderMode_Update_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderMode_Update As GALROREN.Common.DAL.Silos.SalesOrderMode_Update.API
        Get
            If _salesOrderMode_Update Is Nothing Then _salesOrderMode_Update = New GALROREN.Common.DAL.Silos.SalesOrderMode_Update.API(DBConnection.AppDbCredentials)
            _salesOrderMode_Update_IsInstantiated = True
            Return _salesOrderMode_Update
        End Get
    End Property
    ''' <summary>
    ''' Shows whether SalesOrderStatus has been read, independent of SalesOrderLoadStatus.
    ''' </summary>
    Public ReadOnly Property SalesOrderStatus_IsInstantiated As Boolean
        Get
            Return _salesOrderStatus_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderStatus As GALROREN.Common.DAL.Silos.SalesOrderStatus.API
        Get
            If _salesOrderStatus Is Nothing Then _salesOrderStatus = New GALROREN.Common.DAL.Silos.SalesOrderStatus.API(DBConnection.AppDbCredentials)
            _salesOrderStatus_IsInstantiated = True
            Return _salesOrderStatus
        End Get
    End Property
    ''' <summary>
    ''' Tracks the plain SalesOrderTransferLine API only, not its suffixed variants.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLine_IsInstantiated As Boolean
        Get
            Return _salesOrderTransferLine_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Each SalesOrderTransferLine variant below is a separate API with its own field and flag.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLine As GALROREN.Common.DAL.Silos.SalesOrderTransferLine.API
        Get
            If _salesOrderTransferLine Is Nothing Then _salesOrderTransferLine = New GALROREN.Common.DAL.Silos.SalesOrderTransferLine.API(DBConnection.AppDbCredentials)
            _salesOrderTransferLine_IsInstantiated = True
            Return _salesOrderTransferLine
        End Get
    End Property
    ''' <summary>
    ''' False until SalesOrderTransferLine_Add is first read.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLine_Add_IsInstantiated As Boolean
        Get
            Return _salesOrderTransferLine_Add_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderTransferLine_Add As GALROREN.Common.DAL.Silos.SalesOrderTransferLine_Add.API
        Get
            If _salesOrderTransferLine_Add Is Nothing Then _salesOrderTransferLine_Add = New GALROREN.Common.DAL.Silos.SalesOrderTransferLine_Add.API(DBConnection.AppDbCredentials)
            _salesOrderTransferLine_Add_IsInstantiated = True
            Return _salesOrderTransferLine_Add
        End Get
    End Property
    ''' <summary>
    ''' Checking this does not build SalesOrderTransferLine_AddAllRepatriation.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLine_AddAllRepatriation_IsInstantiated As Boolean
        Get
            Return _salesOrderTransferLine_AddAllRepatriation_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderTransferLine_AddAllRepatriation As GALROREN.Common.DAL.Silos.SalesOrderTransferLine_AddAllRepatriation.API
        Get
            If _salesOrderTransferLine_AddAllRepatriation Is Nothing Then _salesOrderTransferLine_AddAllRepatriation = New GALROREN.Common.DAL.Silos.SalesOrderTransferLine_AddAllRepatriation.API(DBConnection.AppDbCredentials)
            _salesOrderTransferLine_AddAllRepatriation_IsInstantiated = True
            Return _salesOrderTransferLine_AddAllRepatriation
        End Get
    End Property
    ''' <summary>
    ''' Shows whether SalesOrderTransferLine_AddAllServiceContract has been opened on this instance.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLine_AddAllServiceContract_IsInstantiated As Boolean
        Get
            Return _salesOrderTransferLine_AddAllServiceContract_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderTransferLine_AddAllServiceContract As GALROREN.Common.DAL.Silos.SalesOrderTransferLine_AddAllServiceContract.API
        Get
            If _salesOrderTransferLine_AddAllServiceContract Is Nothing Then _salesOrderTransferLine_AddAllServiceContract = New GALROREN.Common.DAL.Silos.SalesOrderTransferLine_AddAllServiceContract.API(DBConnection.AppDbCredentials)
            _salesOrderTransferLine_AddAllServiceContract_IsInstantiated = True
            Return _salesOrderTransferLine_AddAllServiceContract
        End Get
    End Property
    ''' <summary>
    ''' True from the first successful read of SalesOrderTransferLine_Commit onward, and never
    ''' cleared here.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLine_Commit_IsInstantiated As Boolean
        Get
            Return _salesOrderTransferLine_Commit_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderTransferLine_Commit As GALROREN.Common.DAL.Silos.SalesOrderTransferLine_Commit.API
        Get
            If _salesOrderTransferLine_Commit Is Nothing Then _salesOrderTransferLine_Commit = New GALROREN.Common.DAL.Silos.SalesOrderTransferLine_Commit.API(DBConnection.AppDbCredentials)
            _salesOrderTransferLine_Commit_IsInstantiated = True
            Return _salesOrderTransferLine_Commit
        End Get
    End Property
    ''' <summary>
    ''' Separate from the SalesOrderTransferLineImport_Delete flag.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLine_Delete_IsInstantiated As Boolean
        Get
            Return _salesOrderTransferLine_Delete_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderTransferLine_Delete As GALROREN.Common.DAL.Silos.SalesOrderTransferLine_Delete.API
        Get
            If _salesOrderTransferLine_Delete Is Nothing Then _salesOrderTransferLine_Delete = New GALROREN.Common.DAL.Silos.SalesOrderTransferLine_Delete.API(DBConnection.AppDbCredentials)
            _salesOrderTransferLine_Delete_IsInstantiated = True
            Return _salesOrderTransferLine_Delete
        End Get
    End Property
    ''' <summary>
    ''' Reading this leaves SalesOrderTransferLine_InvalidImport unbuilt if it was never read.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLine_InvalidImport_IsInstantiated As Boolean
        Get
            Return _salesOrderTransferLine_InvalidImport_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderTransferLine_InvalidImport As GALROREN.Common.DAL.Silos.SalesOrderTransferLine_InvalidImport.API
        Get
            If _salesOrderTransferLine_InvalidImport Is Nothing Then _salesOrderTransferLine_InvalidImport = New GALROREN.Common.DAL.Silos.SalesOrderTransferLine_InvalidImport.API(DBConnection.AppDbCredentials)
            _salesOrderTransferLine_InvalidImport_IsInstantiated = True
            Return _salesOrderTransferLine_InvalidImport
        End Get
    End Property
    ''' <summary>
    ''' Shows whether SalesOrderTransferLine_List has been read at least once.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLine_List_IsInstantiated As Boolean
        Get
            Return _salesOrderTransferLine_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderTransferLine_List As GALROREN.Common.DAL.Silos.SalesOrderTransferLine_List.API
        Get
            If _salesOrderTransferLine_List Is Nothing Then _salesOrderTransferLine_List = New GALROREN.Common.DAL.Silos.SalesOrderTransferLine_List.API(DBConnection.AppDbCredentials)
            _salesOrderTransferLine_List_IsInstantiated = True
            Return _salesOrderTransferLine_List
        End Get
    End Property
    ''' <summary>
    ''' Tracked separately from SalesOrderLine_ServiceContractID.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLine_ServiceContractID_IsInstantiated As Boolean
        Get
            Return _salesOrderTransferLine_ServiceContractID_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderTransferLine_ServiceContractID As GALROREN.Common.DAL.Silos.SalesOrderTransferLine_ServiceContractID.API
        Get
            If _salesOrderTransferLine_ServiceContractID Is Nothing Then _salesOrderTransferLine_ServiceContractID = New GALROREN.Common.DAL.Silos.SalesOrderTransferLine_ServiceContractID.API(DBConnection.AppDbCredentials)
            _salesOrderTransferLine_ServiceContractID_IsInstantiated = True
            Return _salesOrderTransferLine_ServiceContractID
        End Get
    End Property
    ''' <summary>
    ''' Tracked separately from SalesOrderLine_ValidImport, even though the names are alike.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLine_ValidImport_IsInstantiated As Boolean
        Get
            Return _salesOrderTransferLine_ValidImport_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderTransferLine_ValidImport As GALROREN.Common.DAL.Silos.SalesOrderTransferLine_ValidImport.API
        Get
            If _salesOrderTransferLine_ValidImport Is Nothing Then _salesOrderTransferLine_ValidImport = New GALROREN.Common.DAL.Silos.SalesOrderTransferLine_ValidImport.API(DBConnection.AppDbCredentials)
            _salesOrderTransferLine_ValidImport_IsInstantiated = True
            Return _salesOrderTransferLine_ValidImport
        End Get
    End Property
    ''' <summary>
    ''' False until SalesOrderTransferLineImport_Delete is first read.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLineImport_Delete_IsInstantiated As Boolean
        Get
            Return _salesOrderTransferLineImport_Delete_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderTransferLineImport_Delete As GALROREN.Common.DAL.Silos.SalesOrderTransferLineImport_Delete.API
        Get
            If _salesOrderTransferLineImport_Delete Is Nothing Then _salesOrderTransferLineImport_Delete = New GALROREN.Common.DAL.Silos.SalesOrderTransferLineImport_Delete.API(DBConnection.AppDbCredentials)
            _salesOrderTransferLineImport_Delete_IsInstantiated = True
            Return _salesOrderTransferLineImport_Delete
        End Get
    End Property
    ''' <summary>
    ''' Checking this does not build SalesOrderTransferLineImport_DeleteInvalid.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLineImport_DeleteInvalid_IsInstantiated As Boolean
        Get
            Return _salesOrderTransferLineImport_DeleteInvalid_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderTransferLineImport_DeleteInvalid As GALROREN.Common.DAL.Silos.SalesOrderTransferLineImport_DeleteInvalid.API
        Get
            If _salesOrderTransferLineImport_DeleteInvalid Is Nothing Then _salesOrderTransferLineImport_DeleteInvalid = New GALROREN.Common.DAL.Silos.SalesOrderTransferLineImport_DeleteInvalid.API(DBConnection.AppDbCredentials)
            _salesOrderTransferLineImport_DeleteInvalid_IsInstantiated = True
            Return _salesOrderTransferLineImport_DeleteInvalid
        End Get
    End Property
End Class
