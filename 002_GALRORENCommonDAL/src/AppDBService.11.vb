Partial Public Class AppDBService

#Region "GetAPIReference Methods"
#End Region

#Region "Method Instancing"


#Region "Properties"

#Region "Silos"


    ''' <summary>
    ''' Entry point created on first read. All getters in this region follow the same
    ''' create-once, then flag, then return order.
    ''' </summary>
    Public ReadOnly Property ConveyorLane As Silos.ConveyorLane.API
        Get
            ' The object is built only while the field is Nothing. Credentials are read once,
            ' at first use, and every later read returns the same cached instance.
            If _conveyorLane Is Nothing Then
                ' If this constructor throws, the field stays Nothing and the flag below is
                ' never reached. The next read tries again with whatever
                ' DBConnection.AppDbCredentials holds at that moment.
                _conveyorLane = New Silos.ConveyorLane.API(DBConnection.AppDbCredentials)
            End If
            ' The flag is set on every read, not only when the instance is built. It therefore
            ' means "this getter has returned an instance at least once", not "this read
            ' created it".
            _conveyorLane_IsInstantiated = True
            Return _conveyorLane
        End Get
    End Property


    ''' <summary>
    ''' Built with the application credentials on first read. The flag is set even when the
    ''' cached instance is reused.
    ''' </summary>
    Public ReadOnly Property ConveyorLane_ByAssetSerialNo As Silos.ConveyorLane_ByAssetSerialNo.API
        Get
            If _conveyorLane_ByAssetSerialNo Is Nothing Then
                _conveyorLane_ByAssetSerialNo = New Silos.ConveyorLane_ByAssetSerialNo.API(DBConnection.AppDbCredentials)
            End If
            _conveyorLane_ByAssetSerialNo_IsInstantiated = True
            Return _conveyorLane_ByAssetSerialNo
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag never creates the instance, so callers can test it without opening an
    ''' entry point. Example: before any read of ConveyorLane_ByAssetSerialNo it returns False;
    ''' after one read it returns True, and later reads keep it True.
    ''' </summary>
    Public ReadOnly Property ConveyorLane_ByAssetSerialNo_IsInstantiated As Boolean
        Get
            Return _conveyorLane_ByAssetSerialNo_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Same create-once rule. Credentials are taken only when _conveyorLane_List is still
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property ConveyorLane_List As Silos.ConveyorLane_List.API
        Get
            If _conveyorLane_List Is Nothing Then
                _conveyorLane_List = New Silos.ConveyorLane_List.API(DBConnection.AppDbCredentials)
            End If
            _conveyorLane_List_IsInstantiated = True
            Return _conveyorLane_List
        End Get
    End Property

    ''' <summary>
    ''' Side-effect free; it only reports whether ConveyorLane_List has been read.
    ''' </summary>
    Public ReadOnly Property ConveyorLane_List_IsInstantiated As Boolean
        Get
            Return _conveyorLane_List_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' The first read constructs the instance and later reads return it unchanged. Each read
    ''' also sets the flag.
    ''' </summary>
    Public ReadOnly Property ConveyorLaneOwnerClient As Silos.ConveyorLaneOwnerClient.API
        Get
            If _conveyorLaneOwnerClient Is Nothing Then
                _conveyorLaneOwnerClient = New Silos.ConveyorLaneOwnerClient.API(DBConnection.AppDbCredentials)
            End If
            _conveyorLaneOwnerClient_IsInstantiated = True
            Return _conveyorLaneOwnerClient
        End Get
    End Property

    ''' <summary>
    ''' Returns False until ConveyorLaneOwnerClient has been read at least once.
    ''' </summary>
    Public ReadOnly Property ConveyorLaneOwnerClient_IsInstantiated As Boolean
        Get
            Return _conveyorLaneOwnerClient_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Created lazily. Credentials read at first use apply for the life of the cached instance.
    ''' </summary>
    Public ReadOnly Property ConveyorMode As Silos.ConveyorMode.API
        Get
            If _conveyorMode Is Nothing Then
                _conveyorMode = New Silos.ConveyorMode.API(DBConnection.AppDbCredentials)
            End If
            _conveyorMode_IsInstantiated = True
            Return _conveyorMode
        End Get
    End Property

    ''' <summary>
    ''' Does not trigger creation of ConveyorMode.
    ''' </summary>
    Public ReadOnly Property ConveyorMode_IsInstantiated As Boolean
        Get
            Return _conveyorMode_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' One cached instance. A failed construction leaves the field Nothing, so the next read
    ''' retries.
    ''' </summary>
    Public ReadOnly Property ConveyorOutput As Silos.ConveyorOutput.API
        Get
            If _conveyorOutput Is Nothing Then
                _conveyorOutput = New Silos.ConveyorOutput.API(DBConnection.AppDbCredentials)
            End If
            _conveyorOutput_IsInstantiated = True
            Return _conveyorOutput
        End Get
    End Property

    ''' <summary>
    ''' True only after ConveyorOutput has returned an instance.
    ''' </summary>
    Public ReadOnly Property ConveyorOutput_IsInstantiated As Boolean
        Get
            Return _conveyorOutput_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Created on first read with the application credentials, then reused.
    ''' </summary>
    Public ReadOnly Property ConveyorOutput_ByStockCageStockLocationID As Silos.ConveyorOutput_ByStockCageStockLocationID.API
        Get
            If _conveyorOutput_ByStockCageStockLocationID Is Nothing Then
                _conveyorOutput_ByStockCageStockLocationID = New Silos.ConveyorOutput_ByStockCageStockLocationID.API(DBConnection.AppDbCredentials)
            End If
            _conveyorOutput_ByStockCageStockLocationID_IsInstantiated = True
            Return _conveyorOutput_ByStockCageStockLocationID
        End Get
    End Property

    ''' <summary>
    ''' Reading this does not build the lookup instance.
    ''' </summary>
    Public ReadOnly Property ConveyorOutput_ByStockCageStockLocationID_IsInstantiated As Boolean
        Get
            Return _conveyorOutput_ByStockCageStockLocationID_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' The flag is set after creation, so it stays False if the constructor throws.
    ''' </summary>
    Public ReadOnly Property ConveyorOutput_Refresh As Silos.ConveyorOutput_Refresh.API
        Get
            If _conveyorOutput_Refresh Is Nothing Then
                _conveyorOutput_Refresh = New Silos.ConveyorOutput_Refresh.API(DBConnection.AppDbCredentials)
            End If
            _conveyorOutput_Refresh_IsInstantiated = True
            Return _conveyorOutput_Refresh
        End Get
    End Property

    ''' <summary>
    ''' Reports use of ConveyorOutput_Refresh without creating it.
    ''' </summary>
    Public ReadOnly Property ConveyorOutput_Refresh_IsInstantiated As Boolean
        Get
            Return _conveyorOutput_Refresh_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Lazy creation. Credentials are read only when the field is Nothing.
    ''' </summary>
    Public ReadOnly Property ConveyorOutput_StockCageStockLocationName As Silos.ConveyorOutput_StockCageStockLocationName.API
        Get
            If _conveyorOutput_StockCageStockLocationName Is Nothing Then
                _conveyorOutput_StockCageStockLocationName = New Silos.ConveyorOutput_StockCageStockLocationName.API(DBConnection.AppDbCredentials)
            End If
            _conveyorOutput_StockCageStockLocationName_IsInstantiated = True
            Return _conveyorOutput_StockCageStockLocationName
        End Get
    End Property

    ''' <summary>
    ''' Side-effect free flag for ConveyorOutput_StockCageStockLocationName.
    ''' </summary>
    Public ReadOnly Property ConveyorOutput_StockCageStockLocationName_IsInstantiated As Boolean
        Get
            Return _conveyorOutput_StockCageStockLocationName_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Same create-once, flag, return order as the other entry points.
    ''' </summary>
    Public ReadOnly Property ConveyorStatus As Silos.ConveyorStatus.API
        Get
            If _conveyorStatus Is Nothing Then
                _conveyorStatus = New Silos.ConveyorStatus.API(DBConnection.AppDbCredentials)
            End If
            _conveyorStatus_IsInstantiated = True
            Return _conveyorStatus
        End Get
    End Property

    ''' <summary>
    ''' False until ConveyorStatus is read.
    ''' </summary>
    Public ReadOnly Property ConveyorStatus_IsInstantiated As Boolean
        Get
            Return _conveyorStatus_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Built once. Later reads return the cached instance without consulting the credentials
    ''' again.
    ''' </summary>
    Public ReadOnly Property CurrentVersion As Silos.CurrentVersion.API
        Get
            If _currentVersion Is Nothing Then
                _currentVersion = New Silos.CurrentVersion.API(DBConnection.AppDbCredentials)
            End If
            _currentVersion_IsInstantiated = True
            Return _currentVersion
        End Get
    End Property

    ''' <summary>
    ''' Reading this does not create CurrentVersion.
    ''' </summary>
    Public ReadOnly Property CurrentVersion_IsInstantiated As Boolean
        Get
            Return _currentVersion_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Created on first read. A throwing constructor leaves both the field and the flag
    ''' unchanged.
    ''' </summary>
    Public ReadOnly Property DatabaseBackup As Silos.DatabaseBackup.API
        Get
            If _databaseBackup Is Nothing Then
                _databaseBackup = New Silos.DatabaseBackup.API(DBConnection.AppDbCredentials)
            End If
            _databaseBackup_IsInstantiated = True
            Return _databaseBackup
        End Get
    End Property

    ''' <summary>
    ''' True once DatabaseBackup has returned an instance.
    ''' </summary>
    Public ReadOnly Property DatabaseBackup_IsInstantiated As Boolean
        Get
            Return _databaseBackup_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Same lazy pattern. The name matches the Silos type, not System.DayOfWeek.
    ''' </summary>
    Public ReadOnly Property DayOfWeek As Silos.DayOfWeek.API
        Get
            If _dayOfWeek Is Nothing Then
                _dayOfWeek = New Silos.DayOfWeek.API(DBConnection.AppDbCredentials)
            End If
            _dayOfWeek_IsInstantiated = True
            Return _dayOfWeek
        End Get
    End Property

    ''' <summary>
    ''' Does not trigger creation of the DayOfWeek entry point.
    ''' </summary>
    Public ReadOnly Property DayOfWeek_IsInstantiated As Boolean
        Get
            Return _dayOfWeek_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' The instance is built on first access and reused afterwards.
    ''' </summary>
    Public ReadOnly Property DBMenuSection As Silos.DBMenuSection.API
        Get
            If _dBMenuSection Is Nothing Then
                _dBMenuSection = New Silos.DBMenuSection.API(DBConnection.AppDbCredentials)
            End If
            _dBMenuSection_IsInstantiated = True
            Return _dBMenuSection
        End Get
    End Property

    ''' <summary>
    ''' Side-effect free; it only reads the flag.
    ''' </summary>
    Public ReadOnly Property DBMenuSection_IsInstantiated As Boolean
        Get
            Return _dBMenuSection_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Created lazily with the application credentials. Every read sets the flag.
    ''' </summary>
    Public ReadOnly Property DBProcData As Silos.DBProcData.API
        Get
            If _dBProcData Is Nothing Then
                _dBProcData = New Silos.DBProcData.API(DBConnection.AppDbCredentials)
            End If
            _dBProcData_IsInstantiated = True
            Return _dBProcData
        End Get
    End Property

    ''' <summary>
    ''' False until DBProcData has been read.
    ''' </summary>
    Public ReadOnly Property DBProcData_IsInstantiated As Boolean
        Get
            Return _dBProcData_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' One cached instance, created on first read.
    ''' </summary>
    Public ReadOnly Property DBSchedule As Silos.DBSchedule.API
        Get
            If _dBSchedule Is Nothing Then
                _dBSchedule = New Silos.DBSchedule.API(DBConnection.AppDbCredentials)
            End If
            _dBSchedule_IsInstantiated = True
            Return _dBSchedule
        End Get
    End Property

    ''' <summary>
    ''' Does not create DBSchedule.
    ''' </summary>
    Public ReadOnly Property DBSchedule_IsInstantiated As Boolean
        Get
            Return _dBSchedule_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Lazy creation. Credentials are read only while the field is Nothing.
    ''' </summary>
    Public ReadOnly Property DBSchedule_Cancel As Silos.DBSchedule_Cancel.API
        Get
            If _dBSchedule_Cancel Is Nothing Then
                _dBSchedule_Cancel = New Silos.DBSchedule_Cancel.API(DBConnection.AppDbCredentials)
            End If
            _dBSchedule_Cancel_IsInstantiated = True
            Return _dBSchedule_Cancel
        End Get
    End Property

    ''' <summary>
    ''' True once DBSchedule_Cancel has returned an instance.
    ''' </summary>
    Public ReadOnly Property DBSchedule_Cancel_IsInstantiated As Boolean
        Get
            Return _dBSchedule_Cancel_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Same create-once rule. The flag is set after construction succeeds.
    ''' </summary>
    Public ReadOnly Property DBSchedule_Immediate As Silos.DBSchedule_Immediate.API
        Get
            If _dBSchedule_Immediate Is Nothing Then
                _dBSchedule_Immediate = New Silos.DBSchedule_Immediate.API(DBConnection.AppDbCredentials)
            End If
            _dBSchedule_Immediate_IsInstantiated = True
            Return _dBSchedule_Immediate
        End Get
    End Property

    ''' <summary>
    ''' Reading this does not build DBSchedule_Immediate.
    ''' </summary>
    Public ReadOnly Property DBSchedule_Immediate_IsInstantiated As Boolean
        Get
            Return _dBSchedule_Immediate_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Built on first read, then reused.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob As Silos.DBScheduleJob.API
        Get
            If _dBScheduleJob Is Nothing Then
                _dBScheduleJob = New Silos.DBScheduleJob.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduleJob_IsInstantiated = True
            Return _dBScheduleJob
        End Get
    End Property

    ''' <summary>
    ''' Side-effect free flag for DBScheduleJob.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_IsInstantiated As Boolean
        Get
            Return _dBScheduleJob_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Created lazily. Later reads return the same instance.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_ClearBlockedUntilDateTime As Silos.DBScheduleJob_ClearBlockedUntilDateTime.API
        Get
            If _dBScheduleJob_ClearBlockedUntilDateTime Is Nothing Then
                _dBScheduleJob_ClearBlockedUntilDateTime = New Silos.DBScheduleJob_ClearBlockedUntilDateTime.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduleJob_ClearBlockedUntilDateTime_IsInstantiated = True
            Return _dBScheduleJob_ClearBlockedUntilDateTime
        End Get
    End Property

    ''' <summary>
    ''' False until DBScheduleJob_ClearBlockedUntilDateTime is read.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_ClearBlockedUntilDateTime_IsInstantiated As Boolean
        Get
            Return _dBScheduleJob_ClearBlockedUntilDateTime_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' The first read constructs the instance and every read sets the flag.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_IsBlackOutTime As Silos.DBScheduleJob_IsBlackOutTime.API
        Get
            If _dBScheduleJob_IsBlackOutTime Is Nothing Then
                _dBScheduleJob_IsBlackOutTime = New Silos.DBScheduleJob_IsBlackOutTime.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduleJob_IsBlackOutTime_IsInstantiated = True
            Return _dBScheduleJob_IsBlackOutTime
        End Get
    End Property

    ''' <summary>
    ''' Does not trigger creation.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_IsBlackOutTime_IsInstantiated As Boolean
        Get
            Return _dBScheduleJob_IsBlackOutTime_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Same lazy pattern with the application credentials.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_Reset As Silos.DBScheduleJob_Reset.API
        Get
            If _dBScheduleJob_Reset Is Nothing Then
                _dBScheduleJob_Reset = New Silos.DBScheduleJob_Reset.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduleJob_Reset_IsInstantiated = True
            Return _dBScheduleJob_Reset
        End Get
    End Property

    ''' <summary>
    ''' True once DBScheduleJob_Reset has returned an instance.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_Reset_IsInstantiated As Boolean
        Get
            Return _dBScheduleJob_Reset_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Created on first read. A failed construction is retried on the next read.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_TaskList As Silos.DBScheduleJob_TaskList.API
        Get
            If _dBScheduleJob_TaskList Is Nothing Then
                _dBScheduleJob_TaskList = New Silos.DBScheduleJob_TaskList.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduleJob_TaskList_IsInstantiated = True
            Return _dBScheduleJob_TaskList
        End Get
    End Property

    ''' <summary>
    ''' Reading this does not build DBScheduleJob_TaskList.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_TaskList_IsInstantiated As Boolean
        Get
            Return _dBScheduleJob_TaskList_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' One cached instance, built when the field is Nothing.
    ''' </summary>
    Public ReadOnly Property DBScheduleJobTable As Silos.DBScheduleJobTable.API
        Get
            If _dBScheduleJobTable Is Nothing Then
                _dBScheduleJobTable = New Silos.DBScheduleJobTable.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduleJobTable_IsInstantiated = True
            Return _dBScheduleJobTable
        End Get
    End Property

    ''' <summary>
    ''' Side-effect free flag.
    ''' </summary>
    Public ReadOnly Property DBScheduleJobTable_IsInstantiated As Boolean
        Get
            Return _dBScheduleJobTable_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Lazy creation, then reuse of the cached instance.
    ''' </summary>
    Public ReadOnly Property DBScheduler As Silos.DBScheduler.API
        Get
            If _dBScheduler Is Nothing Then
                _dBScheduler = New Silos.DBScheduler.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduler_IsInstantiated = True
            Return _dBScheduler
        End Get
    End Property

    ''' <summary>
    ''' False until DBScheduler is read.
    ''' </summary>
    Public ReadOnly Property DBScheduler_IsInstantiated As Boolean
        Get
            Return _dBScheduler_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Same create-once, flag, return order.
    ''' </summary>
    Public ReadOnly Property DBScheduler_List As Silos.DBScheduler_List.API
        Get
            If _dBScheduler_List Is Nothing Then
                _dBScheduler_List = New Silos.DBScheduler_List.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduler_List_IsInstantiated = True
            Return _dBScheduler_List
        End Get
    End Property

    ''' <summary>
    ''' Does not create DBScheduler_List.
    ''' </summary>
    Public ReadOnly Property DBScheduler_List_IsInstantiated As Boolean
        Get
            Return _dBScheduler_List_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Built on first read with the application credentials.
    ''' </summary>
    Public ReadOnly Property DBSecurityGroup As Silos.DBSecurityGroup.API
        Get
            If _dBSecurityGroup Is Nothing Then
                _dBSecurityGroup = New Silos.DBSecurityGroup.API(DBConnection.AppDbCredentials)
            End If
            _dBSecurityGroup_IsInstantiated = True
            Return _dBSecurityGroup
        End Get
    End Property

    ''' <summary>
    ''' True once DBSecurityGroup has returned an instance.
    ''' </summary>
    Public ReadOnly Property DBSecurityGroup_IsInstantiated As Boolean
        Get
            Return _dBSecurityGroup_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Created lazily. Every read sets the flag, including reads that reuse the instance.
    ''' </summary>
    Public ReadOnly Property DBUser As Silos.DBUser.API
        Get
            If _dBUser Is Nothing Then
                _dBUser = New Silos.DBUser.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_IsInstantiated = True
            Return _dBUser
        End Get
    End Property

    ''' <summary>
    ''' Reading this does not build DBUser.
    ''' </summary>
    Public ReadOnly Property DBUser_IsInstantiated As Boolean
        Get
            Return _dBUser_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Same lazy pattern. Credentials are read only at first creation.
    ''' </summary>
    Public ReadOnly Property DBUser_AdminPasswordResetRequest As Silos.DBUser_AdminPasswordResetRequest.API
        Get
            If _dBUser_AdminPasswordResetRequest Is Nothing Then
                _dBUser_AdminPasswordResetRequest = New Silos.DBUser_AdminPasswordResetRequest.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_AdminPasswordResetRequest_IsInstantiated = True
            Return _dBUser_AdminPasswordResetRequest
        End Get
    End Property

    ''' <summary>
    ''' Side-effect free flag for DBUser_AdminPasswordResetRequest.
    ''' </summary>
    Public ReadOnly Property DBUser_AdminPasswordResetRequest_IsInstantiated As Boolean
        Get
            Return _dBUser_AdminPasswordResetRequest_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' One cached instance, created on first read.
    ''' </summary>
    Public ReadOnly Property DBUser_ByUserName As Silos.DBUser_ByUserName.API
        Get
            If _dBUser_ByUserName Is Nothing Then
                _dBUser_ByUserName = New Silos.DBUser_ByUserName.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_ByUserName_IsInstantiated = True
            Return _dBUser_ByUserName
        End Get
    End Property

    ''' <summary>
    ''' False until DBUser_ByUserName is read.
    ''' </summary>
    Public ReadOnly Property DBUser_ByUserName_IsInstantiated As Boolean
        Get
            Return _dBUser_ByUserName_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Created lazily and reused afterwards.
    ''' </summary>
    Public ReadOnly Property DBUser_CheckPassword As Silos.DBUser_CheckPassword.API
        Get
            If _dBUser_CheckPassword Is Nothing Then
                _dBUser_CheckPassword = New Silos.DBUser_CheckPassword.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_CheckPassword_IsInstantiated = True
            Return _dBUser_CheckPassword
        End Get
    End Property

    ''' <summary>
    ''' Does not trigger creation of DBUser_CheckPassword.
    ''' </summary>
    Public ReadOnly Property DBUser_CheckPassword_IsInstantiated As Boolean
        Get
            Return _dBUser_CheckPassword_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' The first read constructs the instance. The flag is set after construction.
    ''' </summary>
    Public ReadOnly Property DBUser_ClearPasswordReset As Silos.DBUser_ClearPasswordReset.API
        Get
            If _dBUser_ClearPasswordReset Is Nothing Then
                _dBUser_ClearPasswordReset = New Silos.DBUser_ClearPasswordReset.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_ClearPasswordReset_IsInstantiated = True
            Return _dBUser_ClearPasswordReset
        End Get
    End Property

    ''' <summary>
    ''' True once DBUser_ClearPasswordReset has returned an instance.
    ''' </summary>
    Public ReadOnly Property DBUser_ClearPasswordReset_IsInstantiated As Boolean
        Get
            Return _dBUser_ClearPasswordReset_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Same create-once rule with the application credentials.
    ''' </summary>
    Public ReadOnly Property DBUser_DALSecurity As Silos.DBUser_DALSecurity.API
        Get
            If _dBUser_DALSecurity Is Nothing Then
                _dBUser_DALSecurity = New Silos.DBUser_DALSecurity.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_DALSecurity_IsInstantiated = True
            Return _dBUser_DALSecurity
        End Get
    End Property

    ''' <summary>
    ''' Reading this does not build DBUser_DALSecurity.
    ''' </summary>
    Public ReadOnly Property DBUser_DALSecurity_IsInstantiated As Boolean
        Get
            Return _dBUser_DALSecurity_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Lazy creation, then reuse.
    ''' </summary>
    Public ReadOnly Property DBUser_DeleteIsNotVerified As Silos.DBUser_DeleteIsNotVerified.API
        Get
            If _dBUser_DeleteIsNotVerified Is Nothing Then
                _dBUser_DeleteIsNotVerified = New Silos.DBUser_DeleteIsNotVerified.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_DeleteIsNotVerified_IsInstantiated = True
            Return _dBUser_DeleteIsNotVerified
        End Get
    End Property

    ''' <summary>
    ''' Side-effect free flag.
    ''' </summary>
    Public ReadOnly Property DBUser_DeleteIsNotVerified_IsInstantiated As Boolean
        Get
            Return _dBUser_DeleteIsNotVerified_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Built on first read; later reads return the same instance.
    ''' </summary>
    Public ReadOnly Property DBUser_ForcedLogOut As Silos.DBUser_ForcedLogOut.API
        Get
            If _dBUser_ForcedLogOut Is Nothing Then
                _dBUser_ForcedLogOut = New Silos.DBUser_ForcedLogOut.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_ForcedLogOut_IsInstantiated = True
            Return _dBUser_ForcedLogOut
        End Get
    End Property

    ''' <summary>
    ''' False until DBUser_ForcedLogOut is read.
    ''' </summary>
    Public ReadOnly Property DBUser_ForcedLogOut_IsInstantiated As Boolean
        Get
            Return _dBUser_ForcedLogOut_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Same lazy pattern as the other entry points.
    ''' </summary>
    Public ReadOnly Property DBUser_ForcedLogOutDateTime As Silos.DBUser_ForcedLogOutDateTime.API
        Get
            If _dBUser_ForcedLogOutDateTime Is Nothing Then
                _dBUser_ForcedLogOutDateTime = New Silos.DBUser_ForcedLogOutDateTime.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_ForcedLogOutDateTime_IsInstantiated = True
            Return _dBUser_ForcedLogOutDateTime
        End Get
    End Property

    ''' <summary>
    ''' Does not create DBUser_ForcedLogOutDateTime.
    ''' </summary>
    Public ReadOnly Property DBUser_ForcedLogOutDateTime_IsInstantiated As Boolean
        Get
            Return _dBUser_ForcedLogOutDateTime_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Created on first read. A failed construction is retried on the next read.
    ''' </summary>
    Public ReadOnly Property DBUser_IsAllPasswordResetEmailPending As Silos.DBUser_IsAllPasswordResetEmailPending.API
        Get
            If _dBUser_IsAllPasswordResetEmailPending Is Nothing Then
                _dBUser_IsAllPasswordResetEmailPending = New Silos.DBUser_IsAllPasswordResetEmailPending.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_IsAllPasswordResetEmailPending_IsInstantiated = True
            Return _dBUser_IsAllPasswordResetEmailPending
        End Get
    End Property

    ''' <summary>
    ''' True once DBUser_IsAllPasswordResetEmailPending has returned an instance.
    ''' </summary>
    Public ReadOnly Property DBUser_IsAllPasswordResetEmailPending_IsInstantiated As Boolean
        Get
            Return _dBUser_IsAllPasswordResetEmailPending_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' One cached instance, built while the field is Nothing.
    ''' </summary>
    Public ReadOnly Property DBUser_IsTwoFactorAuthenticatorEmailPending As Silos.DBUser_IsTwoFactorAuthenticatorEmailPending.API
        Get
            If _dBUser_IsTwoFactorAuthenticatorEmailPending Is Nothing Then
                _dBUser_IsTwoFactorAuthenticatorEmailPending = New Silos.DBUser_IsTwoFactorAuthenticatorEmailPending.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_IsTwoFactorAuthenticatorEmailPending_IsInstantiated = True
            Return _dBUser_IsTwoFactorAuthenticatorEmailPending
        End Get
    End Property

    ''' <summary>
    ''' Reading this does not build the instance.
    ''' </summary>
    Public ReadOnly Property DBUser_IsTwoFactorAuthenticatorEmailPending_IsInstantiated As Boolean
        Get
            Return _dBUser_IsTwoFactorAuthenticatorEmailPending_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Lazy creation with the application credentials.
    ''' </summary>
    Public ReadOnly Property DBUser_IsVerifyEmailPending As Silos.DBUser_IsVerifyEmailPending.API
        Get
            If _dBUser_IsVerifyEmailPending Is Nothing Then
                _dBUser_IsVerifyEmailPending = New Silos.DBUser_IsVerifyEmailPending.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_IsVerifyEmailPending_IsInstantiated = True
            Return _dBUser_IsVerifyEmailPending
        End Get
    End Property

    ''' <summary>
    ''' Side-effect free flag.
    ''' </summary>
    Public ReadOnly Property DBUser_IsVerifyEmailPending_IsInstantiated As Boolean
        Get
            Return _dBUser_IsVerifyEmailPending_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Same create-once, flag, return order.
    ''' </summary>
    Public ReadOnly Property DBUser_List As Silos.DBUser_List.API
        Get
            If _dBUser_List Is Nothing Then
                _dBUser_List = New Silos.DBUser_List.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_List_IsInstantiated = True
            Return _dBUser_List
        End Get
    End Property

    ''' <summary>
    ''' False until DBUser_List is read.
    ''' </summary>
    Public ReadOnly Property DBUser_List_IsInstantiated As Boolean
        Get
            Return _dBUser_List_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Built on first read, then reused.
    ''' </summary>
    Public ReadOnly Property DBUser_Options As Silos.DBUser_Options.API
        Get
            If _dBUser_Options Is Nothing Then
                _dBUser_Options = New Silos.DBUser_Options.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_Options_IsInstantiated = True
            Return _dBUser_Options
        End Get
    End Property

    ''' <summary>
    ''' Does not trigger creation of DBUser_Options.
    ''' </summary>
    Public ReadOnly Property DBUser_Options_IsInstantiated As Boolean
        Get
            Return _dBUser_Options_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Created lazily. Every read sets the flag.
    ''' </summary>
    Public ReadOnly Property DBUser_PasswordResetEmailSent As Silos.DBUser_PasswordResetEmailSent.API
        Get
            If _dBUser_PasswordResetEmailSent Is Nothing Then
                _dBUser_PasswordResetEmailSent = New Silos.DBUser_PasswordResetEmailSent.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_PasswordResetEmailSent_IsInstantiated = True
            Return _dBUser_PasswordResetEmailSent
        End Get
    End Property

    ''' <summary>
    ''' True once DBUser_PasswordResetEmailSent has returned an instance.
    ''' </summary>
    Public ReadOnly Property DBUser_PasswordResetEmailSent_IsInstantiated As Boolean
        Get
            Return _dBUser_PasswordResetEmailSent_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Same lazy pattern. Credentials are read only at first creation.
    ''' </summary>
    Public ReadOnly Property DBUser_PasswordResetRequest As Silos.DBUser_PasswordResetRequest.API
        Get
            If _dBUser_PasswordResetRequest Is Nothing Then
                _dBUser_PasswordResetRequest = New Silos.DBUser_PasswordResetRequest.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_PasswordResetRequest_IsInstantiated = True
            Return _dBUser_PasswordResetRequest
        End Get
    End Property

    ''' <summary>
    ''' Reading this does not build DBUser_PasswordResetRequest.
    ''' </summary>
    Public ReadOnly Property DBUser_PasswordResetRequest_IsInstantiated As Boolean
        Get
            Return _dBUser_PasswordResetRequest_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' One cached instance, created on first read.
    ''' </summary>
    Public ReadOnly Property DBUser_PasswordResetRequestAll As Silos.DBUser_PasswordResetRequestAll.API
        Get
            If _dBUser_PasswordResetRequestAll Is Nothing Then
                _dBUser_PasswordResetRequestAll = New Silos.DBUser_PasswordResetRequestAll.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_PasswordResetRequestAll_IsInstantiated = True
            Return _dBUser_PasswordResetRequestAll
        End Get
    End Property

    ''' <summary>
    ''' Side-effect free flag.
    ''' </summary>
    Public ReadOnly Property DBUser_PasswordResetRequestAll_IsInstantiated As Boolean
        Get
            Return _dBUser_PasswordResetRequestAll_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Lazy creation, then reuse.
    ''' </summary>
    Public ReadOnly Property DBUser_SimpleList As Silos.DBUser_SimpleList.API
        Get
            If _dBUser_SimpleList Is Nothing Then
                _dBUser_SimpleList = New Silos.DBUser_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_SimpleList_IsInstantiated = True
            Return _dBUser_SimpleList
        End Get
    End Property

    ''' <summary>
    ''' False until DBUser_SimpleList is read.
    ''' </summary>
    Public ReadOnly Property DBUser_SimpleList_IsInstantiated As Boolean
        Get
            Return _dBUser_SimpleList_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Built on first read with the application credentials.
    ''' </summary>
    Public ReadOnly Property DBUser_SqlLoginAgentPassword As Silos.DBUser_SqlLoginAgentPassword.API
        Get
            If _dBUser_SqlLoginAgentPassword Is Nothing Then
                _dBUser_SqlLoginAgentPassword = New Silos.DBUser_SqlLoginAgentPassword.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_SqlLoginAgentPassword_IsInstantiated = True
            Return _dBUser_SqlLoginAgentPassword
        End Get
    End Property

    ''' <summary>
    ''' Does not create DBUser_SqlLoginAgentPassword.
    ''' </summary>
    Public ReadOnly Property DBUser_SqlLoginAgentPassword_IsInstantiated As Boolean
        Get
            Return _dBUser_SqlLoginAgentPassword_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Same create-once rule.
    ''' </summary>
    Public ReadOnly Property DBUser_SQLServerList As Silos.DBUser_SQLServerList.API
        Get
            If _dBUser_SQLServerList Is Nothing Then
                _dBUser_SQLServerList = New Silos.DBUser_SQLServerList.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_SQLServerList_IsInstantiated = True
            Return _dBUser_SQLServerList
        End Get
    End Property

    ''' <summary>
    ''' True once DBUser_SQLServerList has returned an instance.
    ''' </summary>
    Public ReadOnly Property DBUser_SQLServerList_IsInstantiated As Boolean
        Get
            Return _dBUser_SQLServerList_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Created lazily. A throwing constructor leaves the field Nothing.
    ''' </summary>
    Public ReadOnly Property DBUser_TwoFactorAccessCode As Silos.DBUser_TwoFactorAccessCode.API
        Get
            If _dBUser_TwoFactorAccessCode Is Nothing Then
                _dBUser_TwoFactorAccessCode = New Silos.DBUser_TwoFactorAccessCode.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_TwoFactorAccessCode_IsInstantiated = True
            Return _dBUser_TwoFactorAccessCode
        End Get
    End Property

    ''' <summary>
    ''' Reading this does not build DBUser_TwoFactorAccessCode.
    ''' </summary>
    Public ReadOnly Property DBUser_TwoFactorAccessCode_IsInstantiated As Boolean
        Get
            Return _dBUser_TwoFactorAccessCode_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' One cached instance, built while the field is Nothing.
    ''' </summary>
    Public ReadOnly Property DBUser_TwoFactorAccessCodeRequest As Silos.DBUser_TwoFactorAccessCodeRequest.API
        Get
            If _dBUser_TwoFactorAccessCodeRequest Is Nothing Then
                _dBUser_TwoFactorAccessCodeRequest = New Silos.DBUser_TwoFactorAccessCodeRequest.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_TwoFactorAccessCodeRequest_IsInstantiated = True
            Return _dBUser_TwoFactorAccessCodeRequest
        End Get
    End Property

    ''' <summary>
    ''' Side-effect free flag.
    ''' </summary>
    Public ReadOnly Property DBUser_TwoFactorAccessCodeRequest_IsInstantiated As Boolean
        Get
            Return _dBUser_TwoFactorAccessCodeRequest_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Lazy creation, then reuse of the same instance.
    ''' </summary>
    Public ReadOnly Property DBUser_TwoFactorAuthenticatorEmailSent As Silos.DBUser_TwoFactorAuthenticatorEmailSent.API
        Get
            If _dBUser_TwoFactorAuthenticatorEmailSent Is Nothing Then
                _dBUser_TwoFactorAuthenticatorEmailSent = New Silos.DBUser_TwoFactorAuthenticatorEmailSent.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_TwoFactorAuthenticatorEmailSent_IsInstantiated = True
            Return _dBUser_TwoFactorAuthenticatorEmailSent
        End Get
    End Property

    ''' <summary>
    ''' False until DBUser_TwoFactorAuthenticatorEmailSent is read.
    ''' </summary>
    Public ReadOnly Property DBUser_TwoFactorAuthenticatorEmailSent_IsInstantiated As Boolean
        Get
            Return _dBUser_TwoFactorAuthenticatorEmailSent_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Same create-once, flag, return order.
    ''' </summary>
    Public ReadOnly Property DBUser_TwoFactorAuthenticatorRequest As Silos.DBUser_TwoFactorAuthenticatorRequest.API
        Get
            If _dBUser_TwoFactorAuthenticatorRequest Is Nothing Then
                _dBUser_TwoFactorAuthenticatorRequest = New Silos.DBUser_TwoFactorAuthenticatorRequest.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_TwoFactorAuthenticatorRequest_IsInstantiated = True
            Return _dBUser_TwoFactorAuthenticatorRequest
        End Get
    End Property

    ''' <summary>
    ''' Does not trigger creation.
    ''' </summary>
    Public ReadOnly Property DBUser_TwoFactorAuthenticatorRequest_IsInstantiated As Boolean
        Get
            Return _dBUser_TwoFactorAuthenticatorRequest_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Built on first read with the application credentials.
    ''' </summary>
    Public ReadOnly Property DBUser_Unauthorised As Silos.DBUser_Unauthorised.API
        Get
            If _dBUser_Unauthorised Is Nothing Then
                _dBUser_Unauthorised = New Silos.DBUser_Unauthorised.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_Unauthorised_IsInstantiated = True
            Return _dBUser_Unauthorised
        End Get
    End Property

    ''' <summary>
    ''' True once DBUser_Unauthorised has returned an instance.
    ''' </summary>
    Public ReadOnly Property DBUser_Unauthorised_IsInstantiated As Boolean
        Get
            Return _dBUser_Unauthorised_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Created lazily and reused on every later read.
    ''' </summary>
    Public ReadOnly Property DBUser_ValidateCode As Silos.DBUser_ValidateCode.API
        Get
            If _dBUser_ValidateCode Is Nothing Then
                _dBUser_ValidateCode = New Silos.DBUser_ValidateCode.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_ValidateCode_IsInstantiated = True
            Return _dBUser_ValidateCode
        End Get
    End Property

    ''' <summary>
    ''' Reading this does not build DBUser_ValidateCode.
    ''' </summary>
    Public ReadOnly Property DBUser_ValidateCode_IsInstantiated As Boolean
        Get
            Return _dBUser_ValidateCode_IsInstantiated
        End Get
    End Property


    Public ReadOnly Property DBUser_Verified_IsInstantiated As Boolean
        Get
            Return _dBUser_Verified_IsInstantiated
        End Get
    End Property


#End Region

#End Region

#End Region 'Method Instancing

#Region "Clear Data"



#End Region

#Region "Add Item to Collection"


#End Region


End Class 'AppDBService
