Imports RalnoRo.Reporting


Imports Newtonsoft.Json

Imports GALROREN.Common
Imports GALROREN.Common.CacheHelper
Imports GALROREN.Common.DAL.Silos

Partial Public Class AppDBService
#Region "Adapters"
	
	''' <summary>
	''' Each adapter below follows one shape: a ReadOnly property that builds its API on first read,
	''' a private backing field, a private flag, and a public _IsInstantiated property that returns
	''' the flag. Reading the adapter property creates the helper; reading the flag does not.
	''' </summary>
	Public ReadOnly Property DBUser_Verified As DBUser_Verified.API
		Get
			' The field, not the flag, decides whether to construct. Each AppDBService instance
			' builds at most one of this helper per successful first read and returns that same
			' object on every later read.
			If _dBUser_Verified Is Nothing Then
				' DBConnection.AppDbCredentials is read only here, on the first read of this
				' property. Later reads return the cached helper without passing credentials
				' again, so a change to AppDbCredentials after that point does not reach this
				' helper.
				_dBUser_Verified = New DBUser_Verified.API(DBConnection.AppDbCredentials)
			End If

			' The flag is set on every read, not only on the read that creates the helper, so it
			' is True from the first successful read onward. If the constructor above throws, this
			' line is not reached. The field then stays Nothing and the flag stays False, and the
			' next read tries to construct again.
			_dBUser_Verified_IsInstantiated = True
			Return _dBUser_Verified
		End Get
	End Property
	''' <summary>
	''' Reading this creates nothing, so a caller can learn whether DBUser_VerifyEmailSent was ever
	''' opened without opening it as a side effect.
	''' </summary>
	Public ReadOnly Property DBUser_VerifyEmailSent_IsInstantiated As Boolean
		Get
			Return _dBUser_VerifyEmailSent_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DBUser_VerifyEmailSent As DBUser_VerifyEmailSent.API
		Get
			If _dBUser_VerifyEmailSent Is Nothing Then
				_dBUser_VerifyEmailSent = New DBUser_VerifyEmailSent.API(DBConnection.AppDbCredentials)
			End If

			' The flag is set after construction, not before, so a constructor that throws cannot
			' leave the flag True beside a field that is still Nothing.
			_dBUser_VerifyEmailSent_IsInstantiated = True
			Return _dBUser_VerifyEmailSent
		End Get
	End Property
	Public ReadOnly Property DBUser_VerifyRequest_IsInstantiated As Boolean
		Get
			Return _dBUser_VerifyRequest_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DBUser_VerifyRequest As DBUser_VerifyRequest.API
		Get
			If _dBUser_VerifyRequest Is Nothing Then
				_dBUser_VerifyRequest = New DBUser_VerifyRequest.API(DBConnection.AppDbCredentials)
			End If

			_dBUser_VerifyRequest_IsInstantiated = True
			Return _dBUser_VerifyRequest
		End Get
	End Property
	''' <summary>
	''' Reports without side effects; unlike DBUserPassword, it never constructs the password
	''' helper.
	''' </summary>
	Public ReadOnly Property DBUserPassword_IsInstantiated As Boolean
		Get
			Return _dBUserPassword_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DBUserPassword As DBUserPassword.API
		Get
			If _dBUserPassword Is Nothing Then
				_dBUserPassword = New DBUserPassword.API(DBConnection.AppDbCredentials)
			End If

			_dBUserPassword_IsInstantiated = True
			Return _dBUserPassword
		End Get
	End Property
	Public ReadOnly Property DBUserPassword_IsCurrent_IsInstantiated As Boolean
		Get
			Return _dBUserPassword_IsCurrent_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' Built independently of DBUserPassword: reading one does not create the other or set the
	''' other's flag.
	''' </summary>
	Public ReadOnly Property DBUserPassword_IsCurrent As DBUserPassword_IsCurrent.API
		Get
			If _dBUserPassword_IsCurrent Is Nothing Then
				_dBUserPassword_IsCurrent = New DBUserPassword_IsCurrent.API(DBConnection.AppDbCredentials)
			End If

			_dBUserPassword_IsCurrent_IsInstantiated = True
			Return _dBUserPassword_IsCurrent
		End Get
	End Property
	''' <summary>
	''' True only after DBUserPermission itself has been read; reading any role adapter leaves it
	''' False.
	''' </summary>
	Public ReadOnly Property DBUserPermission_IsInstantiated As Boolean
		Get
			Return _dBUserPermission_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DBUserPermission As DBUserPermission.API
		Get
			If _dBUserPermission Is Nothing Then
				_dBUserPermission = New DBUserPermission.API(DBConnection.AppDbCredentials)
			End If

			_dBUserPermission_IsInstantiated = True
			Return _dBUserPermission
		End Get
	End Property
	''' <summary>
	''' Each role adapter has its own flag. A True here says nothing about DBUserRole_SimpleList or
	''' the role security adapters.
	''' </summary>
	Public ReadOnly Property DBUserRole_IsInstantiated As Boolean
		Get
			Return _dBUserRole_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DBUserRole As DBUserRole.API
		Get
			If _dBUserRole Is Nothing Then
				_dBUserRole = New DBUserRole.API(DBConnection.AppDbCredentials)
			End If

			_dBUserRole_IsInstantiated = True
			Return _dBUserRole
		End Get
	End Property
	Public ReadOnly Property DBUserRole_InvalidSQLRole_IsInstantiated As Boolean
		Get
			Return _dBUserRole_InvalidSQLRole_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DBUserRole_InvalidSQLRole As DBUserRole_InvalidSQLRole.API
		Get
			If _dBUserRole_InvalidSQLRole Is Nothing Then
				_dBUserRole_InvalidSQLRole = New DBUserRole_InvalidSQLRole.API(DBConnection.AppDbCredentials)
			End If

			_dBUserRole_InvalidSQLRole_IsInstantiated = True
			Return _dBUserRole_InvalidSQLRole
		End Get
	End Property
	Public ReadOnly Property DBUserRole_MissingSQLRole_IsInstantiated As Boolean
		Get
			Return _dBUserRole_MissingSQLRole_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DBUserRole_MissingSQLRole As DBUserRole_MissingSQLRole.API
		Get
			If _dBUserRole_MissingSQLRole Is Nothing Then
				_dBUserRole_MissingSQLRole = New DBUserRole_MissingSQLRole.API(DBConnection.AppDbCredentials)
			End If

			_dBUserRole_MissingSQLRole_IsInstantiated = True
			Return _dBUserRole_MissingSQLRole
		End Get
	End Property
	Public ReadOnly Property DBUserRole_SimpleList_IsInstantiated As Boolean
		Get
			Return _dBUserRole_SimpleList_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DBUserRole_SimpleList As DBUserRole_SimpleList.API
		Get
			If _dBUserRole_SimpleList Is Nothing Then
				_dBUserRole_SimpleList = New DBUserRole_SimpleList.API(DBConnection.AppDbCredentials)
			End If

			_dBUserRole_SimpleList_IsInstantiated = True
			Return _dBUserRole_SimpleList
		End Get
	End Property
	''' <summary>
	''' Reports whether DBUserRoleSecurity was read. Its _IsFullAccess, _List and _Refresh adapters
	''' are tracked separately below.
	''' </summary>
	Public ReadOnly Property DBUserRoleSecurity_IsInstantiated As Boolean
		Get
			Return _dBUserRoleSecurity_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DBUserRoleSecurity As DBUserRoleSecurity.API
		Get
			If _dBUserRoleSecurity Is Nothing Then
				_dBUserRoleSecurity = New DBUserRoleSecurity.API(DBConnection.AppDbCredentials)
			End If

			_dBUserRoleSecurity_IsInstantiated = True
			Return _dBUserRoleSecurity
		End Get
	End Property
	Public ReadOnly Property DBUserRoleSecurity_IsFullAccess_IsInstantiated As Boolean
		Get
			Return _dBUserRoleSecurity_IsFullAccess_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DBUserRoleSecurity_IsFullAccess As DBUserRoleSecurity_IsFullAccess.API
		Get
			If _dBUserRoleSecurity_IsFullAccess Is Nothing Then
				_dBUserRoleSecurity_IsFullAccess = New DBUserRoleSecurity_IsFullAccess.API(DBConnection.AppDbCredentials)
			End If

			_dBUserRoleSecurity_IsFullAccess_IsInstantiated = True
			Return _dBUserRoleSecurity_IsFullAccess
		End Get
	End Property
	Public ReadOnly Property DBUserRoleSecurity_List_IsInstantiated As Boolean
		Get
			Return _dBUserRoleSecurity_List_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DBUserRoleSecurity_List As DBUserRoleSecurity_List.API
		Get
			If _dBUserRoleSecurity_List Is Nothing Then
				_dBUserRoleSecurity_List = New DBUserRoleSecurity_List.API(DBConnection.AppDbCredentials)
			End If

			_dBUserRoleSecurity_List_IsInstantiated = True
			Return _dBUserRoleSecurity_List
		End Get
	End Property
	Public ReadOnly Property DBUserRoleSecurity_Refresh_IsInstantiated As Boolean
		Get
			Return _dBUserRoleSecurity_Refresh_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DBUserRoleSecurity_Refresh As DBUserRoleSecurity_Refresh.API
		Get
			If _dBUserRoleSecurity_Refresh Is Nothing Then
				_dBUserRoleSecurity_Refresh = New DBUserRoleSecurity_Refresh.API(DBConnection.AppDbCredentials)
			End If

			_dBUserRoleSecurity_Refresh_IsInstantiated = True
			Return _dBUserRoleSecurity_Refresh
		End Get
	End Property
	''' <summary>
	''' Reading this creates nothing; DBWebCacheExpiry is constructed only by reading the adapter
	''' property below.
	''' </summary>
	Public ReadOnly Property DBWebCacheExpiry_IsInstantiated As Boolean
		Get
			Return _dBWebCacheExpiry_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DBWebCacheExpiry As DBWebCacheExpiry.API
		Get
			If _dBWebCacheExpiry Is Nothing Then
				_dBWebCacheExpiry = New DBWebCacheExpiry.API(DBConnection.AppDbCredentials)
			End If

			_dBWebCacheExpiry_IsInstantiated = True
			Return _dBWebCacheExpiry
		End Get
	End Property
	''' <summary>
	''' DebitCreditInvoiceLineType and its _List, _SimpleList and _SortOrder adapters each hold
	''' their own helper and flag, so this reflects only the base adapter.
	''' </summary>
	Public ReadOnly Property DebitCreditInvoiceLineType_IsInstantiated As Boolean
		Get
			Return _debitCreditInvoiceLineType_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DebitCreditInvoiceLineType As DebitCreditInvoiceLineType.API
		Get
			If _debitCreditInvoiceLineType Is Nothing Then
				_debitCreditInvoiceLineType = New DebitCreditInvoiceLineType.API(DBConnection.AppDbCredentials)
			End If

			_debitCreditInvoiceLineType_IsInstantiated = True
			Return _debitCreditInvoiceLineType
		End Get
	End Property
	Public ReadOnly Property DebitCreditInvoiceLineType_List_IsInstantiated As Boolean
		Get
			Return _debitCreditInvoiceLineType_List_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DebitCreditInvoiceLineType_List As DebitCreditInvoiceLineType_List.API
		Get
			If _debitCreditInvoiceLineType_List Is Nothing Then
				_debitCreditInvoiceLineType_List = New DebitCreditInvoiceLineType_List.API(DBConnection.AppDbCredentials)
			End If

			_debitCreditInvoiceLineType_List_IsInstantiated = True
			Return _debitCreditInvoiceLineType_List
		End Get
	End Property
	Public ReadOnly Property DebitCreditInvoiceLineType_SimpleList_IsInstantiated As Boolean
		Get
			Return _debitCreditInvoiceLineType_SimpleList_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DebitCreditInvoiceLineType_SimpleList As DebitCreditInvoiceLineType_SimpleList.API
		Get
			If _debitCreditInvoiceLineType_SimpleList Is Nothing Then
				_debitCreditInvoiceLineType_SimpleList = New DebitCreditInvoiceLineType_SimpleList.API(DBConnection.AppDbCredentials)
			End If

			_debitCreditInvoiceLineType_SimpleList_IsInstantiated = True
			Return _debitCreditInvoiceLineType_SimpleList
		End Get
	End Property
	Public ReadOnly Property DebitCreditInvoiceLineType_SortOrder_IsInstantiated As Boolean
		Get
			Return _debitCreditInvoiceLineType_SortOrder_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DebitCreditInvoiceLineType_SortOrder As DebitCreditInvoiceLineType_SortOrder.API
		Get
			If _debitCreditInvoiceLineType_SortOrder Is Nothing Then
				_debitCreditInvoiceLineType_SortOrder = New DebitCreditInvoiceLineType_SortOrder.API(DBConnection.AppDbCredentials)
			End If

			_debitCreditInvoiceLineType_SortOrder_IsInstantiated = True
			Return _debitCreditInvoiceLineType_SortOrder
		End Get
	End Property
	''' <summary>
	''' True only after DestructionApproval_Commit has been read; the import adapters below keep
	''' separate flags.
	''' </summary>
	Public ReadOnly Property DestructionApproval_Commit_IsInstantiated As Boolean
		Get
			Return _destructionApproval_Commit_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionApproval_Commit As DestructionApproval_Commit.API
		Get
			If _destructionApproval_Commit Is Nothing Then
				_destructionApproval_Commit = New DestructionApproval_Commit.API(DBConnection.AppDbCredentials)
			End If

			_destructionApproval_Commit_IsInstantiated = True
			Return _destructionApproval_Commit
		End Get
	End Property
	Public ReadOnly Property DestructionApproval_InvalidImport_IsInstantiated As Boolean
		Get
			Return _destructionApproval_InvalidImport_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionApproval_InvalidImport As DestructionApproval_InvalidImport.API
		Get
			If _destructionApproval_InvalidImport Is Nothing Then
				_destructionApproval_InvalidImport = New DestructionApproval_InvalidImport.API(DBConnection.AppDbCredentials)
			End If

			_destructionApproval_InvalidImport_IsInstantiated = True
			Return _destructionApproval_InvalidImport
		End Get
	End Property
	Public ReadOnly Property DestructionApproval_ValidImport_IsInstantiated As Boolean
		Get
			Return _destructionApproval_ValidImport_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionApproval_ValidImport As DestructionApproval_ValidImport.API
		Get
			If _destructionApproval_ValidImport Is Nothing Then
				_destructionApproval_ValidImport = New DestructionApproval_ValidImport.API(DBConnection.AppDbCredentials)
			End If

			_destructionApproval_ValidImport_IsInstantiated = True
			Return _destructionApproval_ValidImport
		End Get
	End Property
	''' <summary>
	''' The DestructionApprovalImport adapters are distinct from the DestructionApproval adapters
	''' above; each pair of field and flag changes only through its own getter.
	''' </summary>
	Public ReadOnly Property DestructionApprovalImport_Delete_IsInstantiated As Boolean
		Get
			Return _destructionApprovalImport_Delete_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionApprovalImport_Delete As DestructionApprovalImport_Delete.API
		Get
			If _destructionApprovalImport_Delete Is Nothing Then
				_destructionApprovalImport_Delete = New DestructionApprovalImport_Delete.API(DBConnection.AppDbCredentials)
			End If

			_destructionApprovalImport_Delete_IsInstantiated = True
			Return _destructionApprovalImport_Delete
		End Get
	End Property
	Public ReadOnly Property DestructionApprovalImport_DeleteInvalid_IsInstantiated As Boolean
		Get
			Return _destructionApprovalImport_DeleteInvalid_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionApprovalImport_DeleteInvalid As DestructionApprovalImport_DeleteInvalid.API
		Get
			If _destructionApprovalImport_DeleteInvalid Is Nothing Then
				_destructionApprovalImport_DeleteInvalid = New DestructionApprovalImport_DeleteInvalid.API(DBConnection.AppDbCredentials)
			End If

			_destructionApprovalImport_DeleteInvalid_IsInstantiated = True
			Return _destructionApprovalImport_DeleteInvalid
		End Get
	End Property
	Public ReadOnly Property DestructionApprovalImport_Validate_IsInstantiated As Boolean
		Get
			Return _destructionApprovalImport_Validate_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionApprovalImport_Validate As DestructionApprovalImport_Validate.API
		Get
			If _destructionApprovalImport_Validate Is Nothing Then
				_destructionApprovalImport_Validate = New DestructionApprovalImport_Validate.API(DBConnection.AppDbCredentials)
			End If

			_destructionApprovalImport_Validate_IsInstantiated = True
			Return _destructionApprovalImport_Validate
		End Get
	End Property
	''' <summary>
	''' Reports whether the base DestructionCertificate helper exists; the certificate adapters that
	''' follow are created and tracked one by one.
	''' </summary>
	Public ReadOnly Property DestructionCertificate_IsInstantiated As Boolean
		Get
			Return _destructionCertificate_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionCertificate As DestructionCertificate.API
		Get
			If _destructionCertificate Is Nothing Then
				_destructionCertificate = New DestructionCertificate.API(DBConnection.AppDbCredentials)
			End If

			_destructionCertificate_IsInstantiated = True
			Return _destructionCertificate
		End Get
	End Property
	Public ReadOnly Property DestructionCertificate_AssetList_IsInstantiated As Boolean
		Get
			Return _destructionCertificate_AssetList_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionCertificate_AssetList As DestructionCertificate_AssetList.API
		Get
			If _destructionCertificate_AssetList Is Nothing Then
				_destructionCertificate_AssetList = New DestructionCertificate_AssetList.API(DBConnection.AppDbCredentials)
			End If

			_destructionCertificate_AssetList_IsInstantiated = True
			Return _destructionCertificate_AssetList
		End Get
	End Property
	Public ReadOnly Property DestructionCertificate_FileRef_IsInstantiated As Boolean
		Get
			Return _destructionCertificate_FileRef_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionCertificate_FileRef As DestructionCertificate_FileRef.API
		Get
			If _destructionCertificate_FileRef Is Nothing Then
				_destructionCertificate_FileRef = New DestructionCertificate_FileRef.API(DBConnection.AppDbCredentials)
			End If

			_destructionCertificate_FileRef_IsInstantiated = True
			Return _destructionCertificate_FileRef
		End Get
	End Property
	Public ReadOnly Property DestructionCertificate_Generate_IsInstantiated As Boolean
		Get
			Return _destructionCertificate_Generate_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionCertificate_Generate As DestructionCertificate_Generate.API
		Get
			If _destructionCertificate_Generate Is Nothing Then
				_destructionCertificate_Generate = New DestructionCertificate_Generate.API(DBConnection.AppDbCredentials)
			End If

			_destructionCertificate_Generate_IsInstantiated = True
			Return _destructionCertificate_Generate
		End Get
	End Property
	Public ReadOnly Property DestructionCertificate_List_IsInstantiated As Boolean
		Get
			Return _destructionCertificate_List_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionCertificate_List As DestructionCertificate_List.API
		Get
			If _destructionCertificate_List Is Nothing Then
				_destructionCertificate_List = New DestructionCertificate_List.API(DBConnection.AppDbCredentials)
			End If

			_destructionCertificate_List_IsInstantiated = True
			Return _destructionCertificate_List
		End Get
	End Property
	Public ReadOnly Property DestructionCertificate_Sign_IsInstantiated As Boolean
		Get
			Return _destructionCertificate_Sign_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionCertificate_Sign As DestructionCertificate_Sign.API
		Get
			If _destructionCertificate_Sign Is Nothing Then
				_destructionCertificate_Sign = New DestructionCertificate_Sign.API(DBConnection.AppDbCredentials)
			End If

			_destructionCertificate_Sign_IsInstantiated = True
			Return _destructionCertificate_Sign
		End Get
	End Property
	Public ReadOnly Property DestructionCertificate_WebList_IsInstantiated As Boolean
		Get
			Return _destructionCertificate_WebList_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionCertificate_WebList As DestructionCertificate_WebList.API
		Get
			If _destructionCertificate_WebList Is Nothing Then
				_destructionCertificate_WebList = New DestructionCertificate_WebList.API(DBConnection.AppDbCredentials)
			End If

			_destructionCertificate_WebList_IsInstantiated = True
			Return _destructionCertificate_WebList
		End Get
	End Property
	''' <summary>
	''' Reading this does not create DestructionCertificateStatus.
	''' </summary>
	Public ReadOnly Property DestructionCertificateStatus_IsInstantiated As Boolean
		Get
			Return _destructionCertificateStatus_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionCertificateStatus As DestructionCertificateStatus.API
		Get
			If _destructionCertificateStatus Is Nothing Then
				_destructionCertificateStatus = New DestructionCertificateStatus.API(DBConnection.AppDbCredentials)
			End If

			_destructionCertificateStatus_IsInstantiated = True
			Return _destructionCertificateStatus
		End Get
	End Property

    ''' <summary>
    ''' Reading this does not create DestructionPermit; only reading the adapter property below
    ''' does.
    ''' </summary>
    Public ReadOnly Property DestructionPermit_IsInstantiated As Boolean
        Get
            Return _destructionPermit_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DestructionPermit As DestructionPermit.API
        Get
            If _destructionPermit Is Nothing Then
                _destructionPermit = New DestructionPermit.API(DBConnection.AppDbCredentials)
            End If

            _destructionPermit_IsInstantiated = True
            Return _destructionPermit
        End Get
    End Property
    ''' <summary>
    ''' Reports without side effects; DispatchApprovedStatus is built only by its own getter.
    ''' </summary>
    Public ReadOnly Property DispatchApprovedStatus_IsInstantiated As Boolean
        Get
            Return _dispatchApprovedStatus_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchApprovedStatus As DispatchApprovedStatus.API
        Get
            If _dispatchApprovedStatus Is Nothing Then
                _dispatchApprovedStatus = New DispatchApprovedStatus.API(DBConnection.AppDbCredentials)
            End If

            _dispatchApprovedStatus_IsInstantiated = True
            Return _dispatchApprovedStatus
        End Get
    End Property
    ''' <summary>
    ''' Tracks only DispatchLoad. DispatchLoad_Cancel, _Dispatch, _List and _SimpleList each set
    ''' their own flag when read.
    ''' </summary>
    Public ReadOnly Property DispatchLoad_IsInstantiated As Boolean
        Get
            Return _dispatchLoad_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchLoad As DispatchLoad.API
        Get
            If _dispatchLoad Is Nothing Then
                _dispatchLoad = New DispatchLoad.API(DBConnection.AppDbCredentials)
            End If

            _dispatchLoad_IsInstantiated = True
            Return _dispatchLoad
        End Get
    End Property
    Public ReadOnly Property DispatchLoad_Cancel_IsInstantiated As Boolean
        Get
            Return _dispatchLoad_Cancel_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchLoad_Cancel As DispatchLoad_Cancel.API
        Get
            If _dispatchLoad_Cancel Is Nothing Then
                _dispatchLoad_Cancel = New DispatchLoad_Cancel.API(DBConnection.AppDbCredentials)
            End If

            _dispatchLoad_Cancel_IsInstantiated = True
            Return _dispatchLoad_Cancel
        End Get
    End Property
    Public ReadOnly Property DispatchLoad_Dispatch_IsInstantiated As Boolean
        Get
            Return _dispatchLoad_Dispatch_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchLoad_Dispatch As DispatchLoad_Dispatch.API
        Get
            If _dispatchLoad_Dispatch Is Nothing Then
                _dispatchLoad_Dispatch = New DispatchLoad_Dispatch.API(DBConnection.AppDbCredentials)
            End If

            _dispatchLoad_Dispatch_IsInstantiated = True
            Return _dispatchLoad_Dispatch
        End Get
    End Property
    Public ReadOnly Property DispatchLoad_List_IsInstantiated As Boolean
        Get
            Return _dispatchLoad_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchLoad_List As DispatchLoad_List.API
        Get
            If _dispatchLoad_List Is Nothing Then
                _dispatchLoad_List = New DispatchLoad_List.API(DBConnection.AppDbCredentials)
            End If

            _dispatchLoad_List_IsInstantiated = True
            Return _dispatchLoad_List
        End Get
    End Property
    Public ReadOnly Property DispatchLoad_SimpleList_IsInstantiated As Boolean
        Get
            Return _dispatchLoad_SimpleList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchLoad_SimpleList As DispatchLoad_SimpleList.API
        Get
            If _dispatchLoad_SimpleList Is Nothing Then
                _dispatchLoad_SimpleList = New DispatchLoad_SimpleList.API(DBConnection.AppDbCredentials)
            End If

            _dispatchLoad_SimpleList_IsInstantiated = True
            Return _dispatchLoad_SimpleList
        End Get
    End Property
    ''' <summary>
    ''' DispatchLoadOrder has its own helper and flag, separate from both DispatchLoad and
    ''' DispatchOrder.
    ''' </summary>
    Public ReadOnly Property DispatchLoadOrder_IsInstantiated As Boolean
        Get
            Return _dispatchLoadOrder_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchLoadOrder As DispatchLoadOrder.API
        Get
            If _dispatchLoadOrder Is Nothing Then
                _dispatchLoadOrder = New DispatchLoadOrder.API(DBConnection.AppDbCredentials)
            End If

            _dispatchLoadOrder_IsInstantiated = True
            Return _dispatchLoadOrder
        End Get
    End Property
    ''' <summary>
    ''' Reading this does not create DispatchLoadStatus.
    ''' </summary>
    Public ReadOnly Property DispatchLoadStatus_IsInstantiated As Boolean
        Get
            Return _dispatchLoadStatus_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchLoadStatus As DispatchLoadStatus.API
        Get
            If _dispatchLoadStatus Is Nothing Then
                _dispatchLoadStatus = New DispatchLoadStatus.API(DBConnection.AppDbCredentials)
            End If

            _dispatchLoadStatus_IsInstantiated = True
            Return _dispatchLoadStatus
        End Get
    End Property
    ''' <summary>
    ''' For example, reading DispatchOrder three times constructs one DispatchOrder.API and leaves
    ''' this flag True. Reading only this flag constructs none, and the flag stays False.
    ''' </summary>
    Public ReadOnly Property DispatchOrder_IsInstantiated As Boolean
        Get
            Return _dispatchOrder_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Every read after the first returns the same DispatchOrder.API, so state held inside that
    ''' helper is shared by all callers of this service instance.
    ''' </summary>
    Public ReadOnly Property DispatchOrder As DispatchOrder.API
        Get
            If _dispatchOrder Is Nothing Then
                _dispatchOrder = New DispatchOrder.API(DBConnection.AppDbCredentials)
            End If

            _dispatchOrder_IsInstantiated = True
            Return _dispatchOrder
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_AvailableToProcess_IsInstantiated As Boolean
        Get
            Return _dispatchOrder_AvailableToProcess_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_AvailableToProcess As DispatchOrder_AvailableToProcess.API
        Get
            If _dispatchOrder_AvailableToProcess Is Nothing Then
                _dispatchOrder_AvailableToProcess = New DispatchOrder_AvailableToProcess.API(DBConnection.AppDbCredentials)
            End If

            _dispatchOrder_AvailableToProcess_IsInstantiated = True
            Return _dispatchOrder_AvailableToProcess
        End Get
    End Property
    ''' <summary>
    ''' True only after DispatchOrder_ByDispatchLoadID has been read; reading DispatchLoad or
    ''' DispatchOrder does not set it.
    ''' </summary>
    Public ReadOnly Property DispatchOrder_ByDispatchLoadID_IsInstantiated As Boolean
        Get
            Return _dispatchOrder_ByDispatchLoadID_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_ByDispatchLoadID As DispatchOrder_ByDispatchLoadID.API
        Get
            If _dispatchOrder_ByDispatchLoadID Is Nothing Then
                _dispatchOrder_ByDispatchLoadID = New DispatchOrder_ByDispatchLoadID.API(DBConnection.AppDbCredentials)
            End If

            _dispatchOrder_ByDispatchLoadID_IsInstantiated = True
            Return _dispatchOrder_ByDispatchLoadID
        End Get
    End Property
    ''' <summary>
    ''' Reports without side effects; DispatchOrder_CalcTotals is built only by its own getter.
    ''' </summary>
    Public ReadOnly Property DispatchOrder_CalcTotals_IsInstantiated As Boolean
        Get
            Return _dispatchOrder_CalcTotals_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_CalcTotals As DispatchOrder_CalcTotals.API
        Get
            If _dispatchOrder_CalcTotals Is Nothing Then
                _dispatchOrder_CalcTotals = New DispatchOrder_CalcTotals.API(DBConnection.AppDbCredentials)
            End If

            _dispatchOrder_CalcTotals_IsInstantiated = True
            Return _dispatchOrder_CalcTotals
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_Cancel_IsInstantiated As Boolean
        Get
            Return _dispatchOrder_Cancel_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_Cancel As DispatchOrder_Cancel.API
        Get
            If _dispatchOrder_Cancel Is Nothing Then
                _dispatchOrder_Cancel = New DispatchOrder_Cancel.API(DBConnection.AppDbCredentials)
            End If

            _dispatchOrder_Cancel_IsInstantiated = True
            Return _dispatchOrder_Cancel
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_Complete_IsInstantiated As Boolean
        Get
            Return _dispatchOrder_Complete_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_Complete As DispatchOrder_Complete.API
        Get
            If _dispatchOrder_Complete Is Nothing Then
                _dispatchOrder_Complete = New DispatchOrder_Complete.API(DBConnection.AppDbCredentials)
            End If

            _dispatchOrder_Complete_IsInstantiated = True
            Return _dispatchOrder_Complete
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_DispatchList_IsInstantiated As Boolean
        Get
            Return _dispatchOrder_DispatchList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_DispatchList As DispatchOrder_DispatchList.API
        Get
            If _dispatchOrder_DispatchList Is Nothing Then
                _dispatchOrder_DispatchList = New DispatchOrder_DispatchList.API(DBConnection.AppDbCredentials)
            End If

            _dispatchOrder_DispatchList_IsInstantiated = True
            Return _dispatchOrder_DispatchList
        End Get
    End Property
    ''' <summary>
    ''' Reading this does not create DispatchOrder_InvalidImport.
    ''' </summary>
    Public ReadOnly Property DispatchOrder_InvalidImport_IsInstantiated As Boolean
        Get
            Return _dispatchOrder_InvalidImport_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_InvalidImport As DispatchOrder_InvalidImport.API
        Get
            If _dispatchOrder_InvalidImport Is Nothing Then
                _dispatchOrder_InvalidImport = New DispatchOrder_InvalidImport.API(DBConnection.AppDbCredentials)
            End If

            _dispatchOrder_InvalidImport_IsInstantiated = True
            Return _dispatchOrder_InvalidImport
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_IsUpdated_IsInstantiated As Boolean
        Get
            Return _dispatchOrder_IsUpdated_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_IsUpdated As DispatchOrder_IsUpdated.API
        Get
            If _dispatchOrder_IsUpdated Is Nothing Then
                _dispatchOrder_IsUpdated = New DispatchOrder_IsUpdated.API(DBConnection.AppDbCredentials)
            End If

            _dispatchOrder_IsUpdated_IsInstantiated = True
            Return _dispatchOrder_IsUpdated
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_List_IsInstantiated As Boolean
        Get
            Return _dispatchOrder_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_List As DispatchOrder_List.API
        Get
            If _dispatchOrder_List Is Nothing Then
                _dispatchOrder_List = New DispatchOrder_List.API(DBConnection.AppDbCredentials)
            End If

            _dispatchOrder_List_IsInstantiated = True
            Return _dispatchOrder_List
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_SimpleList_IsInstantiated As Boolean
        Get
            Return _dispatchOrder_SimpleList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_SimpleList As DispatchOrder_SimpleList.API
        Get
            If _dispatchOrder_SimpleList Is Nothing Then
                _dispatchOrder_SimpleList = New DispatchOrder_SimpleList.API(DBConnection.AppDbCredentials)
            End If

            _dispatchOrder_SimpleList_IsInstantiated = True
            Return _dispatchOrder_SimpleList
        End Get
    End Property
    ''' <summary>
    ''' Reports only; reading this property creates nothing.
    ''' </summary>
    Public ReadOnly Property DispatchOrder_StockCageValidate_IsInstantiated As Boolean
        Get
            Return _dispatchOrder_StockCageValidate_IsInstantiated
        End Get
    End Property
#End Region

	End Class
