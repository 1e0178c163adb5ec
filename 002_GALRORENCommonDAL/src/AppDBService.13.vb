Imports GALROREN.Common.Domain.Utility
Imports GALROREN.Common.Domain.Entities
Imports GALROREN.Common.Domain.Enums
Imports GALROREN.Common.Interface
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Domain.Wrapper
Imports GALROREN.Common.Domain.Interface
Imports GALROREN.Common.Domain.Services
Imports System.Web

Partial Public Class AppDBService

#Region " Silo Classes "

    ''' <summary>
    ''' Lazy accessor for the DispatchOrder_StockCageValidate API. Every read returns the same
    ''' instance for the lifetime of this AppDBService, so any state that object holds is shared
    ''' by all callers of this service object.
    ''' </summary>
    Public ReadOnly Property DispatchOrder_StockCageValidate() As DispatchOrder_StockCageValidate.API
        Get
            ' The constructor runs only on a read that finds the field Nothing. Later reads
            ' skip it and reuse the cached object.
            If _dispatchOrder_StockCageValidate Is Nothing Then
                ' DBConnection.AppDbCredentials is read here once, at creation. A credential
                ' value that changes after the first read does not reach the cached instance.
                _dispatchOrder_StockCageValidate = New DispatchOrder_StockCageValidate.API(DBConnection.AppDbCredentials)
            End If

            ' The flag is set on every read, and only after creation has succeeded. If the
            ' constructor throws, the flag stays False and the field stays Nothing, so the
            ' next read tries creation again.
            _dispatchOrder_StockCageValidate_IsInstantiated = True
            Return _dispatchOrder_StockCageValidate
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag never creates the API object. It can be checked without opening an
    ''' access point as a side effect.
    ''' </summary>
    Public ReadOnly Property DispatchOrder_ValidImport_IsInstantiated() As Boolean
        Get
            Return _dispatchOrder_ValidImport_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as the accessors above. The flag assignment comes after the Nothing
    ''' check, so a read that fails in the constructor leaves both the field and the flag unset.
    ''' </summary>
    Public ReadOnly Property DispatchOrder_ValidImport() As DispatchOrder_ValidImport.API
        Get
            ' Only the first read takes this branch. An instance created earlier is never
            ' replaced, even if the credentials have changed since.
            If _dispatchOrder_ValidImport Is Nothing Then
                _dispatchOrder_ValidImport = New DispatchOrder_ValidImport.API(DBConnection.AppDbCredentials)
            End If
            ' Within this file the flag is True exactly when the field holds an instance,
            ' because both are written only here and in this order.
            _dispatchOrder_ValidImport_IsInstantiated = True
            Return _dispatchOrder_ValidImport
        End Get
    End Property

    Public ReadOnly Property DispatchOrderAssetType_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderAssetType_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Returns one shared DispatchOrderAssetType.API per service object. The credentials come
    ''' from DBConnection at first read only.
    ''' </summary>
    Public ReadOnly Property DispatchOrderAssetType() As DispatchOrderAssetType.API
        Get
            If _dispatchOrderAssetType Is Nothing Then
                _dispatchOrderAssetType = New DispatchOrderAssetType.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderAssetType_IsInstantiated = True
            Return _dispatchOrderAssetType
        End Get
    End Property

    Public ReadOnly Property DispatchOrderAssetType_List_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderAssetType_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Separate from DispatchOrderAssetType, with its own instance and flag. Reading one never
    ''' creates or flags the other.
    ''' </summary>
    Public ReadOnly Property DispatchOrderAssetType_List() As DispatchOrderAssetType_List.API
        Get
            If _dispatchOrderAssetType_List Is Nothing Then
                _dispatchOrderAssetType_List = New DispatchOrderAssetType_List.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderAssetType_List_IsInstantiated = True
            Return _dispatchOrderAssetType_List
        End Get
    End Property

    Public ReadOnly Property DispatchOrderFile_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderFile_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The first read creates the DispatchOrderFile API from the current AppDbCredentials.
    ''' Every later read returns that same object and sets the flag again, which has no further
    ''' effect.
    ''' </summary>
    Public ReadOnly Property DispatchOrderFile() As DispatchOrderFile.API
        Get
            If _dispatchOrderFile Is Nothing Then
                _dispatchOrderFile = New DispatchOrderFile.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderFile_IsInstantiated = True
            Return _dispatchOrderFile
        End Get
    End Property

    Public ReadOnly Property DispatchOrderImport_Commit_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderImport_Commit_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy, cached accessor. Whether this instance exists says nothing about the Delete,
    ''' DeleteInvalid or Validate accessors, which are created independently.
    ''' </summary>
    Public ReadOnly Property DispatchOrderImport_Commit() As DispatchOrderImport_Commit.API
        Get
            If _dispatchOrderImport_Commit Is Nothing Then
                _dispatchOrderImport_Commit = New DispatchOrderImport_Commit.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderImport_Commit_IsInstantiated = True
            Return _dispatchOrderImport_Commit
        End Get
    End Property

    Public ReadOnly Property DispatchOrderImport_Delete_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderImport_Delete_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily creates DispatchOrderImport_Delete.API once per service object. If creation
    ''' throws, no flag is set and a later read retries.
    ''' </summary>
    Public ReadOnly Property DispatchOrderImport_Delete() As DispatchOrderImport_Delete.API
        Get
            If _dispatchOrderImport_Delete Is Nothing Then
                _dispatchOrderImport_Delete = New DispatchOrderImport_Delete.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderImport_Delete_IsInstantiated = True
            Return _dispatchOrderImport_Delete
        End Get
    End Property

    Public ReadOnly Property DispatchOrderImport_DeleteInvalid_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderImport_DeleteInvalid_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern. It is independent of DispatchOrderImport_Delete, so reading one
    ''' leaves the other's field Nothing and its flag False.
    ''' </summary>
    Public ReadOnly Property DispatchOrderImport_DeleteInvalid() As DispatchOrderImport_DeleteInvalid.API
        Get
            If _dispatchOrderImport_DeleteInvalid Is Nothing Then
                _dispatchOrderImport_DeleteInvalid = New DispatchOrderImport_DeleteInvalid.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderImport_DeleteInvalid_IsInstantiated = True
            Return _dispatchOrderImport_DeleteInvalid
        End Get
    End Property

    Public ReadOnly Property DispatchOrderImport_Validate_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderImport_Validate_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor for DispatchOrderImport_Validate. The shown code imposes no order among
    ''' the Validate, Commit and Delete accessors; any of them can be read first.
    ''' </summary>
    Public ReadOnly Property DispatchOrderImport_Validate() As DispatchOrderImport_Validate.API
        Get
            If _dispatchOrderImport_Validate Is Nothing Then
                _dispatchOrderImport_Validate = New DispatchOrderImport_Validate.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderImport_Validate_IsInstantiated = True
            Return _dispatchOrderImport_Validate
        End Get
    End Property

    Public ReadOnly Property DispatchOrderPriority_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderPriority_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lookup-style accessor created on first read. After that the object and the credentials
    ''' captured at creation are reused.
    ''' </summary>
    Public ReadOnly Property DispatchOrderPriority() As DispatchOrderPriority.API
        Get
            If _dispatchOrderPriority Is Nothing Then
                _dispatchOrderPriority = New DispatchOrderPriority.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderPriority_IsInstantiated = True
            Return _dispatchOrderPriority
        End Get
    End Property

    Public ReadOnly Property DispatchOrderStatus_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderStatus_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' DispatchOrderStatus.API is created once per service object.
    ''' DispatchOrderStatus_IsInstantiated turns True on first successful read and stays True.
    ''' </summary>
    Public ReadOnly Property DispatchOrderStatus() As DispatchOrderStatus.API
        Get
            If _dispatchOrderStatus Is Nothing Then
                _dispatchOrderStatus = New DispatchOrderStatus.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderStatus_IsInstantiated = True
            Return _dispatchOrderStatus
        End Get
    End Property

    Public ReadOnly Property DispatchOrderStockLocation_LayerList_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderStockLocation_LayerList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor for DispatchOrderStockLocation_LayerList. Each stock location accessor
    ''' owns a separate instance and flag.
    ''' </summary>
    Public ReadOnly Property DispatchOrderStockLocation_LayerList() As DispatchOrderStockLocation_LayerList.API
        Get
            If _dispatchOrderStockLocation_LayerList Is Nothing Then
                _dispatchOrderStockLocation_LayerList = New DispatchOrderStockLocation_LayerList.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderStockLocation_LayerList_IsInstantiated = True
            Return _dispatchOrderStockLocation_LayerList
        End Get
    End Property

    Public ReadOnly Property DispatchOrderStockLocation_List_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderStockLocation_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern. A read here does not create the LayerList, StockCageList or
    ''' StockCageFullList objects.
    ''' </summary>
    Public ReadOnly Property DispatchOrderStockLocation_List() As DispatchOrderStockLocation_List.API
        Get
            If _dispatchOrderStockLocation_List Is Nothing Then
                _dispatchOrderStockLocation_List = New DispatchOrderStockLocation_List.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderStockLocation_List_IsInstantiated = True
            Return _dispatchOrderStockLocation_List
        End Get
    End Property

    Public ReadOnly Property DispatchOrderStockLocation_StockCageFullList_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderStockLocation_StockCageFullList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' StockCageFullList and StockCageList are separate accessors with separate flags. Reading
    ''' one leaves the other Nothing and False.
    ''' </summary>
    Public ReadOnly Property DispatchOrderStockLocation_StockCageFullList() As DispatchOrderStockLocation_StockCageFullList.API
        Get
            If _dispatchOrderStockLocation_StockCageFullList Is Nothing Then
                _dispatchOrderStockLocation_StockCageFullList = New DispatchOrderStockLocation_StockCageFullList.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderStockLocation_StockCageFullList_IsInstantiated = True
            Return _dispatchOrderStockLocation_StockCageFullList
        End Get
    End Property

    Public ReadOnly Property DispatchOrderStockLocation_StockCageList_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderStockLocation_StockCageList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily created on first read from AppDbCredentials, then returned unchanged on every
    ''' later read.
    ''' </summary>
    Public ReadOnly Property DispatchOrderStockLocation_StockCageList() As DispatchOrderStockLocation_StockCageList.API
        Get
            If _dispatchOrderStockLocation_StockCageList Is Nothing Then
                _dispatchOrderStockLocation_StockCageList = New DispatchOrderStockLocation_StockCageList.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderStockLocation_StockCageList_IsInstantiated = True
            Return _dispatchOrderStockLocation_StockCageList
        End Get
    End Property

    Public ReadOnly Property DispatchOrderType_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderType_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor for DispatchOrderType. The flag is set only after the field is known to
    ''' hold an instance.
    ''' </summary>
    Public ReadOnly Property DispatchOrderType() As DispatchOrderType.API
        Get
            If _dispatchOrderType Is Nothing Then
                _dispatchOrderType = New DispatchOrderType.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderType_IsInstantiated = True
            Return _dispatchOrderType
        End Get
    End Property

    Public ReadOnly Property DropAllFunctions_IsInstantiated() As Boolean
        Get
            Return _dropAllFunctions_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as the other accessors. No instance exists, and
    ''' DropAllFunctions_IsInstantiated stays False, until this getter is read.
    ''' </summary>
    Public ReadOnly Property DropAllFunctions() As DropAllFunctions.API
        Get
            If _dropAllFunctions Is Nothing Then
                _dropAllFunctions = New DropAllFunctions.API(DBConnection.AppDbCredentials)
            End If
            _dropAllFunctions_IsInstantiated = True
            Return _dropAllFunctions
        End Get
    End Property

    Public ReadOnly Property ErrorLog_IsInstantiated() As Boolean
        Get
            Return _errorLog_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' One ErrorLog.API per service object, built from the credentials present at first read.
    ''' </summary>
    Public ReadOnly Property ErrorLog() As ErrorLog.API
        Get
            If _errorLog Is Nothing Then
                _errorLog = New ErrorLog.API(DBConnection.AppDbCredentials)
            End If
            _errorLog_IsInstantiated = True
            Return _errorLog
        End Get
    End Property

    Public ReadOnly Property ErrorLog_Overnight_IsInstantiated() As Boolean
        Get
            Return _errorLog_Overnight_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The overnight variant has its own instance. Reading ErrorLog does not create it, and
    ''' reading it does not create ErrorLog.
    ''' </summary>
    Public ReadOnly Property ErrorLog_Overnight() As ErrorLog_Overnight.API
        Get
            If _errorLog_Overnight Is Nothing Then
                _errorLog_Overnight = New ErrorLog_Overnight.API(DBConnection.AppDbCredentials)
            End If
            _errorLog_Overnight_IsInstantiated = True
            Return _errorLog_Overnight
        End Get
    End Property

    Public ReadOnly Property ErrorLog_Retry_IsInstantiated() As Boolean
        Get
            Return _errorLog_Retry_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor for ErrorLog_Retry. A constructor failure leaves the flag False and the
    ''' field Nothing, so the next read retries creation.
    ''' </summary>
    Public ReadOnly Property ErrorLog_Retry() As ErrorLog_Retry.API
        Get
            If _errorLog_Retry Is Nothing Then
                _errorLog_Retry = New ErrorLog_Retry.API(DBConnection.AppDbCredentials)
            End If
            _errorLog_Retry_IsInstantiated = True
            Return _errorLog_Retry
        End Get
    End Property

    Public ReadOnly Property ErrorLog_SQLTimeoutAlertText_IsInstantiated() As Boolean
        Get
            Return _errorLog_SQLTimeoutAlertText_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created on first read and reused afterwards. The credentials are taken once, at
    ''' creation.
    ''' </summary>
    Public ReadOnly Property ErrorLog_SQLTimeoutAlertText() As ErrorLog_SQLTimeoutAlertText.API
        Get
            If _errorLog_SQLTimeoutAlertText Is Nothing Then
                _errorLog_SQLTimeoutAlertText = New ErrorLog_SQLTimeoutAlertText.API(DBConnection.AppDbCredentials)
            End If
            _errorLog_SQLTimeoutAlertText_IsInstantiated = True
            Return _errorLog_SQLTimeoutAlertText
        End Get
    End Property

    Public ReadOnly Property ErrorLog_SQLTimeoutList_IsInstantiated() As Boolean
        Get
            Return _errorLog_SQLTimeoutList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern, independent of ErrorLog_SQLTimeoutAlertText. The two flags can
    ''' differ.
    ''' </summary>
    Public ReadOnly Property ErrorLog_SQLTimeoutList() As ErrorLog_SQLTimeoutList.API
        Get
            If _errorLog_SQLTimeoutList Is Nothing Then
                _errorLog_SQLTimeoutList = New ErrorLog_SQLTimeoutList.API(DBConnection.AppDbCredentials)
            End If
            _errorLog_SQLTimeoutList_IsInstantiated = True
            Return _errorLog_SQLTimeoutList
        End Get
    End Property

    Public ReadOnly Property ErrorLog_Summary_IsInstantiated() As Boolean
        Get
            Return _errorLog_Summary_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor for ErrorLog_Summary. Within this file its flag is True exactly when the
    ''' field holds an instance.
    ''' </summary>
    Public ReadOnly Property ErrorLog_Summary() As ErrorLog_Summary.API
        Get
            If _errorLog_Summary Is Nothing Then
                _errorLog_Summary = New ErrorLog_Summary.API(DBConnection.AppDbCredentials)
            End If
            _errorLog_Summary_IsInstantiated = True
            Return _errorLog_Summary
        End Get
    End Property

    Public ReadOnly Property ErrorType_IsInstantiated() As Boolean
        Get
            Return _errorType_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' ErrorType.API is created once per service object and shared by every caller of this
    ''' property.
    ''' </summary>
    Public ReadOnly Property ErrorType() As ErrorType.API
        Get
            If _errorType Is Nothing Then
                _errorType = New ErrorType.API(DBConnection.AppDbCredentials)
            End If
            _errorType_IsInstantiated = True
            Return _errorType
        End Get
    End Property

    Public ReadOnly Property EventLog_IsInstantiated() As Boolean
        Get
            Return _eventLog_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Backing pair for EventLog. The EventLog_* accessors below each keep their own field and
    ''' flag.
    ''' </summary>
    Public ReadOnly Property EventLog() As EventLog.API
        Get
            If _eventLog Is Nothing Then
                _eventLog = New EventLog.API(DBConnection.AppDbCredentials)
            End If
            _eventLog_IsInstantiated = True
            Return _eventLog
        End Get
    End Property

    Public ReadOnly Property EventLog_AutoComplete_IsInstantiated() As Boolean
        Get
            Return _eventLog_AutoComplete_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy accessor. Reading EventLog_AutoComplete does not create or flag EventLog_Complete,
    ''' and the reverse also holds.
    ''' </summary>
    Public ReadOnly Property EventLog_AutoComplete() As EventLog_AutoComplete.API
        Get
            If _eventLog_AutoComplete Is Nothing Then
                _eventLog_AutoComplete = New EventLog_AutoComplete.API(DBConnection.AppDbCredentials)
            End If
            _eventLog_AutoComplete_IsInstantiated = True
            Return _eventLog_AutoComplete
        End Get
    End Property

    Public ReadOnly Property EventLog_Complete_IsInstantiated() As Boolean
        Get
            Return _eventLog_Complete_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor for EventLog_Complete. It is created from AppDbCredentials on first read
    ''' only.
    ''' </summary>
    Public ReadOnly Property EventLog_Complete() As EventLog_Complete.API
        Get
            If _eventLog_Complete Is Nothing Then
                _eventLog_Complete = New EventLog_Complete.API(DBConnection.AppDbCredentials)
            End If
            _eventLog_Complete_IsInstantiated = True
            Return _eventLog_Complete
        End Get
    End Property

    Public ReadOnly Property EventLog_DeploymentList_IsInstantiated() As Boolean
        Get
            Return _eventLog_DeploymentList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern. EventLog_DeploymentList_IsInstantiated records whether this getter
    ''' has ever returned an instance.
    ''' </summary>
    Public ReadOnly Property EventLog_DeploymentList() As EventLog_DeploymentList.API
        Get
            If _eventLog_DeploymentList Is Nothing Then
                _eventLog_DeploymentList = New EventLog_DeploymentList.API(DBConnection.AppDbCredentials)
            End If
            _eventLog_DeploymentList_IsInstantiated = True
            Return _eventLog_DeploymentList
        End Get
    End Property

    Public ReadOnly Property EventLog_InProgressList_IsInstantiated() As Boolean
        Get
            Return _eventLog_InProgressList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' One shared EventLog_InProgressList.API per service object. Later credential changes do
    ''' not reach it.
    ''' </summary>
    Public ReadOnly Property EventLog_InProgressList() As EventLog_InProgressList.API
        Get
            If _eventLog_InProgressList Is Nothing Then
                _eventLog_InProgressList = New EventLog_InProgressList.API(DBConnection.AppDbCredentials)
            End If
            _eventLog_InProgressList_IsInstantiated = True
            Return _eventLog_InProgressList
        End Get
    End Property

    Public ReadOnly Property EventLog_List_IsInstantiated() As Boolean
        Get
            Return _eventLog_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor for EventLog_List, independent of EventLog itself.
    ''' </summary>
    Public ReadOnly Property EventLog_List() As EventLog_List.API
        Get
            If _eventLog_List Is Nothing Then
                _eventLog_List = New EventLog_List.API(DBConnection.AppDbCredentials)
            End If
            _eventLog_List_IsInstantiated = True
            Return _eventLog_List
        End Get
    End Property

    Public ReadOnly Property EventLog_Notes_IsInstantiated() As Boolean
        Get
            Return _eventLog_Notes_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created on first read. The flag is set on every read but only matters on the first.
    ''' </summary>
    Public ReadOnly Property EventLog_Notes() As EventLog_Notes.API
        Get
            If _eventLog_Notes Is Nothing Then
                _eventLog_Notes = New EventLog_Notes.API(DBConnection.AppDbCredentials)
            End If
            _eventLog_Notes_IsInstantiated = True
            Return _eventLog_Notes
        End Get
    End Property

    Public ReadOnly Property EventLog_Overnight_IsInstantiated() As Boolean
        Get
            Return _eventLog_Overnight_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The overnight event log accessor has its own instance, separate from ErrorLog_Overnight.
    ''' </summary>
    Public ReadOnly Property EventLog_Overnight() As EventLog_Overnight.API
        Get
            If _eventLog_Overnight Is Nothing Then
                _eventLog_Overnight = New EventLog_Overnight.API(DBConnection.AppDbCredentials)
            End If
            _eventLog_Overnight_IsInstantiated = True
            Return _eventLog_Overnight
        End Get
    End Property

    Public ReadOnly Property EventStatus_IsInstantiated() As Boolean
        Get
            Return _eventStatus_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy lookup accessor for EventStatus, with the same create-once, flag-after rules.
    ''' </summary>
    Public ReadOnly Property EventStatus() As EventStatus.API
        Get
            If _eventStatus Is Nothing Then
                _eventStatus = New EventStatus.API(DBConnection.AppDbCredentials)
            End If
            _eventStatus_IsInstantiated = True
            Return _eventStatus
        End Get
    End Property

    Public ReadOnly Property FailureCategory_IsInstantiated() As Boolean
        Get
            Return _failureCategory_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Backing pair for FailureCategory. ByServiceItem and List are created separately below.
    ''' </summary>
    Public ReadOnly Property FailureCategory() As FailureCategory.API
        Get
            If _failureCategory Is Nothing Then
                _failureCategory = New FailureCategory.API(DBConnection.AppDbCredentials)
            End If
            _failureCategory_IsInstantiated = True
            Return _failureCategory
        End Get
    End Property

    Public ReadOnly Property FailureCategory_ByServiceItem_IsInstantiated() As Boolean
        Get
            Return _failureCategory_ByServiceItem_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor. A read here does not create FailureCategory or FailureCategory_List.
    ''' </summary>
    Public ReadOnly Property FailureCategory_ByServiceItem() As FailureCategory_ByServiceItem.API
        Get
            If _failureCategory_ByServiceItem Is Nothing Then
                _failureCategory_ByServiceItem = New FailureCategory_ByServiceItem.API(DBConnection.AppDbCredentials)
            End If
            _failureCategory_ByServiceItem_IsInstantiated = True
            Return _failureCategory_ByServiceItem
        End Get
    End Property

    Public ReadOnly Property FailureCategory_List_IsInstantiated() As Boolean
        Get
            Return _failureCategory_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern. Its flag changes only when this getter is read.
    ''' </summary>
    Public ReadOnly Property FailureCategory_List() As FailureCategory_List.API
        Get
            If _failureCategory_List Is Nothing Then
                _failureCategory_List = New FailureCategory_List.API(DBConnection.AppDbCredentials)
            End If
            _failureCategory_List_IsInstantiated = True
            Return _failureCategory_List
        End Get
    End Property

    Public ReadOnly Property FailureType_IsInstantiated() As Boolean
        Get
            Return _failureType_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' FailureType.API is created once from the credentials present at first read.
    ''' </summary>
    Public ReadOnly Property FailureType() As FailureType.API
        Get
            If _failureType Is Nothing Then
                _failureType = New FailureType.API(DBConnection.AppDbCredentials)
            End If
            _failureType_IsInstantiated = True
            Return _failureType
        End Get
    End Property

    Public ReadOnly Property FileRef_IsInstantiated() As Boolean
        Get
            Return _fileRef_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor for FileRef. FileRef_FileStorageList and FileRef_OrphanList have their
    ''' own instances.
    ''' </summary>
    Public ReadOnly Property FileRef() As FileRef.API
        Get
            If _fileRef Is Nothing Then
                _fileRef = New FileRef.API(DBConnection.AppDbCredentials)
            End If
            _fileRef_IsInstantiated = True
            Return _fileRef
        End Get
    End Property

    Public ReadOnly Property FileRef_FileStorageList_IsInstantiated() As Boolean
        Get
            Return _fileRef_FileStorageList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy accessor. If creation throws, the flag stays False and the next read retries.
    ''' </summary>
    Public ReadOnly Property FileRef_FileStorageList() As FileRef_FileStorageList.API
        Get
            If _fileRef_FileStorageList Is Nothing Then
                _fileRef_FileStorageList = New FileRef_FileStorageList.API(DBConnection.AppDbCredentials)
            End If
            _fileRef_FileStorageList_IsInstantiated = True
            Return _fileRef_FileStorageList
        End Get
    End Property

    Public ReadOnly Property FileRef_OrphanList_IsInstantiated() As Boolean
        Get
            Return _fileRef_OrphanList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern. It is independent of the other FileRef accessors.
    ''' </summary>
    Public ReadOnly Property FileRef_OrphanList() As FileRef_OrphanList.API
        Get
            If _fileRef_OrphanList Is Nothing Then
                _fileRef_OrphanList = New FileRef_OrphanList.API(DBConnection.AppDbCredentials)
            End If
            _fileRef_OrphanList_IsInstantiated = True
            Return _fileRef_OrphanList
        End Get
    End Property

    Public ReadOnly Property ForeignAsset_ConsignmentRecipientList_IsInstantiated() As Boolean
        Get
            Return _foreignAsset_ConsignmentRecipientList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor for ForeignAsset_ConsignmentRecipientList. The originator variant below
    ''' is created separately.
    ''' </summary>
    Public ReadOnly Property ForeignAsset_ConsignmentRecipientList() As ForeignAsset_ConsignmentRecipientList.API
        Get
            If _foreignAsset_ConsignmentRecipientList Is Nothing Then
                _foreignAsset_ConsignmentRecipientList = New ForeignAsset_ConsignmentRecipientList.API(DBConnection.AppDbCredentials)
            End If
            _foreignAsset_ConsignmentRecipientList_IsInstantiated = True
            Return _foreignAsset_ConsignmentRecipientList
        End Get
    End Property

    Public ReadOnly Property ForeignAsset_OriginatorRecipientList_IsInstantiated() As Boolean
        Get
            Return _foreignAsset_OriginatorRecipientList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' One shared instance per service object, built on first read.
    ''' </summary>
    Public ReadOnly Property ForeignAsset_OriginatorRecipientList() As ForeignAsset_OriginatorRecipientList.API
        Get
            If _foreignAsset_OriginatorRecipientList Is Nothing Then
                _foreignAsset_OriginatorRecipientList = New ForeignAsset_OriginatorRecipientList.API(DBConnection.AppDbCredentials)
            End If
            _foreignAsset_OriginatorRecipientList_IsInstantiated = True
            Return _foreignAsset_OriginatorRecipientList
        End Get
    End Property

    Public ReadOnly Property ForeignAssetAction_Commit_IsInstantiated() As Boolean
        Get
            Return _foreignAssetAction_Commit_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Backing pair for ForeignAssetAction_Commit. Each ForeignAssetAction accessor keeps its
    ''' own field and flag, so a commit read does not imply that any import accessor was read.
    ''' </summary>
    Public ReadOnly Property ForeignAssetAction_Commit() As ForeignAssetAction_Commit.API
        Get
            If _foreignAssetAction_Commit Is Nothing Then
                _foreignAssetAction_Commit = New ForeignAssetAction_Commit.API(DBConnection.AppDbCredentials)
            End If
            _foreignAssetAction_Commit_IsInstantiated = True
            Return _foreignAssetAction_Commit
        End Get
    End Property

    Public ReadOnly Property ForeignAssetAction_InvalidImport_IsInstantiated() As Boolean
        Get
            Return _foreignAssetAction_InvalidImport_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy accessor for the invalid-import API. It is separate from
    ''' ForeignAssetAction_ValidImport.
    ''' </summary>
    Public ReadOnly Property ForeignAssetAction_InvalidImport() As ForeignAssetAction_InvalidImport.API
        Get
            If _foreignAssetAction_InvalidImport Is Nothing Then
                _foreignAssetAction_InvalidImport = New ForeignAssetAction_InvalidImport.API(DBConnection.AppDbCredentials)
            End If
            _foreignAssetAction_InvalidImport_IsInstantiated = True
            Return _foreignAssetAction_InvalidImport
        End Get
    End Property

    Public ReadOnly Property ForeignAssetAction_ValidImport_IsInstantiated() As Boolean
        Get
            Return _foreignAssetAction_ValidImport_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor. Reading it leaves ForeignAssetAction_InvalidImport unset.
    ''' </summary>
    Public ReadOnly Property ForeignAssetAction_ValidImport() As ForeignAssetAction_ValidImport.API
        Get
            If _foreignAssetAction_ValidImport Is Nothing Then
                _foreignAssetAction_ValidImport = New ForeignAssetAction_ValidImport.API(DBConnection.AppDbCredentials)
            End If
            _foreignAssetAction_ValidImport_IsInstantiated = True
            Return _foreignAssetAction_ValidImport
        End Get
    End Property

    Public ReadOnly Property ForeignAssetActionImport_Delete_IsInstantiated() As Boolean
        Get
            Return _foreignAssetActionImport_Delete_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern. The shown code imposes no ordering among the ForeignAssetActionImport
    ''' accessors.
    ''' </summary>
    Public ReadOnly Property ForeignAssetActionImport_Delete() As ForeignAssetActionImport_Delete.API
        Get
            If _foreignAssetActionImport_Delete Is Nothing Then
                _foreignAssetActionImport_Delete = New ForeignAssetActionImport_Delete.API(DBConnection.AppDbCredentials)
            End If
            _foreignAssetActionImport_Delete_IsInstantiated = True
            Return _foreignAssetActionImport_Delete
        End Get
    End Property

    Public ReadOnly Property ForeignAssetActionImport_DeleteInvalid_IsInstantiated() As Boolean
        Get
            Return _foreignAssetActionImport_DeleteInvalid_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created on first read from AppDbCredentials and reused afterwards.
    ''' </summary>
    Public ReadOnly Property ForeignAssetActionImport_DeleteInvalid() As ForeignAssetActionImport_DeleteInvalid.API
        Get
            If _foreignAssetActionImport_DeleteInvalid Is Nothing Then
                _foreignAssetActionImport_DeleteInvalid = New ForeignAssetActionImport_DeleteInvalid.API(DBConnection.AppDbCredentials)
            End If
            _foreignAssetActionImport_DeleteInvalid_IsInstantiated = True
            Return _foreignAssetActionImport_DeleteInvalid
        End Get
    End Property

    Public ReadOnly Property ForeignAssetActionImport_Validate_IsInstantiated() As Boolean
        Get
            Return _foreignAssetActionImport_Validate_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor for ForeignAssetActionImport_Validate. Its flag is True only after a
    ''' successful read.
    ''' </summary>
    Public ReadOnly Property ForeignAssetActionImport_Validate() As ForeignAssetActionImport_Validate.API
        Get
            If _foreignAssetActionImport_Validate Is Nothing Then
                _foreignAssetActionImport_Validate = New ForeignAssetActionImport_Validate.API(DBConnection.AppDbCredentials)
            End If
            _foreignAssetActionImport_Validate_IsInstantiated = True
            Return _foreignAssetActionImport_Validate
        End Get
    End Property

    Public ReadOnly Property ForeignAssetDecision_IsInstantiated() As Boolean
        Get
            Return _foreignAssetDecision_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' ForeignAssetDecision.API is created once per service object.
    ''' </summary>
    Public ReadOnly Property ForeignAssetDecision() As ForeignAssetDecision.API
        Get
            If _foreignAssetDecision Is Nothing Then
                _foreignAssetDecision = New ForeignAssetDecision.API(DBConnection.AppDbCredentials)
            End If
            _foreignAssetDecision_IsInstantiated = True
            Return _foreignAssetDecision
        End Get
    End Property

    Public ReadOnly Property ForeignAssetStatus_IsInstantiated() As Boolean
        Get
            Return _foreignAssetStatus_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy accessor for ForeignAssetStatus with the same create-once rule.
    ''' </summary>
    Public ReadOnly Property ForeignAssetStatus() As ForeignAssetStatus.API
        Get
            If _foreignAssetStatus Is Nothing Then
                _foreignAssetStatus = New ForeignAssetStatus.API(DBConnection.AppDbCredentials)
            End If
            _foreignAssetStatus_IsInstantiated = True
            Return _foreignAssetStatus
        End Get
    End Property

    Public ReadOnly Property Haulier_IsInstantiated() As Boolean
        Get
            Return _haulier_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Backing pair for Haulier. The ByDispatchLoadTypeID and BySalesOrderLoadTypeID accessors
    ''' are created independently.
    ''' </summary>
    Public ReadOnly Property Haulier() As Haulier.API
        Get
            If _haulier Is Nothing Then
                _haulier = New Haulier.API(DBConnection.AppDbCredentials)
            End If
            _haulier_IsInstantiated = True
            Return _haulier
        End Get
    End Property

    Public ReadOnly Property Haulier_ByDispatchLoadTypeID_IsInstantiated() As Boolean
        Get
            Return _haulier_ByDispatchLoadTypeID_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor. It is separate from the sales order variant below, so the two flags can
    ''' differ.
    ''' </summary>
    Public ReadOnly Property Haulier_ByDispatchLoadTypeID() As Haulier_ByDispatchLoadTypeID.API
        Get
            If _haulier_ByDispatchLoadTypeID Is Nothing Then
                _haulier_ByDispatchLoadTypeID = New Haulier_ByDispatchLoadTypeID.API(DBConnection.AppDbCredentials)
            End If
            _haulier_ByDispatchLoadTypeID_IsInstantiated = True
            Return _haulier_ByDispatchLoadTypeID
        End Get
    End Property

    Public ReadOnly Property Haulier_BySalesOrderLoadTypeID_IsInstantiated() As Boolean
        Get
            Return _haulier_BySalesOrderLoadTypeID_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern. Credentials are captured at first read only.
    ''' </summary>
    Public ReadOnly Property Haulier_BySalesOrderLoadTypeID() As Haulier_BySalesOrderLoadTypeID.API
        Get
            If _haulier_BySalesOrderLoadTypeID Is Nothing Then
                _haulier_BySalesOrderLoadTypeID = New Haulier_BySalesOrderLoadTypeID.API(DBConnection.AppDbCredentials)
            End If
            _haulier_BySalesOrderLoadTypeID_IsInstantiated = True
            Return _haulier_BySalesOrderLoadTypeID
        End Get
    End Property

    Public ReadOnly Property HaulierType_IsInstantiated() As Boolean
        Get
            Return _haulierType_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' HaulierType.API is created once and shared by all callers of this service object.
    ''' </summary>
    Public ReadOnly Property HaulierType() As HaulierType.API
        Get
            If _haulierType Is Nothing Then
                _haulierType = New HaulierType.API(DBConnection.AppDbCredentials)
            End If
            _haulierType_IsInstantiated = True
            Return _haulierType
        End Get
    End Property

    Public ReadOnly Property HazardGroup_IsInstantiated() As Boolean
        Get
            Return _hazardGroup_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor for HazardGroup. Its flag is True exactly when an instance has been
    ''' created.
    ''' </summary>
    Public ReadOnly Property HazardGroup() As HazardGroup.API
        Get
            If _hazardGroup Is Nothing Then
                _hazardGroup = New HazardGroup.API(DBConnection.AppDbCredentials)
            End If
            _hazardGroup_IsInstantiated = True
            Return _hazardGroup
        End Get
    End Property

    Public ReadOnly Property HourOfDay_IsInstantiated() As Boolean
        Get
            Return _hourOfDay_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy accessor for HourOfDay, following the same create-once, flag-after rules as every
    ''' accessor in this region.
    ''' </summary>
    Public ReadOnly Property HourOfDay() As HourOfDay.API
        Get
            If _hourOfDay Is Nothing Then
                _hourOfDay = New HourOfDay.API(DBConnection.AppDbCredentials)
            End If
            _hourOfDay_IsInstantiated = True
            Return _hourOfDay
        End Get
    End Property

#End Region

End Class
