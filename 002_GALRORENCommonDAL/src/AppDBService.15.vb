Imports GALROREN.Common

Partial Public Class AppDBService

#Region "Silo Instances"

    ''' <summary>
    ''' Reading this property also marks the accessor as used through
    ''' _repatAssetAction_ValidImport_IsInstantiated, as the properties below do.
    ''' </summary>
    Public ReadOnly Property RepatAssetAction_ValidImport As GALROREN.Common.DAL.Silos.RepatAssetAction_ValidImport.API
        Get
            ' DBConnection.AppDbCredentials is read only here, while the field is still
            ' Nothing. Later reads return the cached accessor without reading the credentials
            ' again. If the constructor throws, the field stays Nothing and the next read
            ' tries again.
            If _repatAssetAction_ValidImport Is Nothing Then _repatAssetAction_ValidImport = New GALROREN.Common.DAL.Silos.RepatAssetAction_ValidImport.API(DBConnection.AppDbCredentials)
            ' The flag is set on every read, not only on the read that builds the accessor. It
            ' is set only after construction succeeded, so a failed constructor leaves it
            ' unchanged.
            _repatAssetAction_ValidImport_IsInstantiated = True
            Return _repatAssetAction_ValidImport
        End Get
    End Property

    ''' <summary>
    ''' This field is Shared, unlike the accessor field below. Once any AppDBService instance
    ''' has read RepatAssetActionFile, it stays True for the rest of the process, and nothing
    ''' here resets it. So True does not mean this instance holds an accessor.
    ''' </summary>
    Private Shared _repatAssetActionFile_IsInstantiated As Boolean
    ''' <summary>
    ''' This is an instance property over a Shared field, so every instance reports the same
    ''' value.
    ''' </summary>
    Public ReadOnly Property RepatAssetActionFile_IsInstantiated As Boolean
        Get
            Return _repatAssetActionFile_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property RepatAssetActionFile As GALROREN.Common.DAL.Silos.RepatAssetActionFile.API
        Get
            ' The accessor is built once per instance with the current
            ' DBConnection.AppDbCredentials.
            If _repatAssetActionFile Is Nothing Then _repatAssetActionFile = New GALROREN.Common.DAL.Silos.RepatAssetActionFile.API(DBConnection.AppDbCredentials)
            ' The flag is set after the accessor exists, so an exception from the constructor
            ' leaves it False.
            _repatAssetActionFile_IsInstantiated = True
            Return _repatAssetActionFile
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It becomes True after the first read of
    ''' RepatAssetActionImport_Delete on any instance and is never reset here.
    ''' </summary>
    Private Shared _repatAssetActionImport_Delete_IsInstantiated As Boolean
    Public ReadOnly Property RepatAssetActionImport_Delete_IsInstantiated As Boolean
        Get
            Return _repatAssetActionImport_Delete_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property RepatAssetActionImport_Delete As GALROREN.Common.DAL.Silos.RepatAssetActionImport_Delete.API
        Get
            ' The accessor is created on first read only, and later reads reuse it.
            If _repatAssetActionImport_Delete Is Nothing Then _repatAssetActionImport_Delete = New GALROREN.Common.DAL.Silos.RepatAssetActionImport_Delete.API(DBConnection.AppDbCredentials)
            _repatAssetActionImport_Delete_IsInstantiated = True
            Return _repatAssetActionImport_Delete
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once RepatAssetActionImport_DeleteInvalid has been
    ''' read anywhere in the process.
    ''' </summary>
    Private Shared _repatAssetActionImport_DeleteInvalid_IsInstantiated As Boolean
    Public ReadOnly Property RepatAssetActionImport_DeleteInvalid_IsInstantiated As Boolean
        Get
            Return _repatAssetActionImport_DeleteInvalid_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property RepatAssetActionImport_DeleteInvalid As GALROREN.Common.DAL.Silos.RepatAssetActionImport_DeleteInvalid.API
        Get
            ' The same lazy build applies: credentials are taken when the field is Nothing and
            ' not again.
            If _repatAssetActionImport_DeleteInvalid Is Nothing Then _repatAssetActionImport_DeleteInvalid = New GALROREN.Common.DAL.Silos.RepatAssetActionImport_DeleteInvalid.API(DBConnection.AppDbCredentials)
            _repatAssetActionImport_DeleteInvalid_IsInstantiated = True
            Return _repatAssetActionImport_DeleteInvalid
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once RepatAssetActionImport_Validate has been read
    ''' on any instance.
    ''' </summary>
    Private Shared _repatAssetActionImport_Validate_IsInstantiated As Boolean
    Public ReadOnly Property RepatAssetActionImport_Validate_IsInstantiated As Boolean
        Get
            Return _repatAssetActionImport_Validate_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property RepatAssetActionImport_Validate As GALROREN.Common.DAL.Silos.RepatAssetActionImport_Validate.API
        Get
            ' A thrown constructor leaves both this field and the flag unset, so the next read
            ' retries.
            If _repatAssetActionImport_Validate Is Nothing Then _repatAssetActionImport_Validate = New GALROREN.Common.DAL.Silos.RepatAssetActionImport_Validate.API(DBConnection.AppDbCredentials)
            _repatAssetActionImport_Validate_IsInstantiated = True
            Return _repatAssetActionImport_Validate
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True after the first read of
    ''' RepatAssetAllOwner_RecipientList anywhere.
    ''' </summary>
    Private Shared _repatAssetAllOwner_RecipientList_IsInstantiated As Boolean
    Public ReadOnly Property RepatAssetAllOwner_RecipientList_IsInstantiated As Boolean
        Get
            Return _repatAssetAllOwner_RecipientList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property RepatAssetAllOwner_RecipientList As GALROREN.Common.DAL.Silos.RepatAssetAllOwner_RecipientList.API
        Get
            If _repatAssetAllOwner_RecipientList Is Nothing Then _repatAssetAllOwner_RecipientList = New GALROREN.Common.DAL.Silos.RepatAssetAllOwner_RecipientList.API(DBConnection.AppDbCredentials)
            _repatAssetAllOwner_RecipientList_IsInstantiated = True
            Return _repatAssetAllOwner_RecipientList
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It stays True after RepatAssetDecision is first read on any
    ''' instance.
    ''' </summary>
    Private Shared _repatAssetDecision_IsInstantiated As Boolean
    Public ReadOnly Property RepatAssetDecision_IsInstantiated As Boolean
        Get
            Return _repatAssetDecision_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property RepatAssetDecision As GALROREN.Common.DAL.Silos.RepatAssetDecision.API
        Get
            If _repatAssetDecision Is Nothing Then _repatAssetDecision = New GALROREN.Common.DAL.Silos.RepatAssetDecision.API(DBConnection.AppDbCredentials)
            _repatAssetDecision_IsInstantiated = True
            Return _repatAssetDecision
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once RepatAssetStatus has been read anywhere in the
    ''' process.
    ''' </summary>
    Private Shared _repatAssetStatus_IsInstantiated As Boolean
    Public ReadOnly Property RepatAssetStatus_IsInstantiated As Boolean
        Get
            Return _repatAssetStatus_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property RepatAssetStatus As GALROREN.Common.DAL.Silos.RepatAssetStatus.API
        Get
            If _repatAssetStatus Is Nothing Then _repatAssetStatus = New GALROREN.Common.DAL.Silos.RepatAssetStatus.API(DBConnection.AppDbCredentials)
            _repatAssetStatus_IsInstantiated = True
            Return _repatAssetStatus
        End Get
    End Property

    ''' <summary>
    ''' This flag belongs to the ReportFile accessor only. ReportFile_IsActive has its own flag
    ''' at _reportFile_IsActive_IsInstantiated, and reading one does not set the other.
    ''' </summary>
    Private Shared _reportFile_IsInstantiated As Boolean
    Public ReadOnly Property ReportFile_IsInstantiated As Boolean
        Get
            Return _reportFile_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ReportFile As GALROREN.Common.DAL.Silos.ReportFile.API
        Get
            ' A cached ReportFile accessor is reused on every later read of this instance.
            If _reportFile Is Nothing Then _reportFile = New GALROREN.Common.DAL.Silos.ReportFile.API(DBConnection.AppDbCredentials)
            _reportFile_IsInstantiated = True
            Return _reportFile
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once ReportFile_FileRefID has been read anywhere.
    ''' </summary>
    Private Shared _reportFile_FileRefID_IsInstantiated As Boolean
    Public ReadOnly Property ReportFile_FileRefID_IsInstantiated As Boolean
        Get
            Return _reportFile_FileRefID_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ReportFile_FileRefID As GALROREN.Common.DAL.Silos.ReportFile_FileRefID.API
        Get
            If _reportFile_FileRefID Is Nothing Then _reportFile_FileRefID = New GALROREN.Common.DAL.Silos.ReportFile_FileRefID.API(DBConnection.AppDbCredentials)
            _reportFile_FileRefID_IsInstantiated = True
            Return _reportFile_FileRefID
        End Get
    End Property

    ''' <summary>
    ''' This flag tracks the ReportFile_IsActive accessor. Its name ends in
    ''' IsActive_IsInstantiated and it is unrelated to any active state of a report file.
    ''' </summary>
    Private Shared _reportFile_IsActive_IsInstantiated As Boolean
    Public ReadOnly Property ReportFile_IsActive_IsInstantiated As Boolean
        Get
            Return _reportFile_IsActive_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ReportFile_IsActive As GALROREN.Common.DAL.Silos.ReportFile_IsActive.API
        Get
            If _reportFile_IsActive Is Nothing Then _reportFile_IsActive = New GALROREN.Common.DAL.Silos.ReportFile_IsActive.API(DBConnection.AppDbCredentials)
            _reportFile_IsActive_IsInstantiated = True
            Return _reportFile_IsActive
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once ReportFile_Pending has been read on any
    ''' instance.
    ''' </summary>
    Private Shared _reportFile_Pending_IsInstantiated As Boolean
    Public ReadOnly Property ReportFile_Pending_IsInstantiated As Boolean
        Get
            Return _reportFile_Pending_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ReportFile_Pending As GALROREN.Common.DAL.Silos.ReportFile_Pending.API
        Get
            If _reportFile_Pending Is Nothing Then _reportFile_Pending = New GALROREN.Common.DAL.Silos.ReportFile_Pending.API(DBConnection.AppDbCredentials)
            _reportFile_Pending_IsInstantiated = True
            Return _reportFile_Pending
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once ReportFile_Refresh has been read anywhere.
    ''' </summary>
    Private Shared _reportFile_Refresh_IsInstantiated As Boolean
    Public ReadOnly Property ReportFile_Refresh_IsInstantiated As Boolean
        Get
            Return _reportFile_Refresh_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ReportFile_Refresh As GALROREN.Common.DAL.Silos.ReportFile_Refresh.API
        Get
            If _reportFile_Refresh Is Nothing Then _reportFile_Refresh = New GALROREN.Common.DAL.Silos.ReportFile_Refresh.API(DBConnection.AppDbCredentials)
            _reportFile_Refresh_IsInstantiated = True
            Return _reportFile_Refresh
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once ReportType has been read on any instance.
    ''' </summary>
    Private Shared _reportType_IsInstantiated As Boolean
    Public ReadOnly Property ReportType_IsInstantiated As Boolean
        Get
            Return _reportType_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ReportType As GALROREN.Common.DAL.Silos.ReportType.API
        Get
            If _reportType Is Nothing Then _reportType = New GALROREN.Common.DAL.Silos.ReportType.API(DBConnection.AppDbCredentials)
            _reportType_IsInstantiated = True
            Return _reportType
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once ReturnReason has been read anywhere.
    ''' </summary>
    Private Shared _returnReason_IsInstantiated As Boolean
    Public ReadOnly Property ReturnReason_IsInstantiated As Boolean
        Get
            Return _returnReason_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ReturnReason As GALROREN.Common.DAL.Silos.ReturnReason.API
        Get
            If _returnReason Is Nothing Then _returnReason = New GALROREN.Common.DAL.Silos.ReturnReason.API(DBConnection.AppDbCredentials)
            _returnReason_IsInstantiated = True
            Return _returnReason
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once RevokeAndGrant has been read on any instance.
    ''' </summary>
    Private Shared _revokeAndGrant_IsInstantiated As Boolean
    Public ReadOnly Property RevokeAndGrant_IsInstantiated As Boolean
        Get
            Return _revokeAndGrant_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property RevokeAndGrant As GALROREN.Common.DAL.Silos.RevokeAndGrant.API
        Get
            If _revokeAndGrant Is Nothing Then _revokeAndGrant = New GALROREN.Common.DAL.Silos.RevokeAndGrant.API(DBConnection.AppDbCredentials)
            _revokeAndGrant_IsInstantiated = True
            Return _revokeAndGrant
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once RowSecurity has been read anywhere.
    ''' </summary>
    Private Shared _rowSecurity_IsInstantiated As Boolean
    Public ReadOnly Property RowSecurity_IsInstantiated As Boolean
        Get
            Return _rowSecurity_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property RowSecurity As GALROREN.Common.DAL.Silos.RowSecurity.API
        Get
            If _rowSecurity Is Nothing Then _rowSecurity = New GALROREN.Common.DAL.Silos.RowSecurity.API(DBConnection.AppDbCredentials)
            _rowSecurity_IsInstantiated = True
            Return _rowSecurity
        End Get
    End Property

    ''' <summary>
    ''' This flag covers the SalesOrder accessor alone. Each SalesOrder_ variant below keeps its
    ''' own Shared flag and its own cached instance.
    ''' </summary>
    Private Shared _salesOrder_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrder_IsInstantiated As Boolean
        Get
            Return _salesOrder_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder As GALROREN.Common.DAL.Silos.SalesOrder.API
        Get
            ' SalesOrder and the SalesOrder_ accessors below are separate objects, each built
            ' from DBConnection.AppDbCredentials on its own first read.
            If _salesOrder Is Nothing Then _salesOrder = New GALROREN.Common.DAL.Silos.SalesOrder.API(DBConnection.AppDbCredentials)
            _salesOrder_IsInstantiated = True
            Return _salesOrder
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrder_Add has been read anywhere.
    ''' </summary>
    Private Shared _salesOrder_Add_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrder_Add_IsInstantiated As Boolean
        Get
            Return _salesOrder_Add_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_Add As GALROREN.Common.DAL.Silos.SalesOrder_Add.API
        Get
            If _salesOrder_Add Is Nothing Then _salesOrder_Add = New GALROREN.Common.DAL.Silos.SalesOrder_Add.API(DBConnection.AppDbCredentials)
            _salesOrder_Add_IsInstantiated = True
            Return _salesOrder_Add
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrder_CalcTotals has been read on any
    ''' instance.
    ''' </summary>
    Private Shared _salesOrder_CalcTotals_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrder_CalcTotals_IsInstantiated As Boolean
        Get
            Return _salesOrder_CalcTotals_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_CalcTotals As GALROREN.Common.DAL.Silos.SalesOrder_CalcTotals.API
        Get
            If _salesOrder_CalcTotals Is Nothing Then _salesOrder_CalcTotals = New GALROREN.Common.DAL.Silos.SalesOrder_CalcTotals.API(DBConnection.AppDbCredentials)
            _salesOrder_CalcTotals_IsInstantiated = True
            Return _salesOrder_CalcTotals
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrder_Cancel has been read anywhere.
    ''' </summary>
    Private Shared _salesOrder_Cancel_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrder_Cancel_IsInstantiated As Boolean
        Get
            Return _salesOrder_Cancel_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_Cancel As GALROREN.Common.DAL.Silos.SalesOrder_Cancel.API
        Get
            If _salesOrder_Cancel Is Nothing Then _salesOrder_Cancel = New GALROREN.Common.DAL.Silos.SalesOrder_Cancel.API(DBConnection.AppDbCredentials)
            _salesOrder_Cancel_IsInstantiated = True
            Return _salesOrder_Cancel
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrder_CheckIn has been read on any
    ''' instance.
    ''' </summary>
    Private Shared _salesOrder_CheckIn_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrder_CheckIn_IsInstantiated As Boolean
        Get
            Return _salesOrder_CheckIn_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_CheckIn As GALROREN.Common.DAL.Silos.SalesOrder_CheckIn.API
        Get
            If _salesOrder_CheckIn Is Nothing Then _salesOrder_CheckIn = New GALROREN.Common.DAL.Silos.SalesOrder_CheckIn.API(DBConnection.AppDbCredentials)
            _salesOrder_CheckIn_IsInstantiated = True
            Return _salesOrder_CheckIn
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrder_Confirm has been read anywhere.
    ''' </summary>
    Private Shared _salesOrder_Confirm_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrder_Confirm_IsInstantiated As Boolean
        Get
            Return _salesOrder_Confirm_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_Confirm As GALROREN.Common.DAL.Silos.SalesOrder_Confirm.API
        Get
            If _salesOrder_Confirm Is Nothing Then _salesOrder_Confirm = New GALROREN.Common.DAL.Silos.SalesOrder_Confirm.API(DBConnection.AppDbCredentials)
            _salesOrder_Confirm_IsInstantiated = True
            Return _salesOrder_Confirm
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrder_ConsignmentRecipientList has been
    ''' read on any instance.
    ''' </summary>
    Private Shared _salesOrder_ConsignmentRecipientList_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrder_ConsignmentRecipientList_IsInstantiated As Boolean
        Get
            Return _salesOrder_ConsignmentRecipientList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_ConsignmentRecipientList As GALROREN.Common.DAL.Silos.SalesOrder_ConsignmentRecipientList.API
        Get
            If _salesOrder_ConsignmentRecipientList Is Nothing Then _salesOrder_ConsignmentRecipientList = New GALROREN.Common.DAL.Silos.SalesOrder_ConsignmentRecipientList.API(DBConnection.AppDbCredentials)
            _salesOrder_ConsignmentRecipientList_IsInstantiated = True
            Return _salesOrder_ConsignmentRecipientList
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrder_Delivery has been read anywhere.
    ''' </summary>
    Private Shared _salesOrder_Delivery_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrder_Delivery_IsInstantiated As Boolean
        Get
            Return _salesOrder_Delivery_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_Delivery As GALROREN.Common.DAL.Silos.SalesOrder_Delivery.API
        Get
            If _salesOrder_Delivery Is Nothing Then _salesOrder_Delivery = New GALROREN.Common.DAL.Silos.SalesOrder_Delivery.API(DBConnection.AppDbCredentials)
            _salesOrder_Delivery_IsInstantiated = True
            Return _salesOrder_Delivery
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrder_DisposalReportSent has been read on
    ''' any instance.
    ''' </summary>
    Private Shared _salesOrder_DisposalReportSent_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrder_DisposalReportSent_IsInstantiated As Boolean
        Get
            Return _salesOrder_DisposalReportSent_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_DisposalReportSent As GALROREN.Common.DAL.Silos.SalesOrder_DisposalReportSent.API
        Get
            If _salesOrder_DisposalReportSent Is Nothing Then _salesOrder_DisposalReportSent = New GALROREN.Common.DAL.Silos.SalesOrder_DisposalReportSent.API(DBConnection.AppDbCredentials)
            _salesOrder_DisposalReportSent_IsInstantiated = True
            Return _salesOrder_DisposalReportSent
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrder_List has been read anywhere.
    ''' </summary>
    Private Shared _salesOrder_List_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrder_List_IsInstantiated As Boolean
        Get
            Return _salesOrder_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_List As GALROREN.Common.DAL.Silos.SalesOrder_List.API
        Get
            If _salesOrder_List Is Nothing Then _salesOrder_List = New GALROREN.Common.DAL.Silos.SalesOrder_List.API(DBConnection.AppDbCredentials)
            _salesOrder_List_IsInstantiated = True
            Return _salesOrder_List
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrder_OriginatorRecipientList has been
    ''' read on any instance.
    ''' </summary>
    Private Shared _salesOrder_OriginatorRecipientList_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrder_OriginatorRecipientList_IsInstantiated As Boolean
        Get
            Return _salesOrder_OriginatorRecipientList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_OriginatorRecipientList As GALROREN.Common.DAL.Silos.SalesOrder_OriginatorRecipientList.API
        Get
            If _salesOrder_OriginatorRecipientList Is Nothing Then _salesOrder_OriginatorRecipientList = New GALROREN.Common.DAL.Silos.SalesOrder_OriginatorRecipientList.API(DBConnection.AppDbCredentials)
            _salesOrder_OriginatorRecipientList_IsInstantiated = True
            Return _salesOrder_OriginatorRecipientList
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrder_Overnight has been read anywhere.
    ''' </summary>
    Private Shared _salesOrder_Overnight_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrder_Overnight_IsInstantiated As Boolean
        Get
            Return _salesOrder_Overnight_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_Overnight As GALROREN.Common.DAL.Silos.SalesOrder_Overnight.API
        Get
            If _salesOrder_Overnight Is Nothing Then _salesOrder_Overnight = New GALROREN.Common.DAL.Silos.SalesOrder_Overnight.API(DBConnection.AppDbCredentials)
            _salesOrder_Overnight_IsInstantiated = True
            Return _salesOrder_Overnight
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrder_Refresh has been read on any
    ''' instance.
    ''' </summary>
    Private Shared _salesOrder_Refresh_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrder_Refresh_IsInstantiated As Boolean
        Get
            Return _salesOrder_Refresh_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_Refresh As GALROREN.Common.DAL.Silos.SalesOrder_Refresh.API
        Get
            If _salesOrder_Refresh Is Nothing Then _salesOrder_Refresh = New GALROREN.Common.DAL.Silos.SalesOrder_Refresh.API(DBConnection.AppDbCredentials)
            _salesOrder_Refresh_IsInstantiated = True
            Return _salesOrder_Refresh
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrder_RepatriationReportSent has been read
    ''' anywhere.
    ''' </summary>
    Private Shared _salesOrder_RepatriationReportSent_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrder_RepatriationReportSent_IsInstantiated As Boolean
        Get
            Return _salesOrder_RepatriationReportSent_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_RepatriationReportSent As GALROREN.Common.DAL.Silos.SalesOrder_RepatriationReportSent.API
        Get
            If _salesOrder_RepatriationReportSent Is Nothing Then _salesOrder_RepatriationReportSent = New GALROREN.Common.DAL.Silos.SalesOrder_RepatriationReportSent.API(DBConnection.AppDbCredentials)
            _salesOrder_RepatriationReportSent_IsInstantiated = True
            Return _salesOrder_RepatriationReportSent
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrder_Report has been read on any
    ''' instance.
    ''' </summary>
    Private Shared _salesOrder_Report_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrder_Report_IsInstantiated As Boolean
        Get
            Return _salesOrder_Report_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_Report As GALROREN.Common.DAL.Silos.SalesOrder_Report.API
        Get
            If _salesOrder_Report Is Nothing Then _salesOrder_Report = New GALROREN.Common.DAL.Silos.SalesOrder_Report.API(DBConnection.AppDbCredentials)
            _salesOrder_Report_IsInstantiated = True
            Return _salesOrder_Report
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrder_SalesOrderLoadID has been read
    ''' anywhere.
    ''' </summary>
    Private Shared _salesOrder_SalesOrderLoadID_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrder_SalesOrderLoadID_IsInstantiated As Boolean
        Get
            Return _salesOrder_SalesOrderLoadID_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_SalesOrderLoadID As GALROREN.Common.DAL.Silos.SalesOrder_SalesOrderLoadID.API
        Get
            If _salesOrder_SalesOrderLoadID Is Nothing Then _salesOrder_SalesOrderLoadID = New GALROREN.Common.DAL.Silos.SalesOrder_SalesOrderLoadID.API(DBConnection.AppDbCredentials)
            _salesOrder_SalesOrderLoadID_IsInstantiated = True
            Return _salesOrder_SalesOrderLoadID
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrder_SalesOrderLoadList has been read on
    ''' any instance.
    ''' </summary>
    Private Shared _salesOrder_SalesOrderLoadList_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrder_SalesOrderLoadList_IsInstantiated As Boolean
        Get
            Return _salesOrder_SalesOrderLoadList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_SalesOrderLoadList As GALROREN.Common.DAL.Silos.SalesOrder_SalesOrderLoadList.API
        Get
            If _salesOrder_SalesOrderLoadList Is Nothing Then _salesOrder_SalesOrderLoadList = New GALROREN.Common.DAL.Silos.SalesOrder_SalesOrderLoadList.API(DBConnection.AppDbCredentials)
            _salesOrder_SalesOrderLoadList_IsInstantiated = True
            Return _salesOrder_SalesOrderLoadList
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrder_Search has been read anywhere.
    ''' </summary>
    Private Shared _salesOrder_Search_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrder_Search_IsInstantiated As Boolean
        Get
            Return _salesOrder_Search_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_Search As GALROREN.Common.DAL.Silos.SalesOrder_Search.API
        Get
            If _salesOrder_Search Is Nothing Then _salesOrder_Search = New GALROREN.Common.DAL.Silos.SalesOrder_Search.API(DBConnection.AppDbCredentials)
            _salesOrder_Search_IsInstantiated = True
            Return _salesOrder_Search
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrder_TriageConsignmentReportSent has been
    ''' read on any instance.
    ''' </summary>
    Private Shared _salesOrder_TriageConsignmentReportSent_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrder_TriageConsignmentReportSent_IsInstantiated As Boolean
        Get
            Return _salesOrder_TriageConsignmentReportSent_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_TriageConsignmentReportSent As GALROREN.Common.DAL.Silos.SalesOrder_TriageConsignmentReportSent.API
        Get
            If _salesOrder_TriageConsignmentReportSent Is Nothing Then _salesOrder_TriageConsignmentReportSent = New GALROREN.Common.DAL.Silos.SalesOrder_TriageConsignmentReportSent.API(DBConnection.AppDbCredentials)
            _salesOrder_TriageConsignmentReportSent_IsInstantiated = True
            Return _salesOrder_TriageConsignmentReportSent
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrder_TriageOriginatorReportSent has been
    ''' read anywhere.
    ''' </summary>
    Private Shared _salesOrder_TriageOriginatorReportSent_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrder_TriageOriginatorReportSent_IsInstantiated As Boolean
        Get
            Return _salesOrder_TriageOriginatorReportSent_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_TriageOriginatorReportSent As GALROREN.Common.DAL.Silos.SalesOrder_TriageOriginatorReportSent.API
        Get
            If _salesOrder_TriageOriginatorReportSent Is Nothing Then _salesOrder_TriageOriginatorReportSent = New GALROREN.Common.DAL.Silos.SalesOrder_TriageOriginatorReportSent.API(DBConnection.AppDbCredentials)
            _salesOrder_TriageOriginatorReportSent_IsInstantiated = True
            Return _salesOrder_TriageOriginatorReportSent
        End Get
    End Property

    ''' <summary>
    ''' This flag covers SalesOrderAssetType only. SalesOrderAssetType_List is tracked
    ''' separately.
    ''' </summary>
    Private Shared _salesOrderAssetType_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrderAssetType_IsInstantiated As Boolean
        Get
            Return _salesOrderAssetType_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderAssetType As GALROREN.Common.DAL.Silos.SalesOrderAssetType.API
        Get
            If _salesOrderAssetType Is Nothing Then _salesOrderAssetType = New GALROREN.Common.DAL.Silos.SalesOrderAssetType.API(DBConnection.AppDbCredentials)
            _salesOrderAssetType_IsInstantiated = True
            Return _salesOrderAssetType
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrderAssetType_List has been read on any
    ''' instance.
    ''' </summary>
    Private Shared _salesOrderAssetType_List_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrderAssetType_List_IsInstantiated As Boolean
        Get
            Return _salesOrderAssetType_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderAssetType_List As GALROREN.Common.DAL.Silos.SalesOrderAssetType_List.API
        Get
            If _salesOrderAssetType_List Is Nothing Then _salesOrderAssetType_List = New GALROREN.Common.DAL.Silos.SalesOrderAssetType_List.API(DBConnection.AppDbCredentials)
            _salesOrderAssetType_List_IsInstantiated = True
            Return _salesOrderAssetType_List
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrderFile has been read anywhere.
    ''' </summary>
    Private Shared _salesOrderFile_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrderFile_IsInstantiated As Boolean
        Get
            Return _salesOrderFile_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderFile As GALROREN.Common.DAL.Silos.SalesOrderFile.API
        Get
            If _salesOrderFile Is Nothing Then _salesOrderFile = New GALROREN.Common.DAL.Silos.SalesOrderFile.API(DBConnection.AppDbCredentials)
            _salesOrderFile_IsInstantiated = True
            Return _salesOrderFile
        End Get
    End Property

    ''' <summary>
    ''' This flag covers the SalesOrderLine accessor alone. Each SalesOrderLine_ accessor below
    ''' has its own flag and cache.
    ''' </summary>
    Private Shared _salesOrderLine_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrderLine_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine As GALROREN.Common.DAL.Silos.SalesOrderLine.API
        Get
            ' SalesOrderLine and the SalesOrderLine_ accessors are separate objects, and
            ' reading one never builds another.
            If _salesOrderLine Is Nothing Then _salesOrderLine = New GALROREN.Common.DAL.Silos.SalesOrderLine.API(DBConnection.AppDbCredentials)
            _salesOrderLine_IsInstantiated = True
            Return _salesOrderLine
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrderLine_AdditionalAsset_ReportList has
    ''' been read anywhere.
    ''' </summary>
    Private Shared _salesOrderLine_AdditionalAsset_ReportList_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrderLine_AdditionalAsset_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_AdditionalAsset_ReportList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_AdditionalAsset_ReportList As GALROREN.Common.DAL.Silos.SalesOrderLine_AdditionalAsset_ReportList.API
        Get
            If _salesOrderLine_AdditionalAsset_ReportList Is Nothing Then _salesOrderLine_AdditionalAsset_ReportList = New GALROREN.Common.DAL.Silos.SalesOrderLine_AdditionalAsset_ReportList.API(DBConnection.AppDbCredentials)
            _salesOrderLine_AdditionalAsset_ReportList_IsInstantiated = True
            Return _salesOrderLine_AdditionalAsset_ReportList
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrderLine_ApproveAllForDestruction has
    ''' been read on any instance.
    ''' </summary>
    Private Shared _salesOrderLine_ApproveAllForDestruction_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrderLine_ApproveAllForDestruction_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ApproveAllForDestruction_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_ApproveAllForDestruction As GALROREN.Common.DAL.Silos.SalesOrderLine_ApproveAllForDestruction.API
        Get
            If _salesOrderLine_ApproveAllForDestruction Is Nothing Then _salesOrderLine_ApproveAllForDestruction = New GALROREN.Common.DAL.Silos.SalesOrderLine_ApproveAllForDestruction.API(DBConnection.AppDbCredentials)
            _salesOrderLine_ApproveAllForDestruction_IsInstantiated = True
            Return _salesOrderLine_ApproveAllForDestruction
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrderLine_ApproveAllForDispatch has been
    ''' read anywhere.
    ''' </summary>
    Private Shared _salesOrderLine_ApproveAllForDispatch_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrderLine_ApproveAllForDispatch_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ApproveAllForDispatch_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_ApproveAllForDispatch As GALROREN.Common.DAL.Silos.SalesOrderLine_ApproveAllForDispatch.API
        Get
            If _salesOrderLine_ApproveAllForDispatch Is Nothing Then _salesOrderLine_ApproveAllForDispatch = New GALROREN.Common.DAL.Silos.SalesOrderLine_ApproveAllForDispatch.API(DBConnection.AppDbCredentials)
            _salesOrderLine_ApproveAllForDispatch_IsInstantiated = True
            Return _salesOrderLine_ApproveAllForDispatch
        End Get
    End Property

    ''' <summary>
    ''' This is distinct from the ApproveAllForDispatch flag above. Each accessor is tracked
    ''' separately.
    ''' </summary>
    Private Shared _salesOrderLine_ApproveDispatch_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrderLine_ApproveDispatch_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ApproveDispatch_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_ApproveDispatch As GALROREN.Common.DAL.Silos.SalesOrderLine_ApproveDispatch.API
        Get
            If _salesOrderLine_ApproveDispatch Is Nothing Then _salesOrderLine_ApproveDispatch = New GALROREN.Common.DAL.Silos.SalesOrderLine_ApproveDispatch.API(DBConnection.AppDbCredentials)
            _salesOrderLine_ApproveDispatch_IsInstantiated = True
            Return _salesOrderLine_ApproveDispatch
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrderLine_AssetMatchTypeID has been read
    ''' anywhere.
    ''' </summary>
    Private Shared _salesOrderLine_AssetMatchTypeID_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrderLine_AssetMatchTypeID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_AssetMatchTypeID_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_AssetMatchTypeID As GALROREN.Common.DAL.Silos.SalesOrderLine_AssetMatchTypeID.API
        Get
            If _salesOrderLine_AssetMatchTypeID Is Nothing Then _salesOrderLine_AssetMatchTypeID = New GALROREN.Common.DAL.Silos.SalesOrderLine_AssetMatchTypeID.API(DBConnection.AppDbCredentials)
            _salesOrderLine_AssetMatchTypeID_IsInstantiated = True
            Return _salesOrderLine_AssetMatchTypeID
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrderLine_AssetReportStatusID has been
    ''' read on any instance.
    ''' </summary>
    Private Shared _salesOrderLine_AssetReportStatusID_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrderLine_AssetReportStatusID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_AssetReportStatusID_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_AssetReportStatusID As GALROREN.Common.DAL.Silos.SalesOrderLine_AssetReportStatusID.API
        Get
            If _salesOrderLine_AssetReportStatusID Is Nothing Then _salesOrderLine_AssetReportStatusID = New GALROREN.Common.DAL.Silos.SalesOrderLine_AssetReportStatusID.API(DBConnection.AppDbCredentials)
            _salesOrderLine_AssetReportStatusID_IsInstantiated = True
            Return _salesOrderLine_AssetReportStatusID
        End Get
    End Property

    ''' <summary>
    ''' This is tracked apart from SalesOrderLine_AssetSerialNoList. Reading one leaves the
    ''' other's flag unchanged.
    ''' </summary>
    Private Shared _salesOrderLine_AssetSerialNo_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrderLine_AssetSerialNo_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_AssetSerialNo_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_AssetSerialNo As GALROREN.Common.DAL.Silos.SalesOrderLine_AssetSerialNo.API
        Get
            If _salesOrderLine_AssetSerialNo Is Nothing Then _salesOrderLine_AssetSerialNo = New GALROREN.Common.DAL.Silos.SalesOrderLine_AssetSerialNo.API(DBConnection.AppDbCredentials)
            _salesOrderLine_AssetSerialNo_IsInstantiated = True
            Return _salesOrderLine_AssetSerialNo
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrderLine_AssetSerialNoList has been read
    ''' anywhere.
    ''' </summary>
    Private Shared _salesOrderLine_AssetSerialNoList_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrderLine_AssetSerialNoList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_AssetSerialNoList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_AssetSerialNoList As GALROREN.Common.DAL.Silos.SalesOrderLine_AssetSerialNoList.API
        Get
            If _salesOrderLine_AssetSerialNoList Is Nothing Then _salesOrderLine_AssetSerialNoList = New GALROREN.Common.DAL.Silos.SalesOrderLine_AssetSerialNoList.API(DBConnection.AppDbCredentials)
            _salesOrderLine_AssetSerialNoList_IsInstantiated = True
            Return _salesOrderLine_AssetSerialNoList
        End Get
    End Property

    ''' <summary>
    ''' This is tracked apart from SalesOrderLine_AssetServiceItemCalcTotals. The two accessors
    ''' are built and flagged independently.
    ''' </summary>
    Private Shared _salesOrderLine_AssetServiceItem_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrderLine_AssetServiceItem_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_AssetServiceItem_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_AssetServiceItem As GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItem.API
        Get
            If _salesOrderLine_AssetServiceItem Is Nothing Then _salesOrderLine_AssetServiceItem = New GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItem.API(DBConnection.AppDbCredentials)
            _salesOrderLine_AssetServiceItem_IsInstantiated = True
            Return _salesOrderLine_AssetServiceItem
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrderLine_AssetServiceItemCalcTotals has
    ''' been read on any instance.
    ''' </summary>
    Private Shared _salesOrderLine_AssetServiceItemCalcTotals_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrderLine_AssetServiceItemCalcTotals_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_AssetServiceItemCalcTotals_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_AssetServiceItemCalcTotals As GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItemCalcTotals.API
        Get
            If _salesOrderLine_AssetServiceItemCalcTotals Is Nothing Then _salesOrderLine_AssetServiceItemCalcTotals = New GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItemCalcTotals.API(DBConnection.AppDbCredentials)
            _salesOrderLine_AssetServiceItemCalcTotals_IsInstantiated = True
            Return _salesOrderLine_AssetServiceItemCalcTotals
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrderLine_AuditTrail has been read
    ''' anywhere.
    ''' </summary>
    Private Shared _salesOrderLine_AuditTrail_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrderLine_AuditTrail_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_AuditTrail_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_AuditTrail As GALROREN.Common.DAL.Silos.SalesOrderLine_AuditTrail.API
        Get
            If _salesOrderLine_AuditTrail Is Nothing Then _salesOrderLine_AuditTrail = New GALROREN.Common.DAL.Silos.SalesOrderLine_AuditTrail.API(DBConnection.AppDbCredentials)
            _salesOrderLine_AuditTrail_IsInstantiated = True
            Return _salesOrderLine_AuditTrail
        End Get
    End Property

    ''' <summary>
    ''' Shared across instances. It is True once SalesOrderLine_ByAssetID has been read on any
    ''' instance.
    ''' </summary>
    Private Shared _salesOrderLine_ByAssetID_IsInstantiated As Boolean
    Public ReadOnly Property SalesOrderLine_ByAssetID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ByAssetID_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_ByAssetID As GALROREN.Common.DAL.Silos.SalesOrderLine_ByAssetID.API
        Get
            ' As with every accessor here, the credentials are read only on the first Get per
            ' instance, and the cached object is returned after that.
            If _salesOrderLine_ByAssetID Is Nothing Then _salesOrderLine_ByAssetID = New GALROREN.Common.DAL.Silos.SalesOrderLine_ByAssetID.API(DBConnection.AppDbCredentials)
            _salesOrderLine_ByAssetID_IsInstantiated = True
            Return _salesOrderLine_ByAssetID
        End Get
    End Property

#End Region

End Class
