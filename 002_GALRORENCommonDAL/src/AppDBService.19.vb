Imports System.Data.SqlClient
Imports System.Web
Imports CoreFramework.Common
Imports GALROREN.Common.Policy
Imports GALROREN.Common.Telerik

Partial Public Class AppDBService

#Region " Silos "

#Region "        Private Members "

#End Region

#Region "        Public Properties "

    ''' <summary>
    ''' Reading this flag never creates the helper or touches DBConnection. A caller can use it to
    ''' check whether SalesOrderTransferLineImport_Validate has been used, without building it as a
    ''' side effect.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLineImport_Validate_IsInstantiated As Boolean
        Get
            Return Me._salesOrderTransferLineImport_Validate_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Returns the same instance on every call for the life of this AppDBService. Callers share one
    ''' helper, so any state it holds is seen by every caller of this property.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLineImport_Validate As GALROREN.Common.DAL.Silos.SalesOrderTransferLineImport_Validate.API
        Get
            ' Nothing means the helper has not been built yet. Construction can never yield
            ' Nothing, so this check runs the constructor at most once per successful build on
            ' this instance.
            If Me._salesOrderTransferLineImport_Validate Is Nothing Then
                ' The credentials are read only here, on first access. A helper that already
                ' exists keeps the credentials it was built with, even if
                ' DBConnection.AppDbCredentials changes later. Any later change reaches only
                ' helpers created after it.
                Me._salesOrderTransferLineImport_Validate = New GALROREN.Common.DAL.Silos.SalesOrderTransferLineImport_Validate.API(DBConnection.AppDbCredentials)
            End If
            ' The flag is set after construction. If the constructor throws, the field stays
            ' Nothing and the flag stays False, so the next access tries again. Setting it again
            ' on every later access does no harm, because it only ever moves from False to True.
            Me._salesOrderTransferLineImport_Validate_IsInstantiated = True
            ' Always non-null when reached, because the branch above either found an instance or
            ' built one.
            Return Me._salesOrderTransferLineImport_Validate
        End Get
    End Property

    ''' <summary>
    ''' False until SalesOrderType has been read successfully at least once. After that it stays
    ''' True, since nothing in this part of the class resets it.
    ''' </summary>
    Public ReadOnly Property SalesOrderType_IsInstantiated As Boolean
        Get
            Return Me._salesOrderType_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built on first use with the application credentials. Later reads return the cached helper
    ''' without building a new one.
    ''' </summary>
    Public ReadOnly Property SalesOrderType As GALROREN.Common.DAL.Silos.SalesOrderType.API
        Get
            If Me._salesOrderType Is Nothing Then
                Me._salesOrderType = New GALROREN.Common.DAL.Silos.SalesOrderType.API(DBConnection.AppDbCredentials)
            End If
            Me._salesOrderType_IsInstantiated = True
            Return Me._salesOrderType
        End Get
    End Property

    Public ReadOnly Property ServerEdition_IsInstantiated As Boolean
        Get
            Return Me._serverEdition_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built with the same application credentials as every other helper here. The ServerEdition
    ''' helper does not receive separate connection settings.
    ''' </summary>
    Public ReadOnly Property ServerEdition As GALROREN.Common.DAL.Silos.ServerEdition.API
        Get
            If Me._serverEdition Is Nothing Then
                Me._serverEdition = New GALROREN.Common.DAL.Silos.ServerEdition.API(DBConnection.AppDbCredentials)
            End If
            Me._serverEdition_IsInstantiated = True
            Return Me._serverEdition
        End Get
    End Property

    Public ReadOnly Property ServiceContract_IsInstantiated As Boolean
        Get
            Return Me._serviceContract_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built on first read, then cached. If the constructor fails, the field stays Nothing and the
    ''' next read tries again.
    ''' </summary>
    Public ReadOnly Property ServiceContract As GALROREN.Common.DAL.Silos.ServiceContract.API
        Get
            If Me._serviceContract Is Nothing Then
                Me._serviceContract = New GALROREN.Common.DAL.Silos.ServiceContract.API(DBConnection.AppDbCredentials)
            End If
            ' Set only after a helper exists, so ServiceContract_IsInstantiated is never True
            ' while the field is Nothing.
            Me._serviceContract_IsInstantiated = True
            Return Me._serviceContract
        End Get
    End Property

    Public ReadOnly Property ServiceContract_BySalesOrderID_IsInstantiated As Boolean
        Get
            Return Me._serviceContract_BySalesOrderID_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Cached separately from ServiceContract. Reading one of these properties never builds the
    ''' other.
    ''' </summary>
    Public ReadOnly Property ServiceContract_BySalesOrderID As GALROREN.Common.DAL.Silos.ServiceContract_BySalesOrderID.API
        Get
            If Me._serviceContract_BySalesOrderID Is Nothing Then
                Me._serviceContract_BySalesOrderID = New GALROREN.Common.DAL.Silos.ServiceContract_BySalesOrderID.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContract_BySalesOrderID_IsInstantiated = True
            Return Me._serviceContract_BySalesOrderID
        End Get
    End Property

    Public ReadOnly Property ServiceContract_CheckIn_IsInstantiated As Boolean
        Get
            Return Me._serviceContract_CheckIn_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The same lazy pattern applies: the helper is built once and then reused by every caller of
    ''' this AppDBService.
    ''' </summary>
    Public ReadOnly Property ServiceContract_CheckIn As GALROREN.Common.DAL.Silos.ServiceContract_CheckIn.API
        Get
            If Me._serviceContract_CheckIn Is Nothing Then
                Me._serviceContract_CheckIn = New GALROREN.Common.DAL.Silos.ServiceContract_CheckIn.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContract_CheckIn_IsInstantiated = True
            Return Me._serviceContract_CheckIn
        End Get
    End Property

    Public ReadOnly Property ServiceContract_Confirm_IsInstantiated As Boolean
        Get
            Return Me._serviceContract_Confirm_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed on first read with DBConnection.AppDbCredentials as they are at that moment.
    ''' </summary>
    Public ReadOnly Property ServiceContract_Confirm As GALROREN.Common.DAL.Silos.ServiceContract_Confirm.API
        Get
            If Me._serviceContract_Confirm Is Nothing Then
                Me._serviceContract_Confirm = New GALROREN.Common.DAL.Silos.ServiceContract_Confirm.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContract_Confirm_IsInstantiated = True
            Return Me._serviceContract_Confirm
        End Get
    End Property

    Public ReadOnly Property ServiceContract_List_IsInstantiated As Boolean
        Get
            Return Me._serviceContract_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built the first time it is read. Later reads skip construction and only set the flag again.
    ''' </summary>
    Public ReadOnly Property ServiceContract_List As GALROREN.Common.DAL.Silos.ServiceContract_List.API
        Get
            If Me._serviceContract_List Is Nothing Then
                Me._serviceContract_List = New GALROREN.Common.DAL.Silos.ServiceContract_List.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContract_List_IsInstantiated = True
            Return Me._serviceContract_List
        End Get
    End Property

    Public ReadOnly Property ServiceContract_SimpleList_IsInstantiated As Boolean
        Get
            Return Me._serviceContract_SimpleList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The helper is separate from ServiceContract_List, with its own cached field and flag.
    ''' </summary>
    Public ReadOnly Property ServiceContract_SimpleList As GALROREN.Common.DAL.Silos.ServiceContract_SimpleList.API
        Get
            If Me._serviceContract_SimpleList Is Nothing Then
                Me._serviceContract_SimpleList = New GALROREN.Common.DAL.Silos.ServiceContract_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContract_SimpleList_IsInstantiated = True
            Return Me._serviceContract_SimpleList
        End Get
    End Property

    Public ReadOnly Property ServiceContract_UpdateAssetType_IsInstantiated As Boolean
        Get
            Return Me._serviceContract_UpdateAssetType_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily created and then shared. Repeated reads never create a second instance in sequential
    ''' use.
    ''' </summary>
    Public ReadOnly Property ServiceContract_UpdateAssetType As GALROREN.Common.DAL.Silos.ServiceContract_UpdateAssetType.API
        Get
            If Me._serviceContract_UpdateAssetType Is Nothing Then
                Me._serviceContract_UpdateAssetType = New GALROREN.Common.DAL.Silos.ServiceContract_UpdateAssetType.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContract_UpdateAssetType_IsInstantiated = True
            Return Me._serviceContract_UpdateAssetType
        End Get
    End Property

    Public ReadOnly Property ServiceContractAssignment_IsInstantiated As Boolean
        Get
            Return Me._serviceContractAssignment_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built once per AppDBService instance. A new AppDBService starts with every helper unbuilt.
    ''' </summary>
    Public ReadOnly Property ServiceContractAssignment As GALROREN.Common.DAL.Silos.ServiceContractAssignment.API
        Get
            If Me._serviceContractAssignment Is Nothing Then
                Me._serviceContractAssignment = New GALROREN.Common.DAL.Silos.ServiceContractAssignment.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContractAssignment_IsInstantiated = True
            Return Me._serviceContractAssignment
        End Get
    End Property

    Public ReadOnly Property ServiceContractAssignment_List_IsInstantiated As Boolean
        Get
            Return Me._serviceContractAssignment_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Cached independently of ServiceContractAssignment, with its own flag.
    ''' </summary>
    Public ReadOnly Property ServiceContractAssignment_List As GALROREN.Common.DAL.Silos.ServiceContractAssignment_List.API
        Get
            If Me._serviceContractAssignment_List Is Nothing Then
                Me._serviceContractAssignment_List = New GALROREN.Common.DAL.Silos.ServiceContractAssignment_List.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContractAssignment_List_IsInstantiated = True
            Return Me._serviceContractAssignment_List
        End Get
    End Property

    Public ReadOnly Property ServiceContractFile_IsInstantiated As Boolean
        Get
            Return Me._serviceContractFile_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created on first access with the application credentials, then reused.
    ''' </summary>
    Public ReadOnly Property ServiceContractFile As GALROREN.Common.DAL.Silos.ServiceContractFile.API
        Get
            If Me._serviceContractFile Is Nothing Then
                Me._serviceContractFile = New GALROREN.Common.DAL.Silos.ServiceContractFile.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContractFile_IsInstantiated = True
            Return Me._serviceContractFile
        End Get
    End Property

    Public ReadOnly Property ServiceContractItem_Commit_IsInstantiated As Boolean
        Get
            Return Me._serviceContractItem_Commit_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built on demand. A failed construction leaves both the field and the flag unset, so the next
    ''' read tries again.
    ''' </summary>
    Public ReadOnly Property ServiceContractItem_Commit As GALROREN.Common.DAL.Silos.ServiceContractItem_Commit.API
        Get
            If Me._serviceContractItem_Commit Is Nothing Then
                Me._serviceContractItem_Commit = New GALROREN.Common.DAL.Silos.ServiceContractItem_Commit.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContractItem_Commit_IsInstantiated = True
            Return Me._serviceContractItem_Commit
        End Get
    End Property

    Public ReadOnly Property ServiceContractItem_InvalidImport_IsInstantiated As Boolean
        Get
            Return Me._serviceContractItem_InvalidImport_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The same lazy getter: construct if Nothing, mark as created, return the cached helper.
    ''' </summary>
    Public ReadOnly Property ServiceContractItem_InvalidImport As GALROREN.Common.DAL.Silos.ServiceContractItem_InvalidImport.API
        Get
            If Me._serviceContractItem_InvalidImport Is Nothing Then
                Me._serviceContractItem_InvalidImport = New GALROREN.Common.DAL.Silos.ServiceContractItem_InvalidImport.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContractItem_InvalidImport_IsInstantiated = True
            Return Me._serviceContractItem_InvalidImport
        End Get
    End Property

    Public ReadOnly Property ServiceContractItem_List_IsInstantiated As Boolean
        Get
            Return Me._serviceContractItem_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created on first read. Every later read returns that instance.
    ''' </summary>
    Public ReadOnly Property ServiceContractItem_List As GALROREN.Common.DAL.Silos.ServiceContractItem_List.API
        Get
            If Me._serviceContractItem_List Is Nothing Then
                Me._serviceContractItem_List = New GALROREN.Common.DAL.Silos.ServiceContractItem_List.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContractItem_List_IsInstantiated = True
            Return Me._serviceContractItem_List
        End Get
    End Property

    Public ReadOnly Property ServiceContractItem_ValidImport_IsInstantiated As Boolean
        Get
            Return Me._serviceContractItem_ValidImport_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Its field and flag are separate from ServiceContractItem_InvalidImport's, so each must be
    ''' read to be created.
    ''' </summary>
    Public ReadOnly Property ServiceContractItem_ValidImport As GALROREN.Common.DAL.Silos.ServiceContractItem_ValidImport.API
        Get
            If Me._serviceContractItem_ValidImport Is Nothing Then
                Me._serviceContractItem_ValidImport = New GALROREN.Common.DAL.Silos.ServiceContractItem_ValidImport.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContractItem_ValidImport_IsInstantiated = True
            Return Me._serviceContractItem_ValidImport
        End Get
    End Property

    Public ReadOnly Property ServiceContractItemImport_Delete_IsInstantiated As Boolean
        Get
            Return Me._serviceContractItemImport_Delete_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed at most once per successful build, using the credentials current at first
    ''' access.
    ''' </summary>
    Public ReadOnly Property ServiceContractItemImport_Delete As GALROREN.Common.DAL.Silos.ServiceContractItemImport_Delete.API
        Get
            If Me._serviceContractItemImport_Delete Is Nothing Then
                Me._serviceContractItemImport_Delete = New GALROREN.Common.DAL.Silos.ServiceContractItemImport_Delete.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContractItemImport_Delete_IsInstantiated = True
            Return Me._serviceContractItemImport_Delete
        End Get
    End Property

    Public ReadOnly Property ServiceContractItemImport_DeleteInvalid_IsInstantiated As Boolean
        Get
            Return Me._serviceContractItemImport_DeleteInvalid_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Its own cached field, distinct from ServiceContractItemImport_Delete.
    ''' </summary>
    Public ReadOnly Property ServiceContractItemImport_DeleteInvalid As GALROREN.Common.DAL.Silos.ServiceContractItemImport_DeleteInvalid.API
        Get
            If Me._serviceContractItemImport_DeleteInvalid Is Nothing Then
                Me._serviceContractItemImport_DeleteInvalid = New GALROREN.Common.DAL.Silos.ServiceContractItemImport_DeleteInvalid.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContractItemImport_DeleteInvalid_IsInstantiated = True
            Return Me._serviceContractItemImport_DeleteInvalid
        End Get
    End Property

    Public ReadOnly Property ServiceContractItemImport_Validate_IsInstantiated As Boolean
        Get
            Return Me._serviceContractItemImport_Validate_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built lazily with the application credentials and shared by all callers of this
    ''' AppDBService.
    ''' </summary>
    Public ReadOnly Property ServiceContractItemImport_Validate As GALROREN.Common.DAL.Silos.ServiceContractItemImport_Validate.API
        Get
            If Me._serviceContractItemImport_Validate Is Nothing Then
                Me._serviceContractItemImport_Validate = New GALROREN.Common.DAL.Silos.ServiceContractItemImport_Validate.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContractItemImport_Validate_IsInstantiated = True
            Return Me._serviceContractItemImport_Validate
        End Get
    End Property

    Public ReadOnly Property ServiceContractModel_IsInstantiated As Boolean
        Get
            Return Me._serviceContractModel_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created on first read. The flag is set only after the constructor returns.
    ''' </summary>
    Public ReadOnly Property ServiceContractModel As GALROREN.Common.DAL.Silos.ServiceContractModel.API
        Get
            If Me._serviceContractModel Is Nothing Then
                Me._serviceContractModel = New GALROREN.Common.DAL.Silos.ServiceContractModel.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContractModel_IsInstantiated = True
            Return Me._serviceContractModel
        End Get
    End Property

    Public ReadOnly Property ServiceItem_IsInstantiated As Boolean
        Get
            Return Me._serviceItem_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Reading ServiceItem does not build any of the ServiceItem_ helpers below, since each has its
    ''' own field.
    ''' </summary>
    Public ReadOnly Property ServiceItem As GALROREN.Common.DAL.Silos.ServiceItem.API
        Get
            If Me._serviceItem Is Nothing Then
                Me._serviceItem = New GALROREN.Common.DAL.Silos.ServiceItem.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceItem_IsInstantiated = True
            Return Me._serviceItem
        End Get
    End Property

    Public ReadOnly Property ServiceItem_Copy_IsInstantiated As Boolean
        Get
            Return Me._serviceItem_Copy_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built once, then reused.
    ''' </summary>
    Public ReadOnly Property ServiceItem_Copy As GALROREN.Common.DAL.Silos.ServiceItem_Copy.API
        Get
            If Me._serviceItem_Copy Is Nothing Then
                Me._serviceItem_Copy = New GALROREN.Common.DAL.Silos.ServiceItem_Copy.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceItem_Copy_IsInstantiated = True
            Return Me._serviceItem_Copy
        End Get
    End Property

    Public ReadOnly Property ServiceItem_List_IsInstantiated As Boolean
        Get
            Return Me._serviceItem_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed on first access, with the credentials captured at that point.
    ''' </summary>
    Public ReadOnly Property ServiceItem_List As GALROREN.Common.DAL.Silos.ServiceItem_List.API
        Get
            If Me._serviceItem_List Is Nothing Then
                Me._serviceItem_List = New GALROREN.Common.DAL.Silos.ServiceItem_List.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceItem_List_IsInstantiated = True
            Return Me._serviceItem_List
        End Get
    End Property

    Public ReadOnly Property ServiceItem_SortOrder_IsInstantiated As Boolean
        Get
            Return Me._serviceItem_SortOrder_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily created with the application credentials. The cached instance is returned on every
    ''' later read.
    ''' </summary>
    Public ReadOnly Property ServiceItem_SortOrder As GALROREN.Common.DAL.Silos.ServiceItem_SortOrder.API
        Get
            If Me._serviceItem_SortOrder Is Nothing Then
                Me._serviceItem_SortOrder = New GALROREN.Common.DAL.Silos.ServiceItem_SortOrder.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceItem_SortOrder_IsInstantiated = True
            Return Me._serviceItem_SortOrder
        End Get
    End Property

    Public ReadOnly Property ServiceItemFailureCategory_IsInstantiated As Boolean
        Get
            Return Me._serviceItemFailureCategory_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built the first time it is read. ServiceItemFailureCategory_List is cached separately.
    ''' </summary>
    Public ReadOnly Property ServiceItemFailureCategory As GALROREN.Common.DAL.Silos.ServiceItemFailureCategory.API
        Get
            If Me._serviceItemFailureCategory Is Nothing Then
                Me._serviceItemFailureCategory = New GALROREN.Common.DAL.Silos.ServiceItemFailureCategory.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceItemFailureCategory_IsInstantiated = True
            Return Me._serviceItemFailureCategory
        End Get
    End Property

    Public ReadOnly Property ServiceItemFailureCategory_List_IsInstantiated As Boolean
        Get
            Return Me._serviceItemFailureCategory_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Its own cached field and flag, filled on first read.
    ''' </summary>
    Public ReadOnly Property ServiceItemFailureCategory_List As GALROREN.Common.DAL.Silos.ServiceItemFailureCategory_List.API
        Get
            If Me._serviceItemFailureCategory_List Is Nothing Then
                Me._serviceItemFailureCategory_List = New GALROREN.Common.DAL.Silos.ServiceItemFailureCategory_List.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceItemFailureCategory_List_IsInstantiated = True
            Return Me._serviceItemFailureCategory_List
        End Get
    End Property

    Public ReadOnly Property ServiceItemType_IsInstantiated As Boolean
        Get
            Return Me._serviceItemType_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created on demand and then shared.
    ''' </summary>
    Public ReadOnly Property ServiceItemType As GALROREN.Common.DAL.Silos.ServiceItemType.API
        Get
            If Me._serviceItemType Is Nothing Then
                Me._serviceItemType = New GALROREN.Common.DAL.Silos.ServiceItemType.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceItemType_IsInstantiated = True
            Return Me._serviceItemType
        End Get
    End Property

    Public ReadOnly Property ServiceType_IsInstantiated As Boolean
        Get
            Return Me._serviceType_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built lazily. It is separate from ServiceType_All, which has its own field.
    ''' </summary>
    Public ReadOnly Property ServiceType As GALROREN.Common.DAL.Silos.ServiceType.API
        Get
            If Me._serviceType Is Nothing Then
                Me._serviceType = New GALROREN.Common.DAL.Silos.ServiceType.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceType_IsInstantiated = True
            Return Me._serviceType
        End Get
    End Property

    Public ReadOnly Property ServiceType_All_IsInstantiated As Boolean
        Get
            Return Me._serviceType_All_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed on first read, with the credentials current at that moment.
    ''' </summary>
    Public ReadOnly Property ServiceType_All As GALROREN.Common.DAL.Silos.ServiceType_All.API
        Get
            If Me._serviceType_All Is Nothing Then
                Me._serviceType_All = New GALROREN.Common.DAL.Silos.ServiceType_All.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceType_All_IsInstantiated = True
            Return Me._serviceType_All
        End Get
    End Property

    ''' <summary>
    ''' The flag is read from _sIMIMEI_RecoveryList_IsInstantiated. The field keeps the name as it
    ''' stands, with its first letter lowered.
    ''' </summary>
    Public ReadOnly Property SIMIMEI_RecoveryList_IsInstantiated As Boolean
        Get
            Return Me._sIMIMEI_RecoveryList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built once with the application credentials, then cached.
    ''' </summary>
    Public ReadOnly Property SIMIMEI_RecoveryList As GALROREN.Common.DAL.Silos.SIMIMEI_RecoveryList.API
        Get
            If Me._sIMIMEI_RecoveryList Is Nothing Then
                Me._sIMIMEI_RecoveryList = New GALROREN.Common.DAL.Silos.SIMIMEI_RecoveryList.API(DBConnection.AppDbCredentials)
            End If
            Me._sIMIMEI_RecoveryList_IsInstantiated = True
            Return Me._sIMIMEI_RecoveryList
        End Get
    End Property

    Public ReadOnly Property SmartMeterGroup_IsInstantiated As Boolean
        Get
            Return Me._smartMeterGroup_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created on first access and reused for the life of this AppDBService.
    ''' </summary>
    Public ReadOnly Property SmartMeterGroup As GALROREN.Common.DAL.Silos.SmartMeterGroup.API
        Get
            If Me._smartMeterGroup Is Nothing Then
                Me._smartMeterGroup = New GALROREN.Common.DAL.Silos.SmartMeterGroup.API(DBConnection.AppDbCredentials)
            End If
            Me._smartMeterGroup_IsInstantiated = True
            Return Me._smartMeterGroup
        End Get
    End Property

    ''' <summary>
    ''' The flag field uses a lowered first letter: _sQLRoleMember_AddAll_IsInstantiated.
    ''' </summary>
    Public ReadOnly Property SQLRoleMember_AddAll_IsInstantiated As Boolean
        Get
            Return Me._sQLRoleMember_AddAll_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built lazily with the same application credentials as every other helper, and with no
    ''' separate connection settings.
    ''' </summary>
    Public ReadOnly Property SQLRoleMember_AddAll As GALROREN.Common.DAL.Silos.SQLRoleMember_AddAll.API
        Get
            If Me._sQLRoleMember_AddAll Is Nothing Then
                Me._sQLRoleMember_AddAll = New GALROREN.Common.DAL.Silos.SQLRoleMember_AddAll.API(DBConnection.AppDbCredentials)
            End If
            Me._sQLRoleMember_AddAll_IsInstantiated = True
            Return Me._sQLRoleMember_AddAll
        End Get
    End Property

    Public ReadOnly Property SQLRoleMember_DropAll_IsInstantiated As Boolean
        Get
            Return Me._sQLRoleMember_DropAll_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Cached independently of SQLRoleMember_AddAll. Reading one does not create the other.
    ''' </summary>
    Public ReadOnly Property SQLRoleMember_DropAll As GALROREN.Common.DAL.Silos.SQLRoleMember_DropAll.API
        Get
            If Me._sQLRoleMember_DropAll Is Nothing Then
                Me._sQLRoleMember_DropAll = New GALROREN.Common.DAL.Silos.SQLRoleMember_DropAll.API(DBConnection.AppDbCredentials)
            End If
            Me._sQLRoleMember_DropAll_IsInstantiated = True
            Return Me._sQLRoleMember_DropAll
        End Get
    End Property

    Public ReadOnly Property SQLUser_Invalid_IsInstantiated As Boolean
        Get
            Return Me._sQLUser_Invalid_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed on first read. A constructor failure leaves this property able to try again.
    ''' </summary>
    Public ReadOnly Property SQLUser_Invalid As GALROREN.Common.DAL.Silos.SQLUser_Invalid.API
        Get
            If Me._sQLUser_Invalid Is Nothing Then
                Me._sQLUser_Invalid = New GALROREN.Common.DAL.Silos.SQLUser_Invalid.API(DBConnection.AppDbCredentials)
            End If
            Me._sQLUser_Invalid_IsInstantiated = True
            Return Me._sQLUser_Invalid
        End Get
    End Property

    Public ReadOnly Property SQLUser_Missing_IsInstantiated As Boolean
        Get
            Return Me._sQLUser_Missing_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Its own cached field, separate from SQLUser_Invalid.
    ''' </summary>
    Public ReadOnly Property SQLUser_Missing As GALROREN.Common.DAL.Silos.SQLUser_Missing.API
        Get
            If Me._sQLUser_Missing Is Nothing Then
                Me._sQLUser_Missing = New GALROREN.Common.DAL.Silos.SQLUser_Missing.API(DBConnection.AppDbCredentials)
            End If
            Me._sQLUser_Missing_IsInstantiated = True
            Return Me._sQLUser_Missing
        End Get
    End Property

    Public ReadOnly Property StockLocation_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Reading StockLocation does not build any StockLocation_ helper, because each one is cached
    ''' on its own.
    ''' </summary>
    Public ReadOnly Property StockLocation As GALROREN.Common.DAL.Silos.StockLocation.API
        Get
            If Me._stockLocation Is Nothing Then
                Me._stockLocation = New GALROREN.Common.DAL.Silos.StockLocation.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_IsInstantiated = True
            Return Me._stockLocation
        End Get
    End Property

    Public ReadOnly Property StockLocation_AddDispatchPallet_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_AddDispatchPallet_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created on first access with the application credentials, then shared.
    ''' </summary>
    Public ReadOnly Property StockLocation_AddDispatchPallet As GALROREN.Common.DAL.Silos.StockLocation_AddDispatchPallet.API
        Get
            If Me._stockLocation_AddDispatchPallet Is Nothing Then
                Me._stockLocation_AddDispatchPallet = New GALROREN.Common.DAL.Silos.StockLocation_AddDispatchPallet.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_AddDispatchPallet_IsInstantiated = True
            Return Me._stockLocation_AddDispatchPallet
        End Get
    End Property

    Public ReadOnly Property StockLocation_AddStockCage_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_AddStockCage_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built once, then reused by every caller of this AppDBService.
    ''' </summary>
    Public ReadOnly Property StockLocation_AddStockCage As GALROREN.Common.DAL.Silos.StockLocation_AddStockCage.API
        Get
            If Me._stockLocation_AddStockCage Is Nothing Then
                Me._stockLocation_AddStockCage = New GALROREN.Common.DAL.Silos.StockLocation_AddStockCage.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_AddStockCage_IsInstantiated = True
            Return Me._stockLocation_AddStockCage
        End Get
    End Property

    Public ReadOnly Property StockLocation_AssignAllDispatchPalletDispatchLoadID_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_AssignAllDispatchPalletDispatchLoadID_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' This helper is distinct from StockLocation_AssignDispatchPalletDispatchLoadID and has a
    ''' separate field and flag.
    ''' </summary>
    Public ReadOnly Property StockLocation_AssignAllDispatchPalletDispatchLoadID As GALROREN.Common.DAL.Silos.StockLocation_AssignAllDispatchPalletDispatchLoadID.API
        Get
            If Me._stockLocation_AssignAllDispatchPalletDispatchLoadID Is Nothing Then
                Me._stockLocation_AssignAllDispatchPalletDispatchLoadID = New GALROREN.Common.DAL.Silos.StockLocation_AssignAllDispatchPalletDispatchLoadID.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_AssignAllDispatchPalletDispatchLoadID_IsInstantiated = True
            Return Me._stockLocation_AssignAllDispatchPalletDispatchLoadID
        End Get
    End Property

    Public ReadOnly Property StockLocation_AssignDispatchPalletDispatchLoadID_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_AssignDispatchPalletDispatchLoadID_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed lazily. The flag is set only after the helper exists.
    ''' </summary>
    Public ReadOnly Property StockLocation_AssignDispatchPalletDispatchLoadID As GALROREN.Common.DAL.Silos.StockLocation_AssignDispatchPalletDispatchLoadID.API
        Get
            If Me._stockLocation_AssignDispatchPalletDispatchLoadID Is Nothing Then
                Me._stockLocation_AssignDispatchPalletDispatchLoadID = New GALROREN.Common.DAL.Silos.StockLocation_AssignDispatchPalletDispatchLoadID.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_AssignDispatchPalletDispatchLoadID_IsInstantiated = True
            Return Me._stockLocation_AssignDispatchPalletDispatchLoadID
        End Get
    End Property

    Public ReadOnly Property StockLocation_BatchAddHandlingUnit_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_BatchAddHandlingUnit_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built on first read with the credentials current at that moment.
    ''' </summary>
    Public ReadOnly Property StockLocation_BatchAddHandlingUnit As GALROREN.Common.DAL.Silos.StockLocation_BatchAddHandlingUnit.API
        Get
            If Me._stockLocation_BatchAddHandlingUnit Is Nothing Then
                Me._stockLocation_BatchAddHandlingUnit = New GALROREN.Common.DAL.Silos.StockLocation_BatchAddHandlingUnit.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_BatchAddHandlingUnit_IsInstantiated = True
            Return Me._stockLocation_BatchAddHandlingUnit
        End Get
    End Property

    Public ReadOnly Property StockLocation_CheckInArea_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_CheckInArea_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created on demand and then cached.
    ''' </summary>
    Public ReadOnly Property StockLocation_CheckInArea As GALROREN.Common.DAL.Silos.StockLocation_CheckInArea.API
        Get
            If Me._stockLocation_CheckInArea Is Nothing Then
                Me._stockLocation_CheckInArea = New GALROREN.Common.DAL.Silos.StockLocation_CheckInArea.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_CheckInArea_IsInstantiated = True
            Return Me._stockLocation_CheckInArea
        End Get
    End Property

    Public ReadOnly Property StockLocation_CloseDispatchPallet_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_CloseDispatchPallet_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Its own lazy field. It is not shared with StockLocation_CloseStockCage.
    ''' </summary>
    Public ReadOnly Property StockLocation_CloseDispatchPallet As GALROREN.Common.DAL.Silos.StockLocation_CloseDispatchPallet.API
        Get
            If Me._stockLocation_CloseDispatchPallet Is Nothing Then
                Me._stockLocation_CloseDispatchPallet = New GALROREN.Common.DAL.Silos.StockLocation_CloseDispatchPallet.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_CloseDispatchPallet_IsInstantiated = True
            Return Me._stockLocation_CloseDispatchPallet
        End Get
    End Property

    Public ReadOnly Property StockLocation_CloseStockCage_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_CloseStockCage_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built once per successful construction, then returned on every later read.
    ''' </summary>
    Public ReadOnly Property StockLocation_CloseStockCage As GALROREN.Common.DAL.Silos.StockLocation_CloseStockCage.API
        Get
            If Me._stockLocation_CloseStockCage Is Nothing Then
                Me._stockLocation_CloseStockCage = New GALROREN.Common.DAL.Silos.StockLocation_CloseStockCage.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_CloseStockCage_IsInstantiated = True
            Return Me._stockLocation_CloseStockCage
        End Get
    End Property

    Public ReadOnly Property StockLocation_CompleteDispatchLayer_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_CompleteDispatchLayer_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily created with the application credentials.
    ''' </summary>
    Public ReadOnly Property StockLocation_CompleteDispatchLayer As GALROREN.Common.DAL.Silos.StockLocation_CompleteDispatchLayer.API
        Get
            If Me._stockLocation_CompleteDispatchLayer Is Nothing Then
                Me._stockLocation_CompleteDispatchLayer = New GALROREN.Common.DAL.Silos.StockLocation_CompleteDispatchLayer.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_CompleteDispatchLayer_IsInstantiated = True
            Return Me._stockLocation_CompleteDispatchLayer
        End Get
    End Property

    Public ReadOnly Property StockLocation_CompleteDispatchPallet_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_CompleteDispatchPallet_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Cached separately from StockLocation_CompleteDispatchLayer.
    ''' </summary>
    Public ReadOnly Property StockLocation_CompleteDispatchPallet As GALROREN.Common.DAL.Silos.StockLocation_CompleteDispatchPallet.API
        Get
            If Me._stockLocation_CompleteDispatchPallet Is Nothing Then
                Me._stockLocation_CompleteDispatchPallet = New GALROREN.Common.DAL.Silos.StockLocation_CompleteDispatchPallet.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_CompleteDispatchPallet_IsInstantiated = True
            Return Me._stockLocation_CompleteDispatchPallet
        End Get
    End Property

    Public ReadOnly Property StockLocation_CompleteStockCage_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_CompleteStockCage_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed on first access, then shared.
    ''' </summary>
    Public ReadOnly Property StockLocation_CompleteStockCage As GALROREN.Common.DAL.Silos.StockLocation_CompleteStockCage.API
        Get
            If Me._stockLocation_CompleteStockCage Is Nothing Then
                Me._stockLocation_CompleteStockCage = New GALROREN.Common.DAL.Silos.StockLocation_CompleteStockCage.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_CompleteStockCage_IsInstantiated = True
            Return Me._stockLocation_CompleteStockCage
        End Get
    End Property

    Public ReadOnly Property StockLocation_CompleteStockLayer_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_CompleteStockLayer_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built on demand. Later reads return the cached instance.
    ''' </summary>
    Public ReadOnly Property StockLocation_CompleteStockLayer As GALROREN.Common.DAL.Silos.StockLocation_CompleteStockLayer.API
        Get
            If Me._stockLocation_CompleteStockLayer Is Nothing Then
                Me._stockLocation_CompleteStockLayer = New GALROREN.Common.DAL.Silos.StockLocation_CompleteStockLayer.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_CompleteStockLayer_IsInstantiated = True
            Return Me._stockLocation_CompleteStockLayer
        End Get
    End Property

    Public ReadOnly Property StockLocation_DeliveryPalletCheckIn_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_DeliveryPalletCheckIn_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created the first time it is read, with the credentials current at that moment.
    ''' </summary>
    Public ReadOnly Property StockLocation_DeliveryPalletCheckIn As GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletCheckIn.API
        Get
            If Me._stockLocation_DeliveryPalletCheckIn Is Nothing Then
                Me._stockLocation_DeliveryPalletCheckIn = New GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletCheckIn.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_DeliveryPalletCheckIn_IsInstantiated = True
            Return Me._stockLocation_DeliveryPalletCheckIn
        End Get
    End Property

    Public ReadOnly Property StockLocation_DeliveryPalletLabel_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_DeliveryPalletLabel_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built once and then reused.
    ''' </summary>
    Public ReadOnly Property StockLocation_DeliveryPalletLabel As GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletLabel.API
        Get
            If Me._stockLocation_DeliveryPalletLabel Is Nothing Then
                Me._stockLocation_DeliveryPalletLabel = New GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletLabel.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_DeliveryPalletLabel_IsInstantiated = True
            Return Me._stockLocation_DeliveryPalletLabel
        End Get
    End Property

    Public ReadOnly Property StockLocation_DeliveryPalletList_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_DeliveryPalletList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily constructed and shared by every caller of this AppDBService.
    ''' </summary>
    Public ReadOnly Property StockLocation_DeliveryPalletList As GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletList.API
        Get
            If Me._stockLocation_DeliveryPalletList Is Nothing Then
                Me._stockLocation_DeliveryPalletList = New GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletList.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_DeliveryPalletList_IsInstantiated = True
            Return Me._stockLocation_DeliveryPalletList
        End Get
    End Property

    Public ReadOnly Property StockLocation_DeliveryPalletParentStockLocationID_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_DeliveryPalletParentStockLocationID_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Its own cached field and flag, filled on first read with the application credentials.
    ''' </summary>
    Public ReadOnly Property StockLocation_DeliveryPalletParentStockLocationID As GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletParentStockLocationID.API
        Get
            If Me._stockLocation_DeliveryPalletParentStockLocationID Is Nothing Then
                Me._stockLocation_DeliveryPalletParentStockLocationID = New GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletParentStockLocationID.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_DeliveryPalletParentStockLocationID_IsInstantiated = True
            Return Me._stockLocation_DeliveryPalletParentStockLocationID
        End Get
    End Property

    Public ReadOnly Property StockLocation_DispatchLayerList_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_DispatchLayerList_IsInstantiated
        End Get
    End Property

#End Region

#End Region

End Class
