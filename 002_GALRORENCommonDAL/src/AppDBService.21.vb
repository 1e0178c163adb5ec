Option Explicit On
Option Strict On
Imports GALROREN.Common.CustomEventArgs
Imports GALROREN.Common.StaticDbFuncs
Imports GALROREN.Common.EntityFunctions
Imports Newtonsoft.Json
Imports System.Transactions


Partial Public Class AppDBService

#Region "AppDBService - GALRORENNet_HOME"

 
#Region "Stocktake_SimpleList"

    ''' <summary>
    ''' Reading this flag never builds the service. It is False until the StocktakeSimpleList getter
    ''' below has run at least once and its construction succeeded. Callers can ask which services
    ''' were used without creating the unused ones.
    ''' </summary>
    Public ReadOnly Property Stocktake_SimpleList_IsInstantiated As Boolean
        Get
            Return _stocktake_SimpleList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The service is created on first use. Each later read returns the same API object for the
    ''' life of this AppDBService, and no second instance is made.
    ''' </summary>
    Public ReadOnly Property Stocktake_SimpleList As DAL.Silos.Stocktake_SimpleList.API
        Get
            ' The test is on the field itself, not the flag. The service is built here only when
            ' no instance has been stored yet.
            If _stocktake_SimpleList Is Nothing Then
                ' DBConnection.AppDbCredentials is read once, when the service is built. Changing
                ' the credentials later does not reach a service that already exists. It only
                ' affects services whose getter is first read after the change.
                _stocktake_SimpleList = New DAL.Silos.Stocktake_SimpleList.API(DAL.DBConnection.AppDbCredentials)
            End If
            ' The flag is set after construction. If the constructor throws, the field stays
            ' Nothing and the flag stays False, so the next read tries to build the service again.
            ' The flag is also set on every later read, which is harmless. It means "handed out at
            ' least once", not "created by this call".
            _stocktake_SimpleList_IsInstantiated = True
            ' When the flag is True, this returns the same stored instance that the flag refers
            ' to.
            Return _stocktake_SimpleList
        End Get
    End Property

#End Region

#Region "StocktakeAsset"

    ''' <summary>
    ''' Same rules as Stocktake_SimpleList. The flag only turns True once StocktakeAsset has been
    ''' read and its service built without an exception.
    ''' </summary>
    Public ReadOnly Property StocktakeAsset_IsInstantiated As Boolean
        Get
            Return _stocktakeAsset_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeAsset As DAL.Silos.StocktakeAsset.API
        Get
            If _stocktakeAsset Is Nothing Then
                _stocktakeAsset = New DAL.Silos.StocktakeAsset.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeAsset_IsInstantiated = True
            Return _stocktakeAsset
        End Get
    End Property

#End Region

#Region "StocktakeAsset_FullList"

    ''' <summary>
    ''' StocktakeAsset_FullList has its own field and flag. Reading StocktakeAsset does not create
    ''' or flag this service, and reading this one does not touch StocktakeAsset.
    ''' </summary>
    Public ReadOnly Property StocktakeAsset_FullList_IsInstantiated As Boolean
        Get
            Return _stocktakeAsset_FullList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeAsset_FullList As DAL.Silos.StocktakeAsset_FullList.API
        Get
            If _stocktakeAsset_FullList Is Nothing Then
                _stocktakeAsset_FullList = New DAL.Silos.StocktakeAsset_FullList.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeAsset_FullList_IsInstantiated = True
            Return _stocktakeAsset_FullList
        End Get
    End Property

#End Region

#Region "StocktakeAsset_WebList"

    ''' <summary>
    ''' StocktakeAsset_WebList has its own field and flag, separate from the other StocktakeAsset
    ''' services.
    ''' </summary>
    Public ReadOnly Property StocktakeAsset_WebList_IsInstantiated As Boolean
        Get
            Return _stocktakeAsset_WebList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeAsset_WebList As DAL.Silos.StocktakeAsset_WebList.API
        Get
            If _stocktakeAsset_WebList Is Nothing Then
                _stocktakeAsset_WebList = New DAL.Silos.StocktakeAsset_WebList.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeAsset_WebList_IsInstantiated = True
            Return _stocktakeAsset_WebList
        End Get
    End Property

#End Region

#Region "StocktakeAssetAudit"

    ''' <summary>
    ''' Each StocktakeAssetAudit service in the regions below has its own field and flag. A caller
    ''' that reads only one of them leaves the flags of the others False.
    ''' </summary>
    Public ReadOnly Property StocktakeAssetAudit_IsInstantiated As Boolean
        Get
            Return _stocktakeAssetAudit_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeAssetAudit As DAL.Silos.StocktakeAssetAudit.API
        Get
            If _stocktakeAssetAudit Is Nothing Then
                _stocktakeAssetAudit = New DAL.Silos.StocktakeAssetAudit.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeAssetAudit_IsInstantiated = True
            Return _stocktakeAssetAudit
        End Get
    End Property

#End Region

#Region "StocktakeAssetAudit_Commit"

    ''' <summary>
    ''' Reading the Commit service does not build the import or validate services. Each one is
    ''' created only when its own getter is read.
    ''' </summary>
    Public ReadOnly Property StocktakeAssetAudit_Commit_IsInstantiated As Boolean
        Get
            Return _stocktakeAssetAudit_Commit_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeAssetAudit_Commit As DAL.Silos.StocktakeAssetAudit_Commit.API
        Get
            If _stocktakeAssetAudit_Commit Is Nothing Then
                _stocktakeAssetAudit_Commit = New DAL.Silos.StocktakeAssetAudit_Commit.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeAssetAudit_Commit_IsInstantiated = True
            Return _stocktakeAssetAudit_Commit
        End Get
    End Property

#End Region

#Region "StocktakeAssetAudit_InvalidImport"

    ''' <summary>
    ''' InvalidImport and ValidImport are separate services. Using one leaves the other unbuilt and
    ''' its flag False.
    ''' </summary>
    Public ReadOnly Property StocktakeAssetAudit_InvalidImport_IsInstantiated As Boolean
        Get
            Return _stocktakeAssetAudit_InvalidImport_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeAssetAudit_InvalidImport As DAL.Silos.StocktakeAssetAudit_InvalidImport.API
        Get
            If _stocktakeAssetAudit_InvalidImport Is Nothing Then
                _stocktakeAssetAudit_InvalidImport = New DAL.Silos.StocktakeAssetAudit_InvalidImport.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeAssetAudit_InvalidImport_IsInstantiated = True
            Return _stocktakeAssetAudit_InvalidImport
        End Get
    End Property

#End Region

#Region "StocktakeAssetAudit_ValidImport"

    Public ReadOnly Property StocktakeAssetAudit_ValidImport_IsInstantiated As Boolean
        Get
            Return _stocktakeAssetAudit_ValidImport_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeAssetAudit_ValidImport As DAL.Silos.StocktakeAssetAudit_ValidImport.API
        Get
            If _stocktakeAssetAudit_ValidImport Is Nothing Then
                _stocktakeAssetAudit_ValidImport = New DAL.Silos.StocktakeAssetAudit_ValidImport.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeAssetAudit_ValidImport_IsInstantiated = True
            Return _stocktakeAssetAudit_ValidImport
        End Get
    End Property

#End Region

#Region "StocktakeAssetAuditImport_Delete"

    ''' <summary>
    ''' The two delete services, StocktakeAssetAuditImport_Delete and
    ''' StocktakeAssetAuditImport_DeleteInvalid, are independent. Reading one does not build or flag
    ''' the other.
    ''' </summary>
    Public ReadOnly Property StocktakeAssetAuditImport_Delete_IsInstantiated As Boolean
        Get
            Return _stocktakeAssetAuditImport_Delete_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeAssetAuditImport_Delete As DAL.Silos.StocktakeAssetAuditImport_Delete.API
        Get
            If _stocktakeAssetAuditImport_Delete Is Nothing Then
                _stocktakeAssetAuditImport_Delete = New DAL.Silos.StocktakeAssetAuditImport_Delete.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeAssetAuditImport_Delete_IsInstantiated = True
            Return _stocktakeAssetAuditImport_Delete
        End Get
    End Property

#End Region

#Region "StocktakeAssetAuditImport_DeleteInvalid"

    Public ReadOnly Property StocktakeAssetAuditImport_DeleteInvalid_IsInstantiated As Boolean
        Get
            Return _stocktakeAssetAuditImport_DeleteInvalid_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeAssetAuditImport_DeleteInvalid As DAL.Silos.StocktakeAssetAuditImport_DeleteInvalid.API
        Get
            If _stocktakeAssetAuditImport_DeleteInvalid Is Nothing Then
                _stocktakeAssetAuditImport_DeleteInvalid = New DAL.Silos.StocktakeAssetAuditImport_DeleteInvalid.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeAssetAuditImport_DeleteInvalid_IsInstantiated = True
            Return _stocktakeAssetAuditImport_DeleteInvalid
        End Get
    End Property

#End Region

#Region "StocktakeAssetAuditImport_Validate"

    ''' <summary>
    ''' The Validate service is built on its own first read. It shares no instance with the Commit
    ''' or import services above.
    ''' </summary>
    Public ReadOnly Property StocktakeAssetAuditImport_Validate_IsInstantiated As Boolean
        Get
            Return _stocktakeAssetAuditImport_Validate_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeAssetAuditImport_Validate As DAL.Silos.StocktakeAssetAuditImport_Validate.API
        Get
            If _stocktakeAssetAuditImport_Validate Is Nothing Then
                _stocktakeAssetAuditImport_Validate = New DAL.Silos.StocktakeAssetAuditImport_Validate.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeAssetAuditImport_Validate_IsInstantiated = True
            Return _stocktakeAssetAuditImport_Validate
        End Get
    End Property

#End Region

#Region "StocktakeItem"

    ''' <summary>
    ''' StocktakeItem and StocktakeItem_FullList are separate services, each with its own field and
    ''' flag.
    ''' </summary>
    Public ReadOnly Property StocktakeItem_IsInstantiated As Boolean
        Get
            Return _stocktakeItem_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeItem As DAL.Silos.StocktakeItem.API
        Get
            If _stocktakeItem Is Nothing Then
                _stocktakeItem = New DAL.Silos.StocktakeItem.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeItem_IsInstantiated = True
            Return _stocktakeItem
        End Get
    End Property

#End Region

#Region "StocktakeItem_FullList"

    Public ReadOnly Property StocktakeItem_FullList_IsInstantiated As Boolean
        Get
            Return _stocktakeItem_FullList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeItem_FullList As DAL.Silos.StocktakeItem_FullList.API
        Get
            If _stocktakeItem_FullList Is Nothing Then
                _stocktakeItem_FullList = New DAL.Silos.StocktakeItem_FullList.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeItem_FullList_IsInstantiated = True
            Return _stocktakeItem_FullList
        End Get
    End Property

#End Region

#Region "StocktakeItemStatus"

    ''' <summary>
    ''' StocktakeItemStatus and StocktakeStatus keep separate instances, so reading one never sets
    ''' the other's flag.
    ''' </summary>
    Public ReadOnly Property StocktakeItemStatus_IsInstantiated As Boolean
        Get
            Return _stocktakeItemStatus_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeItemStatus As DAL.Silos.StocktakeItemStatus.API
        Get
            If _stocktakeItemStatus Is Nothing Then
                _stocktakeItemStatus = New DAL.Silos.StocktakeItemStatus.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeItemStatus_IsInstantiated = True
            Return _stocktakeItemStatus
        End Get
    End Property

#End Region

#Region "StocktakeStatus"

    Public ReadOnly Property StocktakeStatus_IsInstantiated As Boolean
        Get
            Return _stocktakeStatus_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStatus As DAL.Silos.StocktakeStatus.API
        Get
            If _stocktakeStatus Is Nothing Then
                _stocktakeStatus = New DAL.Silos.StocktakeStatus.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeStatus_IsInstantiated = True
            Return _stocktakeStatus
        End Get
    End Property

#End Region

#Region "StocktakeStockLocation"

    ''' <summary>
    ''' Each StocktakeStockLocation service in the regions below has its own field and flag. Reading
    ''' the base StocktakeStockLocation service builds none of the others.
    ''' </summary>
    Public ReadOnly Property StocktakeStockLocation_IsInstantiated As Boolean
        Get
            Return _stocktakeStockLocation_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStockLocation As DAL.Silos.StocktakeStockLocation.API
        Get
            If _stocktakeStockLocation Is Nothing Then
                _stocktakeStockLocation = New DAL.Silos.StocktakeStockLocation.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeStockLocation_IsInstantiated = True
            Return _stocktakeStockLocation
        End Get
    End Property

#End Region

#Region "StocktakeStockLocation_Complete"

    ''' <summary>
    ''' This flag is False until StocktakeStockLocation_Complete has been read once and its
    ''' construction succeeded.
    ''' </summary>
    Public ReadOnly Property StocktakeStockLocation_Complete_IsInstantiated As Boolean
        Get
            Return _stocktakeStockLocation_Complete_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStockLocation_Complete As DAL.Silos.StocktakeStockLocation_Complete.API
        Get
            If _stocktakeStockLocation_Complete Is Nothing Then
                _stocktakeStockLocation_Complete = New DAL.Silos.StocktakeStockLocation_Complete.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeStockLocation_Complete_IsInstantiated = True
            Return _stocktakeStockLocation_Complete
        End Get
    End Property

#End Region

#Region "StocktakeStockLocation_DispatchPallet"

    ''' <summary>
    ''' The single pallet service and the pallet list service are separate instances. Each is
    ''' created only when its own getter is read.
    ''' </summary>
    Public ReadOnly Property StocktakeStockLocation_DispatchPallet_IsInstantiated As Boolean
        Get
            Return _stocktakeStockLocation_DispatchPallet_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStockLocation_DispatchPallet As DAL.Silos.StocktakeStockLocation_DispatchPallet.API
        Get
            If _stocktakeStockLocation_DispatchPallet Is Nothing Then
                _stocktakeStockLocation_DispatchPallet = New DAL.Silos.StocktakeStockLocation_DispatchPallet.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeStockLocation_DispatchPallet_IsInstantiated = True
            Return _stocktakeStockLocation_DispatchPallet
        End Get
    End Property

#End Region

#Region "StocktakeStockLocation_DispatchPalletList"

    Public ReadOnly Property StocktakeStockLocation_DispatchPalletList_IsInstantiated As Boolean
        Get
            Return _stocktakeStockLocation_DispatchPalletList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStockLocation_DispatchPalletList As DAL.Silos.StocktakeStockLocation_DispatchPalletList.API
        Get
            If _stocktakeStockLocation_DispatchPalletList Is Nothing Then
                _stocktakeStockLocation_DispatchPalletList = New DAL.Silos.StocktakeStockLocation_DispatchPalletList.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeStockLocation_DispatchPalletList_IsInstantiated = True
            Return _stocktakeStockLocation_DispatchPalletList
        End Get
    End Property

#End Region

#Region "StocktakeStockLocation_HandlingUnit"

    Public ReadOnly Property StocktakeStockLocation_HandlingUnit_IsInstantiated As Boolean
        Get
            Return _stocktakeStockLocation_HandlingUnit_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStockLocation_HandlingUnit As DAL.Silos.StocktakeStockLocation_HandlingUnit.API
        Get
            If _stocktakeStockLocation_HandlingUnit Is Nothing Then
                _stocktakeStockLocation_HandlingUnit = New DAL.Silos.StocktakeStockLocation_HandlingUnit.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeStockLocation_HandlingUnit_IsInstantiated = True
            Return _stocktakeStockLocation_HandlingUnit
        End Get
    End Property

#End Region

#Region "StocktakeStockLocation_SimpleList"

    ''' <summary>
    ''' This flag follows the same rules as the other flags: False until this getter has run and the
    ''' service was built without an exception.
    ''' </summary>
    Public ReadOnly Property StocktakeStockLocation_SimpleList_IsInstantiated As Boolean
        Get
            Return _stocktakeStockLocation_SimpleList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStockLocation_SimpleList As DAL.Silos.StocktakeStockLocation_SimpleList.API
        Get
            If _stocktakeStockLocation_SimpleList Is Nothing Then
                _stocktakeStockLocation_SimpleList = New DAL.Silos.StocktakeStockLocation_SimpleList.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeStockLocation_SimpleList_IsInstantiated = True
            Return _stocktakeStockLocation_SimpleList
        End Get
    End Property

#End Region

#Region "StocktakeStockLocation_StockCage"

    ''' <summary>
    ''' The stock cage service and the stock cage list service are independent. Reading one leaves
    ''' the other's flag False.
    ''' </summary>
    Public ReadOnly Property StocktakeStockLocation_StockCage_IsInstantiated As Boolean
        Get
            Return _stocktakeStockLocation_StockCage_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStockLocation_StockCage As DAL.Silos.StocktakeStockLocation_StockCage.API
        Get
            If _stocktakeStockLocation_StockCage Is Nothing Then
                _stocktakeStockLocation_StockCage = New DAL.Silos.StocktakeStockLocation_StockCage.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeStockLocation_StockCage_IsInstantiated = True
            Return _stocktakeStockLocation_StockCage
        End Get
    End Property

#End Region

#Region "StocktakeStockLocation_StockCageList"

    Public ReadOnly Property StocktakeStockLocation_StockCageList_IsInstantiated As Boolean
        Get
            Return _stocktakeStockLocation_StockCageList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStockLocation_StockCageList As DAL.Silos.StocktakeStockLocation_StockCageList.API
        Get
            If _stocktakeStockLocation_StockCageList Is Nothing Then
                _stocktakeStockLocation_StockCageList = New DAL.Silos.StocktakeStockLocation_StockCageList.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeStockLocation_StockCageList_IsInstantiated = True
            Return _stocktakeStockLocation_StockCageList
        End Get
    End Property

#End Region

#Region "StocktakeStockLocation_StockLocation"

    ''' <summary>
    ''' The stock location service and the stock location list service each hold their own instance
    ''' and flag.
    ''' </summary>
    Public ReadOnly Property StocktakeStockLocation_StockLocation_IsInstantiated As Boolean
        Get
            Return _stocktakeStockLocation_StockLocation_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStockLocation_StockLocation As DAL.Silos.StocktakeStockLocation_StockLocation.API
        Get
            If _stocktakeStockLocation_StockLocation Is Nothing Then
                _stocktakeStockLocation_StockLocation = New DAL.Silos.StocktakeStockLocation_StockLocation.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeStockLocation_StockLocation_IsInstantiated = True
            Return _stocktakeStockLocation_StockLocation
        End Get
    End Property

#End Region

#Region "StocktakeStockLocation_StockLocationList"

    Public ReadOnly Property StocktakeStockLocation_StockLocationList_IsInstantiated As Boolean
        Get
            Return _stocktakeStockLocation_StockLocationList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStockLocation_StockLocationList As DAL.Silos.StocktakeStockLocation_StockLocationList.API
        Get
            If _stocktakeStockLocation_StockLocationList Is Nothing Then
                _stocktakeStockLocation_StockLocationList = New DAL.Silos.StocktakeStockLocation_StockLocationList.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeStockLocation_StockLocationList_IsInstantiated = True
            Return _stocktakeStockLocation_StockLocationList
        End Get
    End Property

#End Region

#Region "StocktakeStockLocation_StocktakeAssetCount"

    ''' <summary>
    ''' The asset count and item count services are separate. Reading one does not create the other.
    ''' </summary>
    Public ReadOnly Property StocktakeStockLocation_StocktakeAssetCount_IsInstantiated As Boolean
        Get
            Return _stocktakeStockLocation_StocktakeAssetCount_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStockLocation_StocktakeAssetCount As DAL.Silos.StocktakeStockLocation_StocktakeAssetCount.API
        Get
            If _stocktakeStockLocation_StocktakeAssetCount Is Nothing Then
                _stocktakeStockLocation_StocktakeAssetCount = New DAL.Silos.StocktakeStockLocation_StocktakeAssetCount.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeStockLocation_StocktakeAssetCount_IsInstantiated = True
            Return _stocktakeStockLocation_StocktakeAssetCount
        End Get
    End Property

#End Region

#Region "StocktakeStockLocation_StocktakeItemCount"

    Public ReadOnly Property StocktakeStockLocation_StocktakeItemCount_IsInstantiated As Boolean
        Get
            Return _stocktakeStockLocation_StocktakeItemCount_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStockLocation_StocktakeItemCount As DAL.Silos.StocktakeStockLocation_StocktakeItemCount.API
        Get
            If _stocktakeStockLocation_StocktakeItemCount Is Nothing Then
                _stocktakeStockLocation_StocktakeItemCount = New DAL.Silos.StocktakeStockLocation_StocktakeItemCount.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeStockLocation_StocktakeItemCount_IsInstantiated = True
            Return _stocktakeStockLocation_StocktakeItemCount
        End Get
    End Property

#End Region

#Region "StocktakeStockLocation_TempStockCageStockLocationID"

    ''' <summary>
    ''' This name is used exactly as it appears. The service follows the same create-on-first-read
    ''' rules as the rest of this class.
    ''' </summary>
    Public ReadOnly Property StocktakeStockLocation_TempStockCageStockLocationID_IsInstantiated As Boolean
        Get
            Return _stocktakeStockLocation_TempStockCageStockLocationID_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStockLocation_TempStockCageStockLocationID As DAL.Silos.StocktakeStockLocation_TempStockCageStockLocationID.API
        Get
            If _stocktakeStockLocation_TempStockCageStockLocationID Is Nothing Then
                _stocktakeStockLocation_TempStockCageStockLocationID = New DAL.Silos.StocktakeStockLocation_TempStockCageStockLocationID.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeStockLocation_TempStockCageStockLocationID_IsInstantiated = True
            Return _stocktakeStockLocation_TempStockCageStockLocationID
        End Get
    End Property

#End Region

#Region "StocktakeType"

    Public ReadOnly Property StocktakeType_IsInstantiated As Boolean
        Get
            Return _stocktakeType_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeType As DAL.Silos.StocktakeType.API
        Get
            If _stocktakeType Is Nothing Then
                _stocktakeType = New DAL.Silos.StocktakeType.API(DAL.DBConnection.AppDbCredentials)
            End If
            _stocktakeType_IsInstantiated = True
            Return _stocktakeType
        End Get
    End Property

#End Region

#Region "SysDate"

    ''' <summary>
    ''' SysDate and SysDateTime are separate services. Reading one does not create or flag the
    ''' other.
    ''' </summary>
    Public ReadOnly Property SysDate_IsInstantiated As Boolean
        Get
            Return _sysDate_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The API object is kept and reused once created. Whatever it reads from the database is
    ''' fetched through this single instance on every later access.
    ''' </summary>
    Public ReadOnly Property SysDate As DAL.Silos.SysDate.API
        Get
            If _sysDate Is Nothing Then
                _sysDate = New DAL.Silos.SysDate.API(DAL.DBConnection.AppDbCredentials)
            End If
            _sysDate_IsInstantiated = True
            Return _sysDate
        End Get
    End Property

#End Region

#Region "SysDateTime"

    Public ReadOnly Property SysDateTime_IsInstantiated As Boolean
        Get
            Return _sysDateTime_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property SysDateTime As DAL.Silos.SysDateTime.API
        Get
            If _sysDateTime Is Nothing Then
                _sysDateTime = New DAL.Silos.SysDateTime.API(DAL.DBConnection.AppDbCredentials)
            End If
            _sysDateTime_IsInstantiated = True
            Return _sysDateTime
        End Get
    End Property

#End Region

#Region "TemplateFile"

    ''' <summary>
    ''' TemplateFile follows the same lazy rules. Its credentials are taken when the service is
    ''' first read, not when AppDBService is constructed.
    ''' </summary>
    Public ReadOnly Property TemplateFile_IsInstantiated As Boolean
        Get
            Return _templateFile_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TemplateFile As DAL.Silos.TemplateFile.API
        Get
            If _templateFile Is Nothing Then
                _templateFile = New DAL.Silos.TemplateFile.API(DAL.DBConnection.AppDbCredentials)
            End If
            _templateFile_IsInstantiated = True
            Return _templateFile
        End Get
    End Property

#End Region

#Region "Title"

    Public ReadOnly Property Title_IsInstantiated As Boolean
        Get
            Return _title_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property Title As DAL.Silos.Title.API
        Get
            If _title Is Nothing Then
                _title = New DAL.Silos.Title.API(DAL.DBConnection.AppDbCredentials)
            End If
            _title_IsInstantiated = True
            Return _title
        End Get
    End Property

#End Region

#Region "TrafficLight"

    Public ReadOnly Property TrafficLight_IsInstantiated As Boolean
        Get
            Return _trafficLight_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TrafficLight As DAL.Silos.TrafficLight.API
        Get
            If _trafficLight Is Nothing Then
                _trafficLight = New DAL.Silos.TrafficLight.API(DAL.DBConnection.AppDbCredentials)
            End If
            _trafficLight_IsInstantiated = True
            Return _trafficLight
        End Get
    End Property

#End Region

#Region "TwoFactorDevice"

    ''' <summary>
    ''' TwoFactorDevice, TwoFactorDevice_Overnight and TwoFactorType are three separate services,
    ''' each with its own field and flag.
    ''' </summary>
    Public ReadOnly Property TwoFactorDevice_IsInstantiated As Boolean
        Get
            Return _twoFactorDevice_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TwoFactorDevice As DAL.Silos.TwoFactorDevice.API
        Get
            If _twoFactorDevice Is Nothing Then
                _twoFactorDevice = New DAL.Silos.TwoFactorDevice.API(DAL.DBConnection.AppDbCredentials)
            End If
            _twoFactorDevice_IsInstantiated = True
            Return _twoFactorDevice
        End Get
    End Property

#End Region

#Region "TwoFactorDevice_Overnight"

    ''' <summary>
    ''' The Overnight service is built only when its own getter is read. Using TwoFactorDevice alone
    ''' leaves this flag False.
    ''' </summary>
    Public ReadOnly Property TwoFactorDevice_Overnight_IsInstantiated As Boolean
        Get
            Return _twoFactorDevice_Overnight_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TwoFactorDevice_Overnight As DAL.Silos.TwoFactorDevice_Overnight.API
        Get
            If _twoFactorDevice_Overnight Is Nothing Then
                _twoFactorDevice_Overnight = New DAL.Silos.TwoFactorDevice_Overnight.API(DAL.DBConnection.AppDbCredentials)
            End If
            _twoFactorDevice_Overnight_IsInstantiated = True
            Return _twoFactorDevice_Overnight
        End Get
    End Property

#End Region

#Region "TwoFactorType"

    Public ReadOnly Property TwoFactorType_IsInstantiated As Boolean
        Get
            Return _twoFactorType_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TwoFactorType As DAL.Silos.TwoFactorType.API
        Get
            If _twoFactorType Is Nothing Then
                _twoFactorType = New DAL.Silos.TwoFactorType.API(DAL.DBConnection.AppDbCredentials)
            End If
            _twoFactorType_IsInstantiated = True
            Return _twoFactorType
        End Get
    End Property

#End Region

#Region "UnauthorisedSession"

    ''' <summary>
    ''' This flag is False until UnauthorisedSession has been read once and its construction
    ''' succeeded.
    ''' </summary>
    Public ReadOnly Property UnauthorisedSession_IsInstantiated As Boolean
        Get
            Return _unauthorisedSession_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property UnauthorisedSession As DAL.Silos.UnauthorisedSession.API
        Get
            If _unauthorisedSession Is Nothing Then
                _unauthorisedSession = New DAL.Silos.UnauthorisedSession.API(DAL.DBConnection.AppDbCredentials)
            End If
            _unauthorisedSession_IsInstantiated = True
            Return _unauthorisedSession
        End Get
    End Property

#End Region

#Region "UndoDispatchApproval_Commit"

    ''' <summary>
    ''' Each undo-dispatch-approval service has its own field and flag, as the stocktake audit
    ''' services do. Reading Commit builds none of the import, delete or validate services.
    ''' </summary>
    Public ReadOnly Property UndoDispatchApproval_Commit_IsInstantiated As Boolean
        Get
            Return _undoDispatchApproval_Commit_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property UndoDispatchApproval_Commit As DAL.Silos.UndoDispatchApproval_Commit.API
        Get
            If _undoDispatchApproval_Commit Is Nothing Then
                _undoDispatchApproval_Commit = New DAL.Silos.UndoDispatchApproval_Commit.API(DAL.DBConnection.AppDbCredentials)
            End If
            _undoDispatchApproval_Commit_IsInstantiated = True
            Return _undoDispatchApproval_Commit
        End Get
    End Property

#End Region

#Region "UndoDispatchApproval_InvalidImport"

    ''' <summary>
    ''' InvalidImport and ValidImport for undo dispatch approval are separate instances. Using one
    ''' leaves the other unbuilt.
    ''' </summary>
    Public ReadOnly Property UndoDispatchApproval_InvalidImport_IsInstantiated As Boolean
        Get
            Return _undoDispatchApproval_InvalidImport_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property UndoDispatchApproval_InvalidImport As DAL.Silos.UndoDispatchApproval_InvalidImport.API
        Get
            If _undoDispatchApproval_InvalidImport Is Nothing Then
                _undoDispatchApproval_InvalidImport = New DAL.Silos.UndoDispatchApproval_InvalidImport.API(DAL.DBConnection.AppDbCredentials)
            End If
            _undoDispatchApproval_InvalidImport_IsInstantiated = True
            Return _undoDispatchApproval_InvalidImport
        End Get
    End Property

#End Region

#Region "UndoDispatchApproval_ValidImport"

    Public ReadOnly Property UndoDispatchApproval_ValidImport_IsInstantiated As Boolean
        Get
            Return _undoDispatchApproval_ValidImport_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property UndoDispatchApproval_ValidImport As DAL.Silos.UndoDispatchApproval_ValidImport.API
        Get
            If _undoDispatchApproval_ValidImport Is Nothing Then
                _undoDispatchApproval_ValidImport = New DAL.Silos.UndoDispatchApproval_ValidImport.API(DAL.DBConnection.AppDbCredentials)
            End If
            _undoDispatchApproval_ValidImport_IsInstantiated = True
            Return _undoDispatchApproval_ValidImport
        End Get
    End Property

#End Region

#Region "UndoDispatchApprovalImport_Delete"

    ''' <summary>
    ''' The Delete and DeleteInvalid services are independent, and each is created on its own first
    ''' read.
    ''' </summary>
    Public ReadOnly Property UndoDispatchApprovalImport_Delete_IsInstantiated As Boolean
        Get
            Return _undoDispatchApprovalImport_Delete_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property UndoDispatchApprovalImport_Delete As DAL.Silos.UndoDispatchApprovalImport_Delete.API
        Get
            If _undoDispatchApprovalImport_Delete Is Nothing Then
                _undoDispatchApprovalImport_Delete = New DAL.Silos.UndoDispatchApprovalImport_Delete.API(DAL.DBConnection.AppDbCredentials)
            End If
            _undoDispatchApprovalImport_Delete_IsInstantiated = True
            Return _undoDispatchApprovalImport_Delete
        End Get
    End Property

#End Region

#Region "UndoDispatchApprovalImport_DeleteInvalid"

    Public ReadOnly Property UndoDispatchApprovalImport_DeleteInvalid_IsInstantiated As Boolean
        Get
            Return _undoDispatchApprovalImport_DeleteInvalid_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property UndoDispatchApprovalImport_DeleteInvalid As DAL.Silos.UndoDispatchApprovalImport_DeleteInvalid.API
        Get
            If _undoDispatchApprovalImport_DeleteInvalid Is Nothing Then
                _undoDispatchApprovalImport_DeleteInvalid = New DAL.Silos.UndoDispatchApprovalImport_DeleteInvalid.API(DAL.DBConnection.AppDbCredentials)
            End If
            _undoDispatchApprovalImport_DeleteInvalid_IsInstantiated = True
            Return _undoDispatchApprovalImport_DeleteInvalid
        End Get
    End Property

#End Region

#Region "UndoDispatchApprovalImport_Validate"

    Public ReadOnly Property UndoDispatchApprovalImport_Validate_IsInstantiated As Boolean
        Get
            Return _undoDispatchApprovalImport_Validate_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property UndoDispatchApprovalImport_Validate As DAL.Silos.UndoDispatchApprovalImport_Validate.API
        Get
            If _undoDispatchApprovalImport_Validate Is Nothing Then
                _undoDispatchApprovalImport_Validate = New DAL.Silos.UndoDispatchApprovalImport_Validate.API(DAL.DBConnection.AppDbCredentials)
            End If
            _undoDispatchApprovalImport_Validate_IsInstantiated = True
            Return _undoDispatchApprovalImport_Validate
        End Get
    End Property

#End Region

#Region "UndoRepatAssetAction_Commit"

    ''' <summary>
    ''' The undo repat asset action services follow the same split. Commit, both import services,
    ''' both delete services and Validate each keep a separate field and flag.
    ''' </summary>
    Public ReadOnly Property UndoRepatAssetAction_Commit_IsInstantiated As Boolean
        Get
            Return _undoRepatAssetAction_Commit_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property UndoRepatAssetAction_Commit As DAL.Silos.UndoRepatAssetAction_Commit.API
        Get
            If _undoRepatAssetAction_Commit Is Nothing Then
                _undoRepatAssetAction_Commit = New DAL.Silos.UndoRepatAssetAction_Commit.API(DAL.DBConnection.AppDbCredentials)
            End If
            _undoRepatAssetAction_Commit_IsInstantiated = True
            Return _undoRepatAssetAction_Commit
        End Get
    End Property

#End Region

#Region "UndoRepatAssetAction_InvalidImport"

    Public ReadOnly Property UndoRepatAssetAction_InvalidImport_IsInstantiated As Boolean
        Get
            Return _undoRepatAssetAction_InvalidImport_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property UndoRepatAssetAction_InvalidImport As DAL.Silos.UndoRepatAssetAction_InvalidImport.API
        Get
            If _undoRepatAssetAction_InvalidImport Is Nothing Then
                _undoRepatAssetAction_InvalidImport = New DAL.Silos.UndoRepatAssetAction_InvalidImport.API(DAL.DBConnection.AppDbCredentials)
            End If
            _undoRepatAssetAction_InvalidImport_IsInstantiated = True
            Return _undoRepatAssetAction_InvalidImport
        End Get
    End Property

#End Region

#Region "UndoRepatAssetAction_ValidImport"

    Public ReadOnly Property UndoRepatAssetAction_ValidImport_IsInstantiated As Boolean
        Get
            Return _undoRepatAssetAction_ValidImport_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property UndoRepatAssetAction_ValidImport As DAL.Silos.UndoRepatAssetAction_ValidImport.API
        Get
            If _undoRepatAssetAction_ValidImport Is Nothing Then
                _undoRepatAssetAction_ValidImport = New DAL.Silos.UndoRepatAssetAction_ValidImport.API(DAL.DBConnection.AppDbCredentials)
            End If
            _undoRepatAssetAction_ValidImport_IsInstantiated = True
            Return _undoRepatAssetAction_ValidImport
        End Get
    End Property

#End Region

#Region "UndoRepatAssetActionImport_Delete"

    ''' <summary>
    ''' Reading the Delete service does not build DeleteInvalid, and reading DeleteInvalid does not
    ''' build Delete.
    ''' </summary>
    Public ReadOnly Property UndoRepatAssetActionImport_Delete_IsInstantiated As Boolean
        Get
            Return _undoRepatAssetActionImport_Delete_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property UndoRepatAssetActionImport_Delete As DAL.Silos.UndoRepatAssetActionImport_Delete.API
        Get
            If _undoRepatAssetActionImport_Delete Is Nothing Then
                _undoRepatAssetActionImport_Delete = New DAL.Silos.UndoRepatAssetActionImport_Delete.API(DAL.DBConnection.AppDbCredentials)
            End If
            _undoRepatAssetActionImport_Delete_IsInstantiated = True
            Return _undoRepatAssetActionImport_Delete
        End Get
    End Property

#End Region

#Region "UndoRepatAssetActionImport_DeleteInvalid"

    Public ReadOnly Property UndoRepatAssetActionImport_DeleteInvalid_IsInstantiated As Boolean
        Get
            Return _undoRepatAssetActionImport_DeleteInvalid_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property UndoRepatAssetActionImport_DeleteInvalid As DAL.Silos.UndoRepatAssetActionImport_DeleteInvalid.API
        Get
            If _undoRepatAssetActionImport_DeleteInvalid Is Nothing Then
                _undoRepatAssetActionImport_DeleteInvalid = New DAL.Silos.UndoRepatAssetActionImport_DeleteInvalid.API(DAL.DBConnection.AppDbCredentials)
            End If
            _undoRepatAssetActionImport_DeleteInvalid_IsInstantiated = True
            Return _undoRepatAssetActionImport_DeleteInvalid
        End Get
    End Property

#End Region

#Region "UndoRepatAssetActionImport_Validate"

    Public ReadOnly Property UndoRepatAssetActionImport_Validate_IsInstantiated As Boolean
        Get
            Return _undoRepatAssetActionImport_Validate_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property UndoRepatAssetActionImport_Validate As DAL.Silos.UndoRepatAssetActionImport_Validate.API
        Get
            If _undoRepatAssetActionImport_Validate Is Nothing Then
                _undoRepatAssetActionImport_Validate = New DAL.Silos.UndoRepatAssetActionImport_Validate.API(DAL.DBConnection.AppDbCredentials)
            End If
            _undoRepatAssetActionImport_Validate_IsInstantiated = True
            Return _undoRepatAssetActionImport_Validate
        End Get
    End Property

#End Region

#Region "VATRate"

    Public ReadOnly Property VATRate_IsInstantiated As Boolean
        Get
            ' The backing field name _vATRate is used exactly as declared. This property only
            ' reports whether VATRate has been read.
            Return _vATRate_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property VATRate As DAL.Silos.VATRate.API
        Get
            ' As in the other regions, the instance is built here only once, and a failed build is
            ' retried on the next read because the field is still Nothing.
            If _vATRate Is Nothing Then
                _vATRate = New DAL.Silos.VATRate.API(DAL.DBConnection.AppDbCredentials)
            End If
            _vATRate_IsInstantiated = True
            Return _vATRate
        End Get
    End Property

#End Region


#End Region

End Class
