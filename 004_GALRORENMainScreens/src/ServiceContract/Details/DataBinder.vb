Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports System.IO

Namespace ServiceContract.Details

    ''' <summary>
    ''' Holds no screen state of its own apart from the configuration reference and a dirty flag.
    ''' Every read and write goes through _cfg.Fields, the shared SCREENDATA and per-grid _DATA
    ''' caches, and APSV.DataLayer calls. Refresh failures are reported by setting the abort flag on
    ''' the configuration. Save failures are reported through message boxes, through the grids'
    ''' ErrorData, or through the fields' UpdateErrorList.
    ''' </summary>
    Public Class DataBinder
#Region "Generated Members - Do not modify"

        ''' <summary>
        ''' The screen configuration this binder works on. Its Fields object carries every control
        ''' and hidden value. Its flags (IsInitialised, the per-tab _IsInitialised flags,
        ''' IsAbortAndClose) decide which branches run. Because it is ReadOnly and set once in the
        ''' constructor, one binder always serves one screen instance.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Header-level dirty flag. It is cleared after RefreshControls finishes and after a
        ''' successful Main_Save or ServiceContract_CheckIn_Save. Nothing in this class sets it to
        ''' True, so marking edits is left to whoever holds the binder. Grid edits are tracked
        ''' separately by each grid's own IsDirty.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        ''' <summary>
        ''' Stores the configuration and starts clean. IsDirty already defaults to False, so the
        ''' explicit reset here only restates the starting state.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' Fetches the current contract row into SCREENDATA.CacheItem, or clears that cache when no
        ''' contract is selected. It throws ScreenDataException on any problem rather than returning
        ''' a status, so the caller must be ready for an exception before it reads any cached value.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields

                ' A Nothing ServiceContractID means a new, unsaved contract. In that case there is
                ' nothing to fetch, and the Else branch empties the cache so stale data from an
                ' earlier record cannot be read.
                If .ServiceContractID.HasValue Then
                    Dim loadedItem = APSV.DataLayer.ServiceContract.Get(
                        .ServiceContractID
                    )
                    ' The two checks are kept apart because they pass different flags to
                    ' ScreenDataException. A failed call passes (False, False), while a call that
                    ' succeeded but did not return exactly one row passes (True, False). For
                    ' example, a deleted contract that returns zero rows takes the second path.
                    If Not loadedItem.Success Then
                        Throw New ScreenDataException(loadedItem, False, False)
                    End If
                    If Not loadedItem.IsSingleRow Then
                        Throw New ScreenDataException(loadedItem, True, False)
                    End If
                    ' Only runs once exactly one row is known to exist, so Rows(0) is always
                    ' present. These checks reject a row whose SERVICECONTRACTID or ASSETTYPEID is
                    ' null, because the filters named in the messages need those keys. The query's
                    ' ParameterText travels with the exception for diagnosis.
                    If Not loadedItem.Data.Rows(0).Field(Of Integer?)(Silos.ServiceContract.Fields.SERVICECONTRACTID).HasValue Then Throw New ScreenDataException($"{"An error occurred while"} filtering results for 'ModelGroupItem_ModelGroupIDFilterComboBox': 'ServiceContractID' is NULL", False, True, Nothing, loadedItem.ParameterText)
                    If Not loadedItem.Data.Rows(0).Field(Of Integer?)(Silos.ServiceContract.Fields.ASSETTYPEID).HasValue Then Throw New ScreenDataException($"{"An error occurred while"} filtering results for Grid Column 'AssetModelID': 'AssetTypeID' is NULL", False, True, Nothing, loadedItem.ParameterText)
                    If Not loadedItem.Data.Rows(0).Field(Of Integer?)(Silos.ServiceContract.Fields.SERVICECONTRACTID).HasValue Then Throw New ScreenDataException($"{"An error occurred while"} filtering results for Grid Column 'ModelGroupID': 'ServiceContractID' is NULL", False, True, Nothing, loadedItem.ParameterText)
                    If Not loadedItem.Data.Rows(0).Field(Of Integer?)(Silos.ServiceContract.Fields.SERVICECONTRACTID).HasValue Then Throw New ScreenDataException($"{"An error occurred while"} filtering results for Grid Column 'AssetModelID': 'ServiceContractID' is NULL", False, True, Nothing, loadedItem.ParameterText)
                    ' The cache is only replaced after every check has passed. A row that fails
                    ' validation therefore never reaches SCREENDATA.CacheItem, and the earlier
                    ' cache content stays until the exception is handled.
                    SCREENDATA.CacheItem = loadedItem

                Else
                    ' Clearing here matters because RefreshControls reads the cache only when
                    ' ServiceContractID is set. A leftover item could otherwise be paired with a
                    ' later ID.
                    SCREENDATA.CacheItem = Nothing
                End If

            End With
        End Sub

        ''' <summary>
        ''' Rebuilds the form from the database. On the first run it resets every field and takes
        ''' the contract ID from the spawn parameters. It then loads the contract row and overwrites
        ''' each field and control from it. When no contract exists it leaves already-initialised
        ''' values alone. Values are assigned with events suppressed, and IsDirty ends False, so
        ''' loading never counts as an edit.
        ''' </summary>
        Public Sub RefreshControls()
            With _cfg.Fields

                ' The shared WFSV.IsSuppressEvents flag is raised for the whole bulk assignment
                ' and lowered on both normal exits: the abort exit and the end of the method. Any
                ' code that adds an early return must lower it too, or later control changes on
                ' every screen sharing the flag will stay suppressed.
                WFSV.IsSuppressEvents = True

                ' Runs only before the screen is initialised, giving every hidden value and
                ' control a known default (Nothing or False). A new record therefore starts empty.
                ' On a later refresh, a record with no ID keeps whatever the user has typed,
                ' because this block is skipped.
                If Not _cfg.IsInitialised Then
                    .AssetTypeID = Nothing
                    .ClientID = Nothing
                    .HasModuleSerialNo = False
                    .HasNoServiceContractItemImport = False
                    .HasSalesOrderLine = False
                    .HasServiceContractAssignment = False
                    .HasServiceContractItem = False
                    .HasServiceContractItemImport = False
                    .HasSIM = False
                    .IsAssetTypeCheckInPhotoReq = False
                    .IsConfirmed = False
                    .IsDisposal = False
                    .IsGasRegulator = False
                    .IsPending = False
                    .IsQuarantine = False
                    .IsRepatriation = False
                    .IsStorage = False
                    .IsTriageRefurbishment = False
                    .PrevIsActive = False
                    .PrevIsCheckInPhotoReq = False
                    .ServiceContractFullName = Nothing
                    .ServiceContractID = Nothing
                    .ServiceTypeID = Nothing
                    .TrafficLightID = Nothing
                    .AssetTypeNameTextBox.Value = Nothing
                    .ClientNameTextBox.Value = Nothing
                    .ConfirmedTextTextBox.Value = Nothing
                    .IsActiveCheckBox.IsChecked = False
                    .IsAllAssetModelCheckBox.IsChecked = False
                    .IsDefaultCheckBox.IsChecked = False
                    .NotesTextBox.Value = Nothing
                    .SalesOrderLineCountTextBox.Value = Nothing
                    .ServiceContractAssignmentCountTextBox.Value = Nothing
                    .ServiceContractNameTextBox.Value = Nothing
                    .ServiceContractRefTextBox.Value = Nothing
                    .ServiceContractStatusNameTextBox.Value = Nothing
                    .ServiceTypeNameTextBox.Value = Nothing
                    .StoreAfterDaysTextBox.Value = Nothing
                    .IsAssetModelReqCheckBox.IsChecked = False
                    .IsAutoDestructionApprovedOnCheckInCheckBox.IsChecked = False
                    .IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox.IsChecked = False
                    .IsBadgeClientReqCheckBox.IsChecked = False
                    .IsCannibalisePartsCheckBox.IsChecked = False
                    .IsCheckInPhotoReqCheckBox.IsChecked = False
                    .IsDestructionApprovalDuringProcessingCheckBox.IsChecked = False
                    .IsInServiceTestingCheckBox.IsChecked = False
                    .IsLabelClientReqCheckBox.IsChecked = False
                    .IsManufacturerReqCheckBox.IsChecked = False
                    .IsManufacturerSerialNoReqCheckBox.IsChecked = False
                    .IsManufactureYearReqCheckBox.IsChecked = False
                    .IsModuleSerialNoReqCheckBox.IsChecked = False
                    .IsRHDCheckBox.IsChecked = False
                    .IsSIMRecoveryAtDestructionCheckBox.IsChecked = False
                    .IsUseCase4CheckBox.IsChecked = False
                    .FileSubTypeID = Nothing
                    ' Set last in the reset block, after ServiceContractID was cleared above. The
                    ' spawn parameter therefore decides whether LoadScreenData fetches an existing
                    ' contract (ID present) or prepares a new one (Nothing).
                    .ServiceContractID = _cfg.SpawnParameters.ServiceContractID
                End If

                ' Must run before any GetSingleValue call below, which reads SCREENDATA.CacheItem.
                ' If it throws, the exception leaves this method with WFSV.IsSuppressEvents still
                ' raised, because nothing here catches it.
                LoadScreenData()

                ' If the configuration has been flagged to abort and close, events are re-enabled
                ' and the method returns before any field is filled from the cache.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' Each field from here on follows the same rule: with a contract ID, the value is
                ' always taken from the cached row, replacing the current value even on a later
                ' refresh. Without an ID, the line is skipped. For example, after a save and
                ' refresh, an unsaved edit to a checkbox is replaced by the stored value.
                If .ServiceContractID IsNot Nothing Then .AssetTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ServiceContract.Fields.ASSETTYPEID, True)

                If .ServiceContractID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ServiceContract.Fields.CLIENTID, True)

                If .ServiceContractID IsNot Nothing Then .HasModuleSerialNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.HASMODULESERIALNO, True)

                If .ServiceContractID IsNot Nothing Then .HasNoServiceContractItemImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.HASNOSERVICECONTRACTITEMIMPORT, True)

                If .ServiceContractID IsNot Nothing Then .HasSalesOrderLine = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.HASSALESORDERLINE, True)

                If .ServiceContractID IsNot Nothing Then .HasServiceContractAssignment = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.HASSERVICECONTRACTASSIGNMENT, True)

                If .ServiceContractID IsNot Nothing Then .HasServiceContractItem = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.HASSERVICECONTRACTITEM, True)

                If .ServiceContractID IsNot Nothing Then .HasServiceContractItemImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.HASSERVICECONTRACTITEMIMPORT, True)

                If .ServiceContractID IsNot Nothing Then .HasSIM = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.HASSIM, True)

                If .ServiceContractID IsNot Nothing Then .IsAssetTypeCheckInPhotoReq = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISASSETTYPECHECKINPHOTOREQ, True)

                ' IsConfirmed gets a second line for the no-ID case. When the screen is not
                ' initialised, it is forced to False, repeating the reset block above. When it is
                ' already initialised, the current value is kept.
                If .ServiceContractID IsNot Nothing Then .IsConfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISCONFIRMED, True)
                If .ServiceContractID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsConfirmed = False

                If .ServiceContractID IsNot Nothing Then .IsDisposal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISDISPOSAL, True)

                If .ServiceContractID IsNot Nothing Then .IsGasRegulator = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISGASREGULATOR, True)

                If .ServiceContractID IsNot Nothing Then .IsPending = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISPENDING, True)

                If .ServiceContractID IsNot Nothing Then .IsQuarantine = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISQUARANTINE, True)

                If .ServiceContractID IsNot Nothing Then .IsRepatriation = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISREPATRIATION, True)

                If .ServiceContractID IsNot Nothing Then .IsStorage = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISSTORAGE, True)

                If .ServiceContractID IsNot Nothing Then .IsTriageRefurbishment = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISTRIAGEREFURBISHMENT, True)

                ' PrevIsActive and IsActiveCheckBox (filled further down) read the same ISACTIVE
                ' column. After a load they start equal, but the checkbox is editable, so the
                ' hidden Prev copy keeps the value that was loaded from the database.
                If .ServiceContractID IsNot Nothing Then .PrevIsActive = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISACTIVE, True)

                ' Same pairing as PrevIsActive. ISCHECKINPHOTOREQ also fills
                ' IsCheckInPhotoReqCheckBox below, and this hidden copy keeps the loaded value
                ' when the user changes the checkbox.
                If .ServiceContractID IsNot Nothing Then .PrevIsCheckInPhotoReq = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISCHECKINPHOTOREQ, True)

                ' ServiceContractFullName is what GetScreenSubTitle returns. On a new record it
                ' stays Nothing from the reset block.
                If .ServiceContractID IsNot Nothing Then .ServiceContractFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ServiceContract.Fields.SERVICECONTRACTFULLNAME, True)

                If .ServiceContractID IsNot Nothing Then .ServiceTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ServiceContract.Fields.SERVICETYPEID, True)

                If .ServiceContractID IsNot Nothing Then .TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ServiceContract.Fields.TRAFFICLIGHTID, True)

                ' The text boxes below only show values. None of AssetTypeName, ClientName,
                ' ConfirmedText, ServiceContractStatusName or ServiceTypeName is passed to either
                ' save call; the save methods send the IDs held in the hidden fields instead.
                If .ServiceContractID IsNot Nothing Then .AssetTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ServiceContract.Fields.ASSETTYPENAME, True)

                If .ServiceContractID IsNot Nothing Then .ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ServiceContract.Fields.CLIENTNAME, True)

                If .ServiceContractID IsNot Nothing Then .ConfirmedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ServiceContract.Fields.CONFIRMEDTEXT, True)

                ' Loaded from the same column as PrevIsActive. Main_Save sends the checkbox value,
                ' not the Prev copy.
                If .ServiceContractID IsNot Nothing Then .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISACTIVE, True)

                If .ServiceContractID IsNot Nothing Then .IsAllAssetModelCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISALLASSETMODEL, True)
                ' The no-ID default lines for the checkboxes apply only before initialisation. For
                ' example, a user who ticks IsDefault on a new record and triggers another refresh
                ' keeps the tick, because IsInitialised is then True and this line does nothing.
                If .ServiceContractID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsAllAssetModelCheckBox.IsChecked = False

                If .ServiceContractID IsNot Nothing Then .IsDefaultCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISDEFAULT, True)
                If .ServiceContractID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsDefaultCheckBox.IsChecked = False

                If .ServiceContractID IsNot Nothing Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ServiceContract.Fields.NOTES, True)

                ' Both counts are Integer? values read from the row and shown in text boxes. They
                ' are not sent back by Main_Save.
                If .ServiceContractID IsNot Nothing Then .SalesOrderLineCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ServiceContract.Fields.SALESORDERLINECOUNT, True)

                If .ServiceContractID IsNot Nothing Then .ServiceContractAssignmentCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ServiceContract.Fields.SERVICECONTRACTASSIGNMENTCOUNT, True)

                If .ServiceContractID IsNot Nothing Then .ServiceContractNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ServiceContract.Fields.SERVICECONTRACTNAME, True)

                If .ServiceContractID IsNot Nothing Then .ServiceContractRefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ServiceContract.Fields.SERVICECONTRACTREF, True)

                If .ServiceContractID IsNot Nothing Then .ServiceContractStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ServiceContract.Fields.SERVICECONTRACTSTATUSNAME, True)

                If .ServiceContractID IsNot Nothing Then .ServiceTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ServiceContract.Fields.SERVICETYPENAME, True)

                ' StoreAfterDays is the one numeric header field that Main_PreSave checks against
                ' the text box's MinValue and Main_Save sends to the database.
                If .ServiceContractID IsNot Nothing Then .StoreAfterDaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ServiceContract.Fields.STOREAFTERDAYS, True)

                ' The checkboxes from here to IsUseCase4 are the set that
                ' ServiceContract_CheckIn_Save writes. Each one reads its own column and falls
                ' back to False only on an uninitialised new record.
                If .ServiceContractID IsNot Nothing Then .IsAssetModelReqCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISASSETMODELREQ, True)
                If .ServiceContractID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsAssetModelReqCheckBox.IsChecked = False

                If .ServiceContractID IsNot Nothing Then .IsAutoDestructionApprovedOnCheckInCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISAUTODESTRUCTIONAPPROVEDONCHECKIN, True)
                If .ServiceContractID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsAutoDestructionApprovedOnCheckInCheckBox.IsChecked = False

                If .ServiceContractID IsNot Nothing Then .IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISAUTODESTRUCTIONAPPROVEDONREPATALLOWNEREXPIRED, True)
                If .ServiceContractID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox.IsChecked = False

                If .ServiceContractID IsNot Nothing Then .IsBadgeClientReqCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISBADGECLIENTREQ, True)
                If .ServiceContractID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsBadgeClientReqCheckBox.IsChecked = False

                If .ServiceContractID IsNot Nothing Then .IsCannibalisePartsCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISCANNIBALISEPARTS, True)
                If .ServiceContractID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsCannibalisePartsCheckBox.IsChecked = False

                ' Loaded from the same column as PrevIsCheckInPhotoReq, so right after a load the
                ' editable box and the hidden copy agree.
                If .ServiceContractID IsNot Nothing Then .IsCheckInPhotoReqCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISCHECKINPHOTOREQ, True)
                If .ServiceContractID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsCheckInPhotoReqCheckBox.IsChecked = False

                If .ServiceContractID IsNot Nothing Then .IsDestructionApprovalDuringProcessingCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISDESTRUCTIONAPPROVALDURINGPROCESSING, True)
                If .ServiceContractID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsDestructionApprovalDuringProcessingCheckBox.IsChecked = False

                If .ServiceContractID IsNot Nothing Then .IsInServiceTestingCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISINSERVICETESTING, True)
                If .ServiceContractID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsInServiceTestingCheckBox.IsChecked = False

                If .ServiceContractID IsNot Nothing Then .IsLabelClientReqCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISLABELCLIENTREQ, True)
                If .ServiceContractID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsLabelClientReqCheckBox.IsChecked = False

                If .ServiceContractID IsNot Nothing Then .IsManufacturerReqCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISMANUFACTURERREQ, True)
                If .ServiceContractID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsManufacturerReqCheckBox.IsChecked = False

                If .ServiceContractID IsNot Nothing Then .IsManufacturerSerialNoReqCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISMANUFACTURERSERIALNOREQ, True)
                If .ServiceContractID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsManufacturerSerialNoReqCheckBox.IsChecked = False

                If .ServiceContractID IsNot Nothing Then .IsManufactureYearReqCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISMANUFACTUREYEARREQ, True)
                If .ServiceContractID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsManufactureYearReqCheckBox.IsChecked = False

                If .ServiceContractID IsNot Nothing Then .IsModuleSerialNoReqCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISMODULESERIALNOREQ, True)
                If .ServiceContractID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsModuleSerialNoReqCheckBox.IsChecked = False

                If .ServiceContractID IsNot Nothing Then .IsRHDCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISRHD, True)
                If .ServiceContractID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsRHDCheckBox.IsChecked = False

                If .ServiceContractID IsNot Nothing Then .IsSIMRecoveryAtDestructionCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISSIMRECOVERYATDESTRUCTION, True)
                If .ServiceContractID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsSIMRecoveryAtDestructionCheckBox.IsChecked = False

                If .ServiceContractID IsNot Nothing Then .IsUseCase4CheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.ISUSECASE4, True)
                If .ServiceContractID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsUseCase4CheckBox.IsChecked = False

                ' The two FileSubTypeID lines cover both outcomes of the ID test under the same
                ' not-initialised condition. Together they set ServiceContractFile on every first
                ' load, with or without a contract. SaveFile reads FileSubTypeID.Value, so this
                ' assignment is what gives it a value.
                If .ServiceContractID IsNot Nothing AndAlso Not _cfg.IsInitialised Then .FileSubTypeID = CInt(Common.DAL.Constants.Enums.FileSubType.ServiceContractFile)

                If .ServiceContractID Is Nothing AndAlso Not _cfg.IsInitialised Then .FileSubTypeID = CInt(Common.DAL.Constants.Enums.FileSubType.ServiceContractFile)

                ' Lowered only after all assignments, so change handlers see none of the
                ' intermediate values written above.
                WFSV.IsSuppressEvents = False

                ' The form now mirrors the database, or fresh defaults, so the header is
                ' considered unchanged.
                IsDirty = False

            End With
        End Sub

        ''' <summary>
        ''' Has an empty body; calling it changes no field or control.
        ''' </summary>
        Public Sub SetControlInitialValues()

        End Sub

        ''' <summary>
        ''' Loads the models assigned to the contract into ServiceContractModelGrid and merges back
        ''' any rows that failed in the last ServiceContractModelGrid_Save. Exceptions are turned
        ''' into the configuration's abort flag instead of propagating, and the Finally block
        ''' reports a critical error whenever that flag is set.
        ''' </summary>
        Public Sub Refresh_ServiceContractModelGrid()
            With _cfg.Fields
                Try
                    ' Combo data is pushed before the ID test, so the AssetModelID column gets its
                    ' list (or Nothing) even when the grid ends up hidden.
                    RefreshGridCombos_ServiceContractModelGrid()

                    If Not .ServiceContractID Is Nothing Then

                        'Load base set of values from cache for the grid
                        RefreshGridCombos_ServiceContractModelGrid()
                        ' The result replaces ServiceContractModelGrid_DATA.CacheItem before its
                        ' Success is checked. A failed call therefore leaves the failed result in
                        ' the cache when the exception is thrown.
                        ServiceContractModelGrid_DATA.CacheItem = APSV.DataLayer.ServiceContractModel.Get(
                            .ServiceContractID
                        )
                        If Not ServiceContractModelGrid_DATA.CacheItem.Success Then
                            Throw New ScreenDataException(ServiceContractModelGrid_DATA.CacheItem, False, False)
                        End If

                        ' Runtime permission is raised to Full only on the path where data loaded.
                        ' Design permission is set separately below: Full when the grid is filled,
                        ' Hidden when there is no contract.
                        .ServiceContractModelGrid.ControlPermissions.RuntimePermissionType = PermissionType.Full

                        'Set up records from cache 
                        Dim dt = ServiceContractModelGrid_DATA.CacheItem.Data
                        ' Adds the five bookkeeping columns that the save method reads. Existing
                        ' rows receive each column's DefaultValue, so every loaded row starts
                        ' valid, not deleted, unchanged and error-free. The save method's filters
                        ' on IsDeleted and HasChanged depend on these defaults.
                        dt.Columns.Add(New DataColumn(Fields.ServiceContractModelGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        dt.Columns.Add(New DataColumn(Fields.ServiceContractModelGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.ServiceContractModelGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.ServiceContractModelGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.ServiceContractModelGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        ' ErrorData is only non-null after a save in which some row failed. Then
                        ' the failed rows, with their flags and error text, are laid over the
                        ' freshly loaded data so the user sees what went wrong and can retry.
                        If .ServiceContractModelGrid.ErrorData IsNot Nothing Then

                            'Add any "error" records from the ErrorData table
                            Dim rowsNotFoundMessages As List(Of String) = New List(Of String)
                            ' Rows are matched on ServiceContractModelID. The LINQ comparison of
                            ' nullable integers is never True when either side is Nothing, so
                            ' loaded rows without an ID can never match a failed row.
                            For Each row As DataRow In .ServiceContractModelGrid.ErrorData.Rows
                                Dim logicalKey = row.Field(Of Integer?)(
                                    Fields.ServiceContractModelGrid_Columns.ServiceContractModelID.ColumnName
                                )
                                ' A failed row with no ID was never stored, so there is nothing to
                                ' match. A new row is built from its values and inserted at index
                                ' 0, putting unsaved failures at the top of the grid.
                                If logicalKey Is Nothing Then
                                    Dim new_row = dt.NewRow
                                    new_row.ItemArray = row.ItemArray
                                    dt.Rows.InsertAt(new_row, 0)
                                Else
                                    ' Searches the fresh data for the row that failed. The query
                                    ' is deferred, so Any and foundRows(0) below each run it again
                                    ' over dt.Rows.
                                    Dim foundRows = (From row1 As DataRow In dt.Rows
                                        Where row1.Field(Of Integer?)(
                                            Fields.ServiceContractModelGrid_Columns.ServiceContractModelID.ColumnName
                                        ) = logicalKey
                                        Select row1)
                                    ' The failed row no longer exists in the database result, so
                                    ' its error cannot be shown in the grid. The message keeps the
                                    ' error text from its first asterisk onward. For example, the
                                    ' ID 12 with text "Save failed * In use" produces
                                    ' "ServiceContractModelID: 12" followed by "* In use".
                                    If Not foundRows.Any Then
                                        Dim errorText = row.Field(Of String)(
                                            Fields.ServiceContractModelGrid_Columns.COLUMN_ERRORTEXT.ColumnName
                                        )
                                        rowsNotFoundMessages.Add(
                                            $"{Fields.ServiceContractModelGrid_Columns.ServiceContractModelID.ColumnName}: {logicalKey}{vbNewLine}{errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine}")
                                    Else
                                        ' Overwrites the matching fresh row in place. The grid
                                        ' position comes from the database order, but all values,
                                        ' including IsDeleted, HasChanged and the error flag and
                                        ' text, come from the failed row. A later save therefore
                                        ' retries the same change.
                                        dt.Rows.Item(dt.Rows.IndexOf(foundRows(0))).ItemArray = row.ItemArray
                                    End If
                                End If
                            Next

                            ' One message box lists every failed row that could not be placed.
                            ' When all failed rows were placed, no box appears.
                            If rowsNotFoundMessages.Count > 0 Then
                                MessageBoxHelper.ShowOK(
                                    $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}" &
                                    $"Rows affected:{vbNewLine & vbNewLine}" &
                                    $"{String.Join(vbNewLine, rowsNotFoundMessages.ToArray)}",
                                    False
                                )
                            End If

                            ' The error button column is shown when at least one failed row made
                            ' it onto the grid. For example, 3 failed rows with 1 not found gives
                            ' 3 > 1, so the button is Visible. If 2 of 2 are missing, then 2 > 2
                            ' is False and the button is Hidden.
                            If .ServiceContractModelGrid.ErrorData.Rows.Count > rowsNotFoundMessages.Count Then
                                Fields.ServiceContractModelGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Visible
                            Else
                                Fields.ServiceContractModelGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                            End If
                            ' While failed rows are on display, new rows cannot be added, and the
                            ' grid is marked dirty so the next ServiceContractModelGrid_Save runs
                            ' again over the carried-over flags.
                            .ServiceContractModelGrid.IsInsertable = False
                            .ServiceContractModelGrid.IsDirty = True
                        Else
                            ' With no carried errors, the grid returns to its normal state: no
                            ' error button, inserts allowed, and nothing pending.
                            Fields.ServiceContractModelGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                            .ServiceContractModelGrid.IsInsertable = True
                            .ServiceContractModelGrid.IsDirty = False
                        End If
                        ' ErrorData is consumed exactly once. Clearing it here means a second
                        ' refresh shows plain database data, and the save method starts a new
                        ' error table on its next failure.
                        .ServiceContractModelGrid.ErrorData = Nothing

                        ' dt now holds the database rows, the bookkeeping columns and any merged
                        ' failures. Design permission is raised only after the grid has its data.
                        .ServiceContractModelGrid.RefreshGrid(dt)
                        .ServiceContractModelGrid.ControlPermissions.DesignPermissionType = PermissionType.Full
                    Else
                        ' With no contract there are no models to list, so the grid is hidden.
                        ' ErrorData and IsDirty are left untouched on this path.
                        .ServiceContractModelGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If

                    'Ensure all errorbutton visibility is up to date
                    .ServiceContractModelGrid.ControlPermissions.ApplyPermissionType()

                Catch ex As ScreenDataException
                    ' A ScreenDataException carries its own message, parameter text and user
                    ' message to the abort call. Any other exception is passed with only the
                    ' method name. Either way, execution continues to the Finally block.
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, NAME_OF_METHOD:=NameOf(Refresh_ServiceContractModelGrid))
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex, NAME_OF_METHOD:=NameOf(Refresh_ServiceContractModelGrid))
                Finally
                    ' Runs on success too. If the abort flag was already set before this method
                    ' ran, the critical-error path is still taken.
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Loads model groups for the current contract and fills ModelGroupGrid using the same
        ''' fetch, merge and permission steps as the other grid refreshes. It has no combo refresh
        ''' step. Its query also depends on the contract's AssetTypeID and ClientID and on two
        ''' filter values from the Model Group tab.
        ''' </summary>
        Public Sub Refresh_ModelGroupGrid()
            With _cfg.Fields
                Try
                    ' The query arguments are the contract, asset type and client from the header
                    ' fields, plus the tab's IsServiceContractModelGroup flag and IsActive
                    ' checkbox. IsChecked.Value requires the checkbox to have a state, which
                    ' RefreshTabFilters_ModelGroupTab sets to True on the tab's first
                    ' initialisation.
                    If Not .ServiceContractID Is Nothing Then

                        'Load base set of values from cache for the grid
                        ModelGroupGrid_DATA.CacheItem = APSV.DataLayer.ModelGroup.Get(
                            Nothing,
                            .ServiceContractID,
                            .AssetTypeID,
                            .ClientID,
                            False,
                            .ModelGroup_IsServiceContractModelGroupFilter,
                            False,
                            .ModelGroup_IsActiveFilterCheckBox.IsChecked.Value
                        )
                        If Not ModelGroupGrid_DATA.CacheItem.Success Then
                            Throw New ScreenDataException(ModelGroupGrid_DATA.CacheItem, False, False)
                        End If

                        .ModelGroupGrid.ControlPermissions.RuntimePermissionType = PermissionType.Full

                        'Set up records from cache 
                        Dim dt = ModelGroupGrid_DATA.CacheItem.Data
                        dt.Columns.Add(New DataColumn(Fields.ModelGroupGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        dt.Columns.Add(New DataColumn(Fields.ModelGroupGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.ModelGroupGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.ModelGroupGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.ModelGroupGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        If .ModelGroupGrid.ErrorData IsNot Nothing Then

                            'Add any "error" records from the ErrorData table
                            Dim rowsNotFoundMessages As List(Of String) = New List(Of String)
                            ' Failed rows are matched on ModelGroupID. As in the other grids, a
                            ' failed row without an ID is placed at the top, and a row whose ID is
                            ' no longer returned is only reported in the message box.
                            For Each row As DataRow In .ModelGroupGrid.ErrorData.Rows
                                Dim logicalKey = row.Field(Of Integer?)(
                                    Fields.ModelGroupGrid_Columns.ModelGroupID.ColumnName
                                )
                                If logicalKey Is Nothing Then
                                    Dim new_row = dt.NewRow
                                    new_row.ItemArray = row.ItemArray
                                    dt.Rows.InsertAt(new_row, 0)
                                Else
                                    Dim foundRows = (From row1 As DataRow In dt.Rows
                                        Where row1.Field(Of Integer?)(
                                            Fields.ModelGroupGrid_Columns.ModelGroupID.ColumnName
                                        ) = logicalKey
                                        Select row1)
                                    If Not foundRows.Any Then
                                        ' The text from the first asterisk onward is what gets
                                        ' reported. Error text produced by Main_PreSave uses the
                                        ' same "* " line prefix.
                                        Dim errorText = row.Field(Of String)(
                                            Fields.ModelGroupGrid_Columns.COLUMN_ERRORTEXT.ColumnName
                                        )
                                        rowsNotFoundMessages.Add(
                                            $"{Fields.ModelGroupGrid_Columns.ModelGroupID.ColumnName}: {logicalKey}{vbNewLine}{errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine}")
                                    Else
                                        dt.Rows.Item(dt.Rows.IndexOf(foundRows(0))).ItemArray = row.ItemArray
                                    End If
                                End If
                            Next

                            If rowsNotFoundMessages.Count > 0 Then
                                MessageBoxHelper.ShowOK(
                                    $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}" &
                                    $"Rows affected:{vbNewLine & vbNewLine}" &
                                    $"{String.Join(vbNewLine, rowsNotFoundMessages.ToArray)}",
                                    False
                                )
                            End If

                            If .ModelGroupGrid.ErrorData.Rows.Count > rowsNotFoundMessages.Count Then
                                Fields.ModelGroupGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Visible
                            Else
                                Fields.ModelGroupGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                            End If
                            ' Insertion is blocked while failed rows are shown, and the dirty flag
                            ' ensures ModelGroupGrid_Save retries them on the next save.
                            .ModelGroupGrid.IsInsertable = False
                            .ModelGroupGrid.IsDirty = True
                        Else
                            Fields.ModelGroupGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                            .ModelGroupGrid.IsInsertable = True
                            .ModelGroupGrid.IsDirty = False
                        End If
                        .ModelGroupGrid.ErrorData = Nothing

                        .ModelGroupGrid.RefreshGrid(dt)
                        .ModelGroupGrid.ControlPermissions.DesignPermissionType = PermissionType.Full
                    Else
                        .ModelGroupGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If

                    'Ensure all errorbutton visibility is up to date
                    .ModelGroupGrid.ControlPermissions.ApplyPermissionType()

                Catch ex As ScreenDataException
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, NAME_OF_METHOD:=NameOf(Refresh_ModelGroupGrid))
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex, NAME_OF_METHOD:=NameOf(Refresh_ModelGroupGrid))
                Finally
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Loads the items of the contract's model groups into ModelGroupItemGrid. Column combos
        ''' are refreshed first, then the rows are fetched, filtered by the Model Group Item tab's
        ''' group combo and IsServiceContractModelGroup flag, and merged with any failed rows from
        ''' the last save.
        ''' </summary>
        Public Sub Refresh_ModelGroupItemGrid()
            With _cfg.Fields
                Try
                    ' Combo data is set before the ID test so the columns are bound even for a new
                    ' contract. When a contract exists, the combo refresh runs again inside the
                    ' branch and repeats both queries.
                    RefreshGridCombos_ModelGroupItemGrid()

                    If Not .ServiceContractID Is Nothing Then

                        'Load base set of values from cache for the grid
                        RefreshGridCombos_ModelGroupItemGrid()
                        ' The group filter comes from
                        ' ModelGroupItem_ModelGroupIDFilterComboBox.SelectedValue, which
                        ' RefreshTabFilters_ModelGroupItemTab fills and may preset from the spawn
                        ' parameters. Whatever value the combo holds is passed through as is.
                        ModelGroupItemGrid_DATA.CacheItem = APSV.DataLayer.ModelGroupItem.Get(
                            Nothing,
                            .ClientID,
                            .ModelGroupItem_ModelGroupIDFilterComboBox.SelectedValue,
                            .ServiceContractID,
                            False,
                            .ModelGroupItem_IsServiceContractModelGroupFilter,
                            False,
                            False
                        )
                        If Not ModelGroupItemGrid_DATA.CacheItem.Success Then
                            Throw New ScreenDataException(ModelGroupItemGrid_DATA.CacheItem, False, False)
                        End If

                        .ModelGroupItemGrid.ControlPermissions.RuntimePermissionType = PermissionType.Full

                        'Set up records from cache 
                        Dim dt = ModelGroupItemGrid_DATA.CacheItem.Data
                        dt.Columns.Add(New DataColumn(Fields.ModelGroupItemGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        dt.Columns.Add(New DataColumn(Fields.ModelGroupItemGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.ModelGroupItemGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.ModelGroupItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.ModelGroupItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        If .ModelGroupItemGrid.ErrorData IsNot Nothing Then

                            'Add any "error" records from the ErrorData table
                            Dim rowsNotFoundMessages As List(Of String) = New List(Of String)
                            ' Failed rows are matched on ModelGroupItemID, following the same
                            ' place-or-report rules as the other grids.
                            For Each row As DataRow In .ModelGroupItemGrid.ErrorData.Rows
                                Dim logicalKey = row.Field(Of Integer?)(
                                    Fields.ModelGroupItemGrid_Columns.ModelGroupItemID.ColumnName
                                )
                                If logicalKey Is Nothing Then
                                    Dim new_row = dt.NewRow
                                    new_row.ItemArray = row.ItemArray
                                    dt.Rows.InsertAt(new_row, 0)
                                Else
                                    Dim foundRows = (From row1 As DataRow In dt.Rows
                                        Where row1.Field(Of Integer?)(
                                            Fields.ModelGroupItemGrid_Columns.ModelGroupItemID.ColumnName
                                        ) = logicalKey
                                        Select row1)
                                    If Not foundRows.Any Then
                                        Dim errorText = row.Field(Of String)(
                                            Fields.ModelGroupItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName
                                        )
                                        rowsNotFoundMessages.Add(
                                            $"{Fields.ModelGroupItemGrid_Columns.ModelGroupItemID.ColumnName}: {logicalKey}{vbNewLine}{errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine}")
                                    Else
                                        dt.Rows.Item(dt.Rows.IndexOf(foundRows(0))).ItemArray = row.ItemArray
                                    End If
                                End If
                            Next

                            If rowsNotFoundMessages.Count > 0 Then
                                MessageBoxHelper.ShowOK(
                                    $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}" &
                                    $"Rows affected:{vbNewLine & vbNewLine}" &
                                    $"{String.Join(vbNewLine, rowsNotFoundMessages.ToArray)}",
                                    False
                                )
                            End If

                            If .ModelGroupItemGrid.ErrorData.Rows.Count > rowsNotFoundMessages.Count Then
                                Fields.ModelGroupItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Visible
                            Else
                                Fields.ModelGroupItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                            End If
                            ' As in the model grids, failed rows on display block new rows and
                            ' keep the grid dirty for the next ModelGroupItemGrid_Save.
                            .ModelGroupItemGrid.IsInsertable = False
                            .ModelGroupItemGrid.IsDirty = True
                        Else
                            Fields.ModelGroupItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                            .ModelGroupItemGrid.IsInsertable = True
                            .ModelGroupItemGrid.IsDirty = False
                        End If
                        .ModelGroupItemGrid.ErrorData = Nothing

                        .ModelGroupItemGrid.RefreshGrid(dt)
                        .ModelGroupItemGrid.ControlPermissions.DesignPermissionType = PermissionType.Full
                    Else
                        .ModelGroupItemGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If

                    'Ensure all errorbutton visibility is up to date
                    .ModelGroupItemGrid.ControlPermissions.ApplyPermissionType()

                Catch ex As ScreenDataException
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, NAME_OF_METHOD:=NameOf(Refresh_ModelGroupItemGrid))
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex, NAME_OF_METHOD:=NameOf(Refresh_ModelGroupItemGrid))
                Finally
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Loads the contract's service items, filtered by type and active state, together with a
        ''' child table of failure categories. Both tables are passed to the grid together. The same
        ''' merge of failed rows applies, but here the sort order buttons, rather than insertion,
        ''' are restricted while errors are shown.
        ''' </summary>
        Public Sub Refresh_ServiceItemGrid()
            With _cfg.Fields
                Try
                    ' The type filter and active checkbox come from
                    ' RefreshTabFilters_ServiceItemTab. IsChecked.Value needs the checkbox to have
                    ' a state, which that method sets to True on the tab's first initialisation.
                    If Not .ServiceContractID Is Nothing Then

                        'Load base set of values from cache for the grid
                        ServiceItemGrid_DATA.CacheItem = APSV.DataLayer.ServiceItem_List.Get(
                            .ServiceContractID,
                            .ServiceItem_ServiceItemTypeIDFilterComboBox.SelectedValue,
                            .ServiceItem_IsActiveFilterCheckBox.IsChecked.Value
                        )
                        If Not ServiceItemGrid_DATA.CacheItem.Success Then
                            Throw New ScreenDataException(ServiceItemGrid_DATA.CacheItem, False, False)
                        End If

                        .ServiceItemGrid.ControlPermissions.RuntimePermissionType = PermissionType.Full

                        'Set up records from cache 
                        Dim dt = ServiceItemGrid_DATA.CacheItem.Data
                        ' The child table is fetched for the whole contract, not filtered by the
                        ' tab's type or active filters. Its failure stops the refresh in the same
                        ' way as a failure of the parent query.
                        ServiceItemGrid_DATA.ChildCacheItem = APSV.DataLayer.ServiceItemFailureCategory_List.Get(
                            .ServiceContractID
                        )
                        If Not ServiceItemGrid_DATA.ChildCacheItem.Success Then
                            Throw New ScreenDataException(ServiceItemGrid_DATA.ChildCacheItem, False, False)
                        End If
                        ' Only the parent table gets the bookkeeping columns. The child table is
                        ' handed to RefreshGrid exactly as returned.
                        Dim dt_ChildGrid = ServiceItemGrid_DATA.ChildCacheItem.Data
                        dt.Columns.Add(New DataColumn(Fields.ServiceItemGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        dt.Columns.Add(New DataColumn(Fields.ServiceItemGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.ServiceItemGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.ServiceItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.ServiceItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        If .ServiceItemGrid.ErrorData IsNot Nothing Then

                            'Add any "error" records from the ErrorData table
                            Dim rowsNotFoundMessages As List(Of String) = New List(Of String)
                            ' Failed rows are matched on ServiceItemID. ServiceItemGrid_Save only
                            ' writes deletes and sort orders, so these are the rows that carry
                            ' failed changes.
                            For Each row As DataRow In .ServiceItemGrid.ErrorData.Rows
                                Dim logicalKey = row.Field(Of Integer?)(
                                    Fields.ServiceItemGrid_Columns.ServiceItemID.ColumnName
                                )
                                If logicalKey Is Nothing Then
                                    Dim new_row = dt.NewRow
                                    new_row.ItemArray = row.ItemArray
                                    dt.Rows.InsertAt(new_row, 0)
                                Else
                                    Dim foundRows = (From row1 As DataRow In dt.Rows
                                        Where row1.Field(Of Integer?)(
                                            Fields.ServiceItemGrid_Columns.ServiceItemID.ColumnName
                                        ) = logicalKey
                                        Select row1)
                                    If Not foundRows.Any Then
                                        Dim errorText = row.Field(Of String)(
                                            Fields.ServiceItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName
                                        )
                                        rowsNotFoundMessages.Add(
                                            $"{Fields.ServiceItemGrid_Columns.ServiceItemID.ColumnName}: {logicalKey}{vbNewLine}{errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine}")
                                    Else
                                        dt.Rows.Item(dt.Rows.IndexOf(foundRows(0))).ItemArray = row.ItemArray
                                    End If
                                End If
                            Next

                            If rowsNotFoundMessages.Count > 0 Then
                                MessageBoxHelper.ShowOK(
                                    $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}" &
                                    $"Rows affected:{vbNewLine & vbNewLine}" &
                                    $"{String.Join(vbNewLine, rowsNotFoundMessages.ToArray)}",
                                    False
                                )
                            End If

                            If .ServiceItemGrid.ErrorData.Rows.Count > rowsNotFoundMessages.Count Then
                                Fields.ServiceItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Visible
                            Else
                                Fields.ServiceItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                            End If
                            ' While failed rows are displayed, the sort order up and down buttons
                            ' drop to Visible. Without errors they return to Full. This takes the
                            ' place of the IsInsertable switch used by the model grids.
                            Fields.ServiceItemGrid_Columns.COLUMN_SORTORDERUPBUTTON.ControlPermissions.ModalPermissionType = PermissionType.Visible
                            Fields.ServiceItemGrid_Columns.COLUMN_SORTORDERDOWNBUTTON.ControlPermissions.ModalPermissionType = PermissionType.Visible
                            .ServiceItemGrid.IsDirty = True
                        Else
                            Fields.ServiceItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                            Fields.ServiceItemGrid_Columns.COLUMN_SORTORDERUPBUTTON.ControlPermissions.ModalPermissionType = PermissionType.Full
                            Fields.ServiceItemGrid_Columns.COLUMN_SORTORDERDOWNBUTTON.ControlPermissions.ModalPermissionType = PermissionType.Full
                            .ServiceItemGrid.IsDirty = False
                        End If
                        .ServiceItemGrid.ErrorData = Nothing

                        ' The parent and child tables are bound in a single call, after ErrorData
                        ' has been cleared.
                        .ServiceItemGrid.RefreshGrid(dt, dt_ChildGrid)
                        .ServiceItemGrid.ControlPermissions.DesignPermissionType = PermissionType.Full
                    Else
                        .ServiceItemGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If

                    'Ensure all errorbutton visibility is up to date
                    .ServiceItemGrid.ControlPermissions.ApplyPermissionType()

                Catch ex As ScreenDataException
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, NAME_OF_METHOD:=NameOf(Refresh_ServiceItemGrid))
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex, NAME_OF_METHOD:=NameOf(Refresh_ServiceItemGrid))
                Finally
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Loads the contract's items, filtered by the tab's active and not-active checkboxes, into
        ''' ServiceContractItemGrid. It follows the same fetch, merge and permission steps as the
        ''' other grids but never changes IsInsertable. No save method for this grid appears among
        ''' the save methods of this class, so its ErrorData is never filled by them.
        ''' </summary>
        Public Sub Refresh_ServiceContractItemGrid()
            With _cfg.Fields
                Try
                    If Not .ServiceContractID Is Nothing Then

                        'Load base set of values from cache for the grid
                        ServiceContractItemGrid_DATA.CacheItem = APSV.DataLayer.ServiceContractItem_List.Get(
                            .ServiceContractID,
                            .ServiceContractItem_IsActiveFilterCheckBox.IsChecked.Value,
                            .ServiceContractItem_IsNotActiveFilterCheckBox.IsChecked.Value
                        )
                        If Not ServiceContractItemGrid_DATA.CacheItem.Success Then
                            Throw New ScreenDataException(ServiceContractItemGrid_DATA.CacheItem, False, False)
                        End If

                        .ServiceContractItemGrid.ControlPermissions.RuntimePermissionType = PermissionType.Full

                        'Set up records from cache 
                        Dim dt = ServiceContractItemGrid_DATA.CacheItem.Data
                        dt.Columns.Add(New DataColumn(Fields.ServiceContractItemGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        dt.Columns.Add(New DataColumn(Fields.ServiceContractItemGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.ServiceContractItemGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.ServiceContractItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.ServiceContractItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        If .ServiceContractItemGrid.ErrorData IsNot Nothing Then

                            'Add any "error" records from the ErrorData table
                            Dim rowsNotFoundMessages As List(Of String) = New List(Of String)
                            ' Failed rows are matched on ServiceContractItemID, following the same
                            ' rules as the other grids.
                            For Each row As DataRow In .ServiceContractItemGrid.ErrorData.Rows
                                Dim logicalKey = row.Field(Of Integer?)(
                                    Fields.ServiceContractItemGrid_Columns.ServiceContractItemID.ColumnName
                                )
                                If logicalKey Is Nothing Then
                                    Dim new_row = dt.NewRow
                                    new_row.ItemArray = row.ItemArray
                                    dt.Rows.InsertAt(new_row, 0)
                                Else
                                    Dim foundRows = (From row1 As DataRow In dt.Rows
                                        Where row1.Field(Of Integer?)(
                                            Fields.ServiceContractItemGrid_Columns.ServiceContractItemID.ColumnName
                                        ) = logicalKey
                                        Select row1)
                                    If Not foundRows.Any Then
                                        Dim errorText = row.Field(Of String)(
                                            Fields.ServiceContractItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName
                                        )
                                        rowsNotFoundMessages.Add(
                                            $"{Fields.ServiceContractItemGrid_Columns.ServiceContractItemID.ColumnName}: {logicalKey}{vbNewLine}{errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine}")
                                    Else
                                        dt.Rows.Item(dt.Rows.IndexOf(foundRows(0))).ItemArray = row.ItemArray
                                    End If
                                End If
                            Next

                            If rowsNotFoundMessages.Count > 0 Then
                                MessageBoxHelper.ShowOK(
                                    $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}" &
                                    $"Rows affected:{vbNewLine & vbNewLine}" &
                                    $"{String.Join(vbNewLine, rowsNotFoundMessages.ToArray)}",
                                    False
                                )
                            End If

                            If .ServiceContractItemGrid.ErrorData.Rows.Count > rowsNotFoundMessages.Count Then
                                Fields.ServiceContractItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Visible
                            Else
                                Fields.ServiceContractItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                            End If
                            ' A grid with carried-over failures is marked dirty. Without them it
                            ' is marked clean.
                            .ServiceContractItemGrid.IsDirty = True
                        Else
                            Fields.ServiceContractItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                            .ServiceContractItemGrid.IsDirty = False
                        End If
                        .ServiceContractItemGrid.ErrorData = Nothing

                        .ServiceContractItemGrid.RefreshGrid(dt)
                        .ServiceContractItemGrid.ControlPermissions.DesignPermissionType = PermissionType.Full
                    Else
                        .ServiceContractItemGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If

                    'Ensure all errorbutton visibility is up to date
                    .ServiceContractItemGrid.ControlPermissions.ApplyPermissionType()

                Catch ex As ScreenDataException
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, NAME_OF_METHOD:=NameOf(Refresh_ServiceContractItemGrid))
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex, NAME_OF_METHOD:=NameOf(Refresh_ServiceContractItemGrid))
                Finally
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Loads the files attached to the contract into ServiceContractFileGrid. New files are
        ''' added by SaveFile from the file list box, not through grid rows. This refresh therefore
        ''' only shows stored files and merges back any failed deletions.
        ''' </summary>
        Public Sub Refresh_ServiceContractFileGrid()
            With _cfg.Fields
                Try
                    If Not .ServiceContractID Is Nothing Then

                        'Load base set of values from cache for the grid
                        ServiceContractFileGrid_DATA.CacheItem = APSV.DataLayer.ServiceContractFile.Get(
                            .ServiceContractID
                        )
                        If Not ServiceContractFileGrid_DATA.CacheItem.Success Then
                            Throw New ScreenDataException(ServiceContractFileGrid_DATA.CacheItem, False, False)
                        End If

                        .ServiceContractFileGrid.ControlPermissions.RuntimePermissionType = PermissionType.Full

                        'Set up records from cache 
                        Dim dt = ServiceContractFileGrid_DATA.CacheItem.Data
                        dt.Columns.Add(New DataColumn(Fields.ServiceContractFileGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        dt.Columns.Add(New DataColumn(Fields.ServiceContractFileGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.ServiceContractFileGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.ServiceContractFileGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.ServiceContractFileGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        If .ServiceContractFileGrid.ErrorData IsNot Nothing Then

                            'Add any "error" records from the ErrorData table
                            Dim rowsNotFoundMessages As List(Of String) = New List(Of String)
                            ' Failed rows are matched on ServiceContractFileID.
                            ' ServiceContractFileGrid_Save only deletes, so any carried row is a
                            ' failed deletion that keeps its IsDeleted flag.
                            For Each row As DataRow In .ServiceContractFileGrid.ErrorData.Rows
                                Dim logicalKey = row.Field(Of Integer?)(
                                    Fields.ServiceContractFileGrid_Columns.ServiceContractFileID.ColumnName
                                )
                                If logicalKey Is Nothing Then
                                    Dim new_row = dt.NewRow
                                    new_row.ItemArray = row.ItemArray
                                    dt.Rows.InsertAt(new_row, 0)
                                Else
                                    Dim foundRows = (From row1 As DataRow In dt.Rows
                                        Where row1.Field(Of Integer?)(
                                            Fields.ServiceContractFileGrid_Columns.ServiceContractFileID.ColumnName
                                        ) = logicalKey
                                        Select row1)
                                    If Not foundRows.Any Then
                                        Dim errorText = row.Field(Of String)(
                                            Fields.ServiceContractFileGrid_Columns.COLUMN_ERRORTEXT.ColumnName
                                        )
                                        rowsNotFoundMessages.Add(
                                            $"{Fields.ServiceContractFileGrid_Columns.ServiceContractFileID.ColumnName}: {logicalKey}{vbNewLine}{errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine}")
                                    Else
                                        dt.Rows.Item(dt.Rows.IndexOf(foundRows(0))).ItemArray = row.ItemArray
                                    End If
                                End If
                            Next

                            If rowsNotFoundMessages.Count > 0 Then
                                MessageBoxHelper.ShowOK(
                                    $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}" &
                                    $"Rows affected:{vbNewLine & vbNewLine}" &
                                    $"{String.Join(vbNewLine, rowsNotFoundMessages.ToArray)}",
                                    False
                                )
                            End If

                            If .ServiceContractFileGrid.ErrorData.Rows.Count > rowsNotFoundMessages.Count Then
                                Fields.ServiceContractFileGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Visible
                            Else
                                Fields.ServiceContractFileGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                            End If
                            ' Keeping the grid dirty makes the next ServiceContractFileGrid_Save
                            ' try the carried deletions again.
                            .ServiceContractFileGrid.IsDirty = True
                        Else
                            Fields.ServiceContractFileGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                            .ServiceContractFileGrid.IsDirty = False
                        End If
                        .ServiceContractFileGrid.ErrorData = Nothing

                        .ServiceContractFileGrid.RefreshGrid(dt)
                        .ServiceContractFileGrid.ControlPermissions.DesignPermissionType = PermissionType.Full
                    Else
                        .ServiceContractFileGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If

                    'Ensure all errorbutton visibility is up to date
                    .ServiceContractFileGrid.ControlPermissions.ApplyPermissionType()

                Catch ex As ScreenDataException
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, NAME_OF_METHOD:=NameOf(Refresh_ServiceContractFileGrid))
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex, NAME_OF_METHOD:=NameOf(Refresh_ServiceContractFileGrid))
                Finally
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Supplies the AssetModelID column's choices, limited to models of the contract's asset
        ''' type. It throws ScreenDataException on a failed query, so callers must run it inside
        ''' their own Try block, as Refresh_ServiceContractModelGrid does.
        ''' </summary>
        Private Sub RefreshGridCombos_ServiceContractModelGrid()
            With _cfg.Fields
                ' With no asset type, the query is skipped and the previous AssetModelID_CACHEITEM
                ' is kept. The null-conditional ?.Data then gives Nothing only if no list was ever
                ' loaded. Otherwise the earlier list is bound again.
                If .AssetTypeID IsNot Nothing Then
                    ServiceContractModelGrid_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(
                        Nothing,
                        .AssetTypeID,
                        False
                    )
                    If Not ServiceContractModelGrid_DATA.AssetModelID_CACHEITEM.Success Then
                        Throw New ScreenDataException(ServiceContractModelGrid_DATA.AssetModelID_CACHEITEM, False, False)
                    End If
                End If
                .ServiceContractModelGrid.SetComboData(Fields.ServiceContractModelGrid_Columns.AssetModelID, ServiceContractModelGrid_DATA.AssetModelID_CACHEITEM?.Data)

            End With
        End Sub

        ''' <summary>
        ''' Supplies the ModelGroupID and AssetModelID column choices for ModelGroupItemGrid. Both
        ''' lists depend only on ServiceContractID, and like the other combo method it throws
        ''' instead of catching.
        ''' </summary>
        Private Sub RefreshGridCombos_ModelGroupItemGrid()
            With _cfg.Fields
                If Not .ServiceContractID Is Nothing Then
                    ' Uses the same arguments as the Model Group Item tab's filter combo, with the
                    ' sixth argument True and the rest empty or False. The grid column therefore
                    ' offers the same groups as the tab filter.
                    ModelGroupItemGrid_DATA.ModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup.Get(
                        Nothing,
                        .ServiceContractID,
                        Nothing,
                        Nothing,
                        False,
                        True,
                        False,
                        False
                    )
                    If Not ModelGroupItemGrid_DATA.ModelGroupID_CACHEITEM.Success Then
                        Throw New ScreenDataException(ModelGroupItemGrid_DATA.ModelGroupID_CACHEITEM, False, False)
                    End If
                End If
                .ModelGroupItemGrid.SetComboData(Fields.ModelGroupItemGrid_Columns.ModelGroupID, ModelGroupItemGrid_DATA.ModelGroupID_CACHEITEM?.Data)

                If Not .ServiceContractID Is Nothing Then
                    ' The asset model choices come from the ServiceContractModel rows, the same
                    ' query that fills ServiceContractModelGrid. Models added there only appear
                    ' here after they are saved and this method runs again.
                    ModelGroupItemGrid_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.ServiceContractModel.Get(
                        .ServiceContractID
                    )
                    If Not ModelGroupItemGrid_DATA.AssetModelID_CACHEITEM.Success Then
                        Throw New ScreenDataException(ModelGroupItemGrid_DATA.AssetModelID_CACHEITEM, False, False)
                    End If
                End If
                ' With no contract, the previous AssetModelID_CACHEITEM, if any, is bound again,
                ' because the assignment above is skipped.
                .ModelGroupItemGrid.SetComboData(Fields.ModelGroupItemGrid_Columns.AssetModelID, ModelGroupItemGrid_DATA.AssetModelID_CACHEITEM?.Data)

            End With
        End Sub

        ''' <summary>
        ''' Sets the Model Group tab's filters once, on the tab's first initialisation: the
        ''' IsServiceContractModelGroup flag and the IsActive checkbox both start True. On later
        ''' calls, user changes are left alone. Refresh_ModelGroupGrid reads both values.
        ''' </summary>
        Public Sub RefreshTabFilters_ModelGroupTab()
            Try
                With _cfg.Fields
                    If Not _cfg.ModelGroupTab_IsInitialised Then
                        .ModelGroup_IsServiceContractModelGroupFilter = True
                    End If
                    If Not _cfg.ModelGroupTab_IsInitialised Then
                        .ModelGroup_IsActiveFilterCheckBox.IsChecked = True
                    End If

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, NAME_OF_METHOD:=NameOf(RefreshTabFilters_ModelGroupTab))
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, NAME_OF_METHOD:=NameOf(RefreshTabFilters_ModelGroupTab))
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Fills the Model Group Item tab's group filter combo, applies a spawn-time group on first
        ''' initialisation, and sets the IsServiceContractModelGroup flag.
        ''' Refresh_ModelGroupItemGrid reads the combo's SelectedValue, so this should run before
        ''' that refresh.
        ''' </summary>
        Public Sub RefreshTabFilters_ModelGroupItemTab()
            Try
                With _cfg.Fields
                    ' Runs even when ServiceContractID is Nothing, unlike the grid combo refresh.
                    ' The list is rebuilt on every call, not just on first initialisation.
                    TAB_MODELGROUPITEM_FILTER_DATA.ModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup.Get(
                        Nothing,
                        .ServiceContractID,
                        Nothing,
                        Nothing,
                        False,
                        True,
                        False,
                        False
                    )
                    If Not TAB_MODELGROUPITEM_FILTER_DATA.ModelGroupID_CACHEITEM.Success Then
                        Throw New ScreenDataException(TAB_MODELGROUPITEM_FILTER_DATA.ModelGroupID_CACHEITEM, False, False)
                    End If

                    ' Events are suppressed only while the combo is initialised with MODELGROUPID
                    ' as value and MODELGROUPNAME as display. They are lowered before the spawn
                    ' parameter is applied.
                    WFSV.IsSuppressEvents = True
                    .ModelGroupItem_ModelGroupIDFilterComboBox.Initialize(
                        TAB_MODELGROUPITEM_FILTER_DATA.ModelGroupID_CACHEITEM.Data,
                        ModelGroup.Fields.MODELGROUPID,
                        ModelGroup.Fields.MODELGROUPNAME
                    )
                    WFSV.IsSuppressEvents = False

                    ' The spawn-time group is applied only on the tab's first initialisation.
                    ' Because events are no longer suppressed, any handler tied to this combo sees
                    ' the selection change.
                    If _cfg.SpawnParameters.ModelGroupItem_ModelGroupID IsNot Nothing AndAlso Not _cfg.ModelGroupItemTab_IsInitialised Then .ModelGroupItem_ModelGroupIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ModelGroupItem_ModelGroupID

                    If Not _cfg.ModelGroupItemTab_IsInitialised Then
                        .ModelGroupItem_IsServiceContractModelGroupFilter = True
                    End If

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, NAME_OF_METHOD:=NameOf(RefreshTabFilters_ModelGroupItemTab))
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, NAME_OF_METHOD:=NameOf(RefreshTabFilters_ModelGroupItemTab))
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Fills the Service Item tab's type filter, restores the last remembered type from
        ''' FilterAutoPopulateHelper, and sets the active checkbox to True on first initialisation.
        ''' Refresh_ServiceItemGrid reads both filters.
        ''' </summary>
        Public Sub RefreshTabFilters_ServiceItemTab()
            Try
                With _cfg.Fields
                    ' The type list is fetched with a single Nothing argument and rebuilt on every
                    ' call.
                    TAB_SERVICEITEM_FILTER_DATA.ServiceItemTypeID_CACHEITEM = APSV.DataLayer.ServiceItemType.Get(
                        Nothing
                    )
                    If Not TAB_SERVICEITEM_FILTER_DATA.ServiceItemTypeID_CACHEITEM.Success Then
                        Throw New ScreenDataException(TAB_SERVICEITEM_FILTER_DATA.ServiceItemTypeID_CACHEITEM, False, False)
                    End If

                    WFSV.IsSuppressEvents = True
                    .ServiceItem_ServiceItemTypeIDFilterComboBox.Initialize(
                        TAB_SERVICEITEM_FILTER_DATA.ServiceItemTypeID_CACHEITEM.Data,
                        ServiceItemType.Fields.SERVICEITEMTYPEID,
                        ServiceItemType.Fields.SERVICEITEMTYPENAME
                    )
                    WFSV.IsSuppressEvents = False
                    ' Applied after events are re-enabled and on every call, not just the first.
                    ' This selection therefore does notify handlers.
                    .ServiceItem_ServiceItemTypeIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.ServiceItemTypeID

                    ' Writes back only a non-null selection. A null selection leaves the helper's
                    ' remembered value as it was rather than clearing it.
                    If .ServiceItem_ServiceItemTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                        FilterAutoPopulateHelper.ServiceItemTypeID = .ServiceItem_ServiceItemTypeIDFilterComboBox.SelectedValue
                    End If

                    If Not _cfg.ServiceItemTab_IsInitialised Then
                        .ServiceItem_IsActiveFilterCheckBox.IsChecked = True
                    End If

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, NAME_OF_METHOD:=NameOf(RefreshTabFilters_ServiceItemTab))
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, NAME_OF_METHOD:=NameOf(RefreshTabFilters_ServiceItemTab))
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' On the tab's first initialisation only, starts the two filters at active True and
        ''' not-active False. Refresh_ServiceContractItemGrid reads both with IsChecked.Value, so
        ''' they must hold a state before that refresh.
        ''' </summary>
        Public Sub RefreshTabFilters_ServiceContractItemTab()
            Try
                With _cfg.Fields
                    If Not _cfg.ServiceContractItemTab_IsInitialised Then
                        .ServiceContractItem_IsActiveFilterCheckBox.IsChecked = True
                    End If
                    If Not _cfg.ServiceContractItemTab_IsInitialised Then
                        .ServiceContractItem_IsNotActiveFilterCheckBox.IsChecked = False
                    End If

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, NAME_OF_METHOD:=NameOf(RefreshTabFilters_ServiceContractItemTab))
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, NAME_OF_METHOD:=NameOf(RefreshTabFilters_ServiceContractItemTab))
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Returns True in every state of the fields. The With block reads nothing.
        ''' </summary>
        Public Function ModelGroupTabFilters_IsValid() As Boolean
            With _cfg.Fields

                Return True

            End With
        End Function

        ''' <summary>
        ''' Returns True in every state of the fields, like the other tab filter checks.
        ''' </summary>
        Public Function ModelGroupItemTabFilters_IsValid() As Boolean
            With _cfg.Fields

                Return True

            End With
        End Function

        ''' <summary>
        ''' Returns True in every state of the fields.
        ''' </summary>
        Public Function ServiceItemTabFilters_IsValid() As Boolean
            With _cfg.Fields

                Return True

            End With
        End Function

        ''' <summary>
        ''' Returns True in every state of the fields.
        ''' </summary>
        Public Function ServiceContractItemTabFilters_IsValid() As Boolean
            With _cfg.Fields

                Return True

            End With
        End Function

        ''' <summary>
        ''' Returns the hidden ServiceContractFullName loaded by RefreshControls. For a new contract
        ''' it is Nothing until a save and refresh load a name.
        ''' </summary>
        Public Function GetScreenSubTitle() As String
            With _cfg.Fields
                Return .ServiceContractFullName

            End With
        End Function

        ''' <summary>
        ''' Checks the header before Main_Save and shows every problem in a single message box. True
        ''' means no errors were found.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields

                Dim errors As New List(Of String)

                ' Only a non-empty value is compared. For example, if MinValue is 0 and the box
                ' holds -1, the error reads "* Store After Days is less than the minimum value
                ' (0)" and the method returns False. An empty box passes.
                If .StoreAfterDaysTextBox.Value IsNot Nothing AndAlso .StoreAfterDaysTextBox.Value < .StoreAfterDaysTextBox.MinValue Then
                    errors.Add($"* Store After Days is less than the minimum value ({ .StoreAfterDaysTextBox.MinValue})")
                End If

                If errors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)

                Return (errors.Count = 0)

            End With
        End Function

        ''' <summary>
        ''' Its error list starts empty and nothing is added, so it returns True and shows no
        ''' message box.
        ''' </summary>
        Public Function ServiceContract_CheckIn_PreSave() As Boolean
            With _cfg.Fields

                Dim errors As New List(Of String)

                If errors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)

                Return (errors.Count = 0)

            End With
        End Function

        ''' <summary>
        ''' Saves the header fields in one data-layer call. The contract ID is passed along with the
        ''' values, and a Nothing ID yields a new record whose ID comes back in ReturnValue.
        ''' </summary>
        Public Function Main_Save() As Boolean
            With _cfg.Fields

                ' AssetTypeID, ClientID and ServiceTypeID are the hidden values loaded from the
                ' cache. The checkbox values use IsChecked.Value, so each of those checkboxes must
                ' hold a state, which RefreshControls gives them.
                Dim result = APSV.DataLayer.ServiceContract.Save(
                    .AssetTypeID,
                    .ClientID,
                    .IsActiveCheckBox.IsChecked.Value,
                    .NotesTextBox.Value,
                    .ServiceContractID,
                    .ServiceContractNameTextBox.Value,
                    .ServiceTypeID,
                    .IsDefaultCheckBox.IsChecked.Value,
                    .StoreAfterDaysTextBox.Value,
                    .IsAllAssetModelCheckBox.IsChecked.Value
                )
                ' Storing ReturnValue in ServiceContractID turns a new record into a loaded one.
                ' Later refreshes and grid queries key on this value, and SaveFile uses it to link
                ' uploaded files.
                If result.Success Then
                    'On Save we set what the ID is for the entire screen, the form does not know about it yet so we have to assign it manually
                    .ServiceContractID = result.ReturnValue
                    IsDirty = False
                Else
                    ' Only failures flagged as not validation are logged. Every failure,
                    ' validation or not, is shown to the user through the result's own message.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, , NameOf(Main_Save))
                    MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
                End If

                ' Copied whether the save succeeded or not, so the configuration always reflects
                ' the latest save attempt.
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation

                Return result.Success
            End With
        End Function

        ''' <summary>
        ''' Writes the check-in checkboxes for an existing contract in one call. Unlike Main_Save,
        ''' it does not update ServiceContractID, so the contract must already exist.
        ''' </summary>
        Public Function ServiceContract_CheckIn_Save() As Boolean
            With _cfg.Fields
                ' The argument order does not follow the order in which RefreshControls loads
                ' these boxes. Any change to the data-layer signature must be matched position by
                ' position here.
                Dim result = APSV.DataLayer.ServiceContract_CheckIn.Save(
                    .ServiceContractID,
                    .IsAssetModelReqCheckBox.IsChecked.Value,
                    .IsBadgeClientReqCheckBox.IsChecked.Value,
                    .IsLabelClientReqCheckBox.IsChecked.Value,
                    .IsManufacturerSerialNoReqCheckBox.IsChecked.Value,
                    .IsModuleSerialNoReqCheckBox.IsChecked.Value,
                    .IsAutoDestructionApprovedOnCheckInCheckBox.IsChecked.Value,
                    .IsCheckInPhotoReqCheckBox.IsChecked.Value,
                    .IsManufacturerReqCheckBox.IsChecked.Value,
                    .IsManufactureYearReqCheckBox.IsChecked.Value,
                    .IsDestructionApprovalDuringProcessingCheckBox.IsChecked.Value,
                    .IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox.IsChecked.Value,
                    .IsCannibalisePartsCheckBox.IsChecked.Value,
                    .IsInServiceTestingCheckBox.IsChecked.Value,
                    .IsRHDCheckBox.IsChecked.Value,
                    .IsSIMRecoveryAtDestructionCheckBox.IsChecked.Value,
                    .IsUseCase4CheckBox.IsChecked.Value
                )

                ' Success clears the header dirty flag. Failure handling matches Main_Save: log
                ' non-validation errors, then always show the message.
                If result.Success Then
                    IsDirty = False
                Else
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, , NameOf(ServiceContract_CheckIn_Save))
                    MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
                End If

                ' Overwrites the flag that Main_Save may have set, so the value reflects whichever
                ' save ran last.
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation

                Return result.Success
            End With
        End Function

        ''' <summary>
        ''' Writes the grid's pending work: deletes first, then updates and inserts for rows marked
        ''' changed and not deleted. Each failed row is copied into ErrorData with its error text,
        ''' to be merged back by Refresh_ServiceContractModelGrid. When the grid is not dirty, no
        ''' call is made.
        ''' </summary>
        Public Function ServiceContractModelGrid_Save() As Boolean
            With _cfg.Fields

                If .ServiceContractModelGrid.IsDirty Then
                    ' Counts are reset only when work will be done, so SuccessCount and ErrorCount
                    ' describe this run alone.
                    .ServiceContractModelGrid.ResetCounts()

                    'DELETE all deleted rows
                    For Each deleted_row In .ServiceContractModelGrid.Data.AsEnumerable.Where(
                        Function(deletedRow As DataRow)
                            ' Selects rows whose IsDeleted flag is True. A row whose flag is
                            ' Nothing compares to Nothing, which Where treats as not matching.
                            Return deletedRow.Field(Of Boolean?)(Fields.ServiceContractModelGrid_Columns.COLUMN_ISDELETED.ColumnName) = True
                        End Function).Select(Function(deletedRow) deletedRow)

                        ' Each deletion is sent on its own, and one failure does not stop the
                        ' rest. For example, with 3 deleted rows where the second fails, the
                        ' result is SuccessCount 2 and ErrorCount 1.
                        Dim result As ProcResult = APSV.DataLayer.ServiceContractModel.Delete(deleted_row.Field(Of Integer?)(ServiceContractModel.Fields.SERVICECONTRACTMODELID))

                        If Not result.Success Then
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, , NameOf(ServiceContractModelGrid_Save))
                            deleted_row.SetField(Fields.ServiceContractModelGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                            deleted_row.SetField(Fields.ServiceContractModelGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            ' ErrorData is created on first failure as Clone of the grid data.
                            ' DataTable.Clone copies the columns but no rows, so ImportRow below
                            ' can add the failed row with the same schema that the refresh merge
                            ' copies back through ItemArray.
                            If .ServiceContractModelGrid.ErrorData Is Nothing Then .ServiceContractModelGrid.ErrorData = .ServiceContractModelGrid.Data.Clone
                            .ServiceContractModelGrid.ErrorData.ImportRow(deleted_row)
                            ' The error text and flag are written onto the row before ImportRow,
                            ' so the copy in ErrorData carries them to the next refresh.
                            .ServiceContractModelGrid.ErrorCount += 1
                        Else
                            .ServiceContractModelGrid.SuccessCount += 1
                        End If
                    Next

                    'Update changed rows
                    For Each changed_row In .ServiceContractModelGrid.Data.AsEnumerable.Where(
                        Function(changedRow As DataRow)
                            ' A row both changed and deleted was already handled by the delete
                            ' loop and is skipped here. This keeps a single data-layer call per
                            ' row.
                            Return (changedRow.Field(Of Boolean?)(Fields.ServiceContractModelGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso
                                changedRow.Field(Of Boolean?)(Fields.ServiceContractModelGrid_Columns.COLUMN_ISDELETED.ColumnName) = False)
                        End Function).Select(Function(changedRow) changedRow)

                        ' New rows have a Nothing ServiceContractModelID, and the same Save call
                        ' handles both insert and update by passing that ID.
                        Dim result As ProcResult = APSV.DataLayer.ServiceContractModel.Save(
                            changed_row.Field(Of Integer?)(ServiceContractModel.Fields.ASSETMODELID),
                            changed_row.Field(Of Integer?)(ServiceContractModel.Fields.SERVICECONTRACTID),
                            changed_row.Field(Of Integer?)(ServiceContractModel.Fields.SERVICECONTRACTMODELID)
                        )

                        If Not result.Success Then
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, , NameOf(ServiceContractModelGrid_Save))
                            changed_row.SetField(Fields.ServiceContractModelGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                            changed_row.SetField(Fields.ServiceContractModelGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If .ServiceContractModelGrid.ErrorData Is Nothing Then .ServiceContractModelGrid.ErrorData = .ServiceContractModelGrid.Data.Clone
                            .ServiceContractModelGrid.ErrorData.ImportRow(changed_row)
                            .ServiceContractModelGrid.ErrorCount += 1
                        Else
                            .ServiceContractModelGrid.SuccessCount += 1
                        End If
                    Next

                End If

                ' Returns the grid's IsSuccess after this run. When the grid was not dirty, the
                ' counts were not reset here, so the value reflects whatever the grid already
                ' held.
                Return .ServiceContractModelGrid.IsSuccess
            End With
        End Function

        ''' <summary>
        ''' Same delete-then-save flow as ServiceContractModelGrid_Save, applied to ModelGroupGrid,
        ''' with failed rows collected in its ErrorData for Refresh_ModelGroupGrid.
        ''' </summary>
        Public Function ModelGroupGrid_Save() As Boolean
            With _cfg.Fields

                If .ModelGroupGrid.IsDirty Then
                    .ModelGroupGrid.ResetCounts()

                    'DELETE all deleted rows
                    For Each deleted_row In .ModelGroupGrid.Data.AsEnumerable.Where(
                        Function(deletedRow As DataRow)
                            Return deletedRow.Field(Of Boolean?)(Fields.ModelGroupGrid_Columns.COLUMN_ISDELETED.ColumnName) = True
                        End Function).Select(Function(deletedRow) deletedRow)

                        ' The delete takes the group ID and a second Nothing argument.
                        Dim result As ProcResult = APSV.DataLayer.ModelGroup.Delete(deleted_row.Field(Of Integer?)(ModelGroup.Fields.MODELGROUPID), Nothing)

                        If Not result.Success Then
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, , NameOf(ModelGroupGrid_Save))
                            deleted_row.SetField(Fields.ModelGroupGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                            deleted_row.SetField(Fields.ModelGroupGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If .ModelGroupGrid.ErrorData Is Nothing Then .ModelGroupGrid.ErrorData = .ModelGroupGrid.Data.Clone
                            .ModelGroupGrid.ErrorData.ImportRow(deleted_row)
                            .ModelGroupGrid.ErrorCount += 1
                        Else
                            .ModelGroupGrid.SuccessCount += 1
                        End If
                    Next

                    'Update changed rows
                    For Each changed_row In .ModelGroupGrid.Data.AsEnumerable.Where(
                        Function(changedRow As DataRow)
                            Return (changedRow.Field(Of Boolean?)(Fields.ModelGroupGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso
                                changedRow.Field(Of Boolean?)(Fields.ModelGroupGrid_Columns.COLUMN_ISDELETED.ColumnName) = False)
                        End Function).Select(Function(changedRow) changedRow)

                        ' The three flags are read as Boolean? and GetValueOrDefault turns a null
                        ' into False. For example, a new row whose IsActive cell is empty is saved
                        ' as inactive.
                        Dim result As ProcResult = APSV.DataLayer.ModelGroup.Save(
                            changed_row.Field(Of Integer?)(ModelGroup.Fields.ASSETTYPEID),
                            changed_row.Field(Of Integer?)(ModelGroup.Fields.CLIENTID),
                            changed_row.Field(Of Integer?)(ModelGroup.Fields.MODELGROUPID),
                            changed_row.Field(Of String)(ModelGroup.Fields.MODELGROUPNAME),
                            changed_row.Field(Of Integer?)(ModelGroup.Fields.SERVICECONTRACTID),
                            changed_row.Field(Of Boolean?)(ModelGroup.Fields.ISFOREIGNASSETMODELGROUP).GetValueOrDefault,
                            changed_row.Field(Of Boolean?)(ModelGroup.Fields.ISREPATASSETMODELGROUP).GetValueOrDefault,
                            changed_row.Field(Of Boolean?)(ModelGroup.Fields.ISACTIVE).GetValueOrDefault
                        )

                        If Not result.Success Then
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, , NameOf(ModelGroupGrid_Save))
                            changed_row.SetField(Fields.ModelGroupGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                            changed_row.SetField(Fields.ModelGroupGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If .ModelGroupGrid.ErrorData Is Nothing Then .ModelGroupGrid.ErrorData = .ModelGroupGrid.Data.Clone
                            .ModelGroupGrid.ErrorData.ImportRow(changed_row)
                            .ModelGroupGrid.ErrorCount += 1
                        Else
                            .ModelGroupGrid.SuccessCount += 1
                        End If
                    Next

                End If

                Return .ModelGroupGrid.IsSuccess
            End With
        End Function

        ''' <summary>
        ''' Same delete-then-save flow, applied to ModelGroupItemGrid. Failed rows are kept for
        ''' Refresh_ModelGroupItemGrid to merge back.
        ''' </summary>
        Public Function ModelGroupItemGrid_Save() As Boolean
            With _cfg.Fields

                If .ModelGroupItemGrid.IsDirty Then
                    .ModelGroupItemGrid.ResetCounts()

                    'DELETE all deleted rows
                    For Each deleted_row In .ModelGroupItemGrid.Data.AsEnumerable.Where(
                        Function(deletedRow As DataRow)
                            Return deletedRow.Field(Of Boolean?)(Fields.ModelGroupItemGrid_Columns.COLUMN_ISDELETED.ColumnName) = True
                        End Function).Select(Function(deletedRow) deletedRow)

                        Dim result As ProcResult = APSV.DataLayer.ModelGroupItem.Delete(deleted_row.Field(Of Integer?)(ModelGroupItem.Fields.MODELGROUPITEMID), Nothing)

                        If Not result.Success Then
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, , NameOf(ModelGroupItemGrid_Save))
                            deleted_row.SetField(Fields.ModelGroupItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                            deleted_row.SetField(Fields.ModelGroupItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If .ModelGroupItemGrid.ErrorData Is Nothing Then .ModelGroupItemGrid.ErrorData = .ModelGroupItemGrid.Data.Clone
                            .ModelGroupItemGrid.ErrorData.ImportRow(deleted_row)
                            .ModelGroupItemGrid.ErrorCount += 1
                        Else
                            .ModelGroupItemGrid.SuccessCount += 1
                        End If
                    Next

                    'Update changed rows
                    For Each changed_row In .ModelGroupItemGrid.Data.AsEnumerable.Where(
                        Function(changedRow As DataRow)
                            Return (changedRow.Field(Of Boolean?)(Fields.ModelGroupItemGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso
                                changedRow.Field(Of Boolean?)(Fields.ModelGroupItemGrid_Columns.COLUMN_ISDELETED.ColumnName) = False)
                        End Function).Select(Function(changedRow) changedRow)

                        ' Each item links an asset model to a group. The last argument is always
                        ' Nothing. A Nothing ModelGroupItemID on new rows makes this an insert.
                        Dim result As ProcResult = APSV.DataLayer.ModelGroupItem.Save(
                            changed_row.Field(Of Integer?)(ModelGroupItem.Fields.ASSETMODELID),
                            changed_row.Field(Of Integer?)(ModelGroupItem.Fields.MODELGROUPID),
                            changed_row.Field(Of Integer?)(ModelGroupItem.Fields.MODELGROUPITEMID),
                            Nothing
                        )

                        If Not result.Success Then
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, , NameOf(ModelGroupItemGrid_Save))
                            changed_row.SetField(Fields.ModelGroupItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                            changed_row.SetField(Fields.ModelGroupItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If .ModelGroupItemGrid.ErrorData Is Nothing Then .ModelGroupItemGrid.ErrorData = .ModelGroupItemGrid.Data.Clone
                            .ModelGroupItemGrid.ErrorData.ImportRow(changed_row)
                            .ModelGroupItemGrid.ErrorCount += 1
                        Else
                            .ModelGroupItemGrid.SuccessCount += 1
                        End If
                    Next

                End If

                Return .ModelGroupItemGrid.IsSuccess
            End With
        End Function

        ''' <summary>
        ''' Deletes service items and saves their sort order. Changed rows only send ServiceItemID
        ''' and SortOrder, so edits to other columns of this grid are not written by this method.
        ''' </summary>
        Public Function ServiceItemGrid_Save() As Boolean
            With _cfg.Fields

                If .ServiceItemGrid.IsDirty Then
                    .ServiceItemGrid.ResetCounts()

                    'DELETE all deleted rows
                    For Each deleted_row In .ServiceItemGrid.Data.AsEnumerable.Where(
                        Function(deletedRow As DataRow)
                            Return deletedRow.Field(Of Boolean?)(Fields.ServiceItemGrid_Columns.COLUMN_ISDELETED.ColumnName) = True
                        End Function).Select(Function(deletedRow) deletedRow)

                        ' The delete reads SERVICEITEMID through the ServiceItem_List field names,
                        ' matching the list query used by Refresh_ServiceItemGrid.
                        Dim result As ProcResult = APSV.DataLayer.ServiceItem.Delete(deleted_row.Field(Of Integer?)(ServiceItem_List.Fields.SERVICEITEMID))

                        If Not result.Success Then
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, , NameOf(ServiceItemGrid_Save))
                            deleted_row.SetField(Fields.ServiceItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                            deleted_row.SetField(Fields.ServiceItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If .ServiceItemGrid.ErrorData Is Nothing Then .ServiceItemGrid.ErrorData = .ServiceItemGrid.Data.Clone
                            .ServiceItemGrid.ErrorData.ImportRow(deleted_row)
                            .ServiceItemGrid.ErrorCount += 1
                        Else
                            .ServiceItemGrid.SuccessCount += 1
                        End If
                    Next

                    'Update changed rows
                    For Each changed_row In .ServiceItemGrid.Data.AsEnumerable.Where(
                        Function(changedRow As DataRow)
                            Return (changedRow.Field(Of Boolean?)(Fields.ServiceItemGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso
                                changedRow.Field(Of Boolean?)(Fields.ServiceItemGrid_Columns.COLUMN_ISDELETED.ColumnName) = False)
                        End Function).Select(Function(changedRow) changedRow)

                        ' Sort orders are saved one row at a time. A failure on one row leaves the
                        ' others saved, so the stored order can be partly updated. The failed row
                        ' returns to the grid on the next refresh.
                        Dim result As ProcResult = APSV.DataLayer.ServiceItem_SortOrder.Save(
                            changed_row.Field(Of Integer?)(ServiceItem_List.Fields.SERVICEITEMID),
                            changed_row.Field(Of Integer?)(ServiceItem_List.Fields.SORTORDER)
                        )

                        If Not result.Success Then
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, , NameOf(ServiceItemGrid_Save))
                            changed_row.SetField(Fields.ServiceItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                            changed_row.SetField(Fields.ServiceItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If .ServiceItemGrid.ErrorData Is Nothing Then .ServiceItemGrid.ErrorData = .ServiceItemGrid.Data.Clone
                            .ServiceItemGrid.ErrorData.ImportRow(changed_row)
                            .ServiceItemGrid.ErrorCount += 1
                        Else
                            .ServiceItemGrid.SuccessCount += 1
                        End If
                    Next

                End If

                Return .ServiceItemGrid.IsSuccess
            End With
        End Function

        ''' <summary>
        ''' Only processes deletions. New files are stored by SaveFile, and the grid rows themselves
        ''' are never updated here.
        ''' </summary>
        Public Function ServiceContractFileGrid_Save() As Boolean
            With _cfg.Fields

                If .ServiceContractFileGrid.IsDirty Then
                    .ServiceContractFileGrid.ResetCounts()

                    'DELETE all deleted rows
                    For Each deleted_row In .ServiceContractFileGrid.Data.AsEnumerable.Where(
                        Function(deletedRow As DataRow)
                            Return deletedRow.Field(Of Boolean?)(Fields.ServiceContractFileGrid_Columns.COLUMN_ISDELETED.ColumnName) = True
                        End Function).Select(Function(deletedRow) deletedRow)

                        ' Each failed deletion keeps IsDeleted set in ErrorData, so after the next
                        ' refresh the row still shows as pending deletion.
                        Dim result As ProcResult = APSV.DataLayer.ServiceContractFile.Delete(deleted_row.Field(Of Integer?)(ServiceContractFile.Fields.SERVICECONTRACTFILEID))

                        If Not result.Success Then
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, , NameOf(ServiceContractFileGrid_Save))
                            deleted_row.SetField(Fields.ServiceContractFileGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                            deleted_row.SetField(Fields.ServiceContractFileGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If .ServiceContractFileGrid.ErrorData Is Nothing Then .ServiceContractFileGrid.ErrorData = .ServiceContractFileGrid.Data.Clone
                            .ServiceContractFileGrid.ErrorData.ImportRow(deleted_row)
                            .ServiceContractFileGrid.ErrorCount += 1
                        Else
                            .ServiceContractFileGrid.SuccessCount += 1
                        End If
                    Next

                End If

                ' Returns the grid's IsSuccess. When the grid was not dirty, the counts were not
                ' reset here.
                Return .ServiceContractFileGrid.IsSuccess
            End With
        End Function

        ''' <summary>
        ''' Deletes the current contract in one call and returns the outcome. Failure is logged when
        ''' it is not a validation failure and always shown to the user. Nothing on the screen is
        ''' cleared here.
        ''' </summary>
        Public Function Delete() As Boolean
            With _cfg.Fields
                Dim result As ProcResult = APSV.DataLayer.ServiceContract.Delete(.ServiceContractID, Nothing)

                If result.Success Then
                    Return True
                Else
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, , NameOf(Delete))
                    MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
                    Return False
                End If

            End With
        End Function

        ''' <summary>
        ''' When the preceding save succeeded, uploads each file in FileListBox and links it to the
        ''' contract. Errors are collected in UpdateErrorList rather than stopping the loop. When
        ''' success is False, nothing is uploaded or shown.
        ''' </summary>
        Friend Sub SaveFile(ByVal success As Boolean)
            With _cfg.Fields
                If success Then
                    ' ToList takes a snapshot of the items, so the loop runs over a fixed list
                    ' even if the list box changes during the uploads.
                    For Each file As RalnoRo.WinForms.Controls.ListBoxes.ListBoxItem In .FileListBox.Items.ToList
                        ' Declared inside the loop, so it is Nothing for every file when passed to
                        ' ServiceContractFile.Save.
                        Dim assetRefID As Integer? = Nothing
                        ' Each item is cast to a Tuple(Of Integer?, String, Integer), and Item2 is
                        ' used as the full path on disk. An item of any other type makes the CType
                        ' throw.
                        Dim full_path = CType(file, Tuple(Of Integer?, String, Integer)).Item2
                        ' FileSubTypeID.Value requires a value. RefreshControls sets it to
                        ' ServiceContractFile on the first load. The contract's ClientID is passed
                        ' with the upload.
                        Dim fuHelperResult = FileUploadHelper.UploadFile(full_path, .FileSubTypeID.Value, .ClientID, Nothing, Nothing, False, Nothing)
                        ' A critical upload error skips the database link for this file only, and
                        ' its message is added to the list.
                        If fuHelperResult.IsCriticalError Then
                            .UpdateErrorList.Add(fuHelperResult.CriticalErrorMessage)
                        Else
                            Dim result As ProcResult
                            ' Links the uploaded file's FileRefID to ServiceContractID. This
                            ' relies on the ID being set, which Main_Save does for a new contract.
                            result = APSV.DataLayer.ServiceContractFile.Save(
                                fuHelperResult.FileRefID,
                                assetRefID,
                                .ServiceContractID
                            )
                            If Not result.Success Then
                                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, , NameOf(SaveFile))
                                ' The message names the file by Path.GetFileName of the same path,
                                ' so only the file name, not the folder, appears.
                                .UpdateErrorList.Add($"{"An error occurred while"} saving '{Path.GetFileName(CType(file, Tuple(Of Integer?, String, Integer)).Item2)}':{vbNewLine}{result.ErrorMessage}")
                            End If
                        End If
                    Next
                    ' UpdateErrorList is added to here but not cleared, so any entries already in
                    ' it are shown together with this run's errors, each separated by a blank
                    ' line.
                    If .UpdateErrorList.Count > 0 Then
                        MessageBoxHelper.ShowOK(
                            $"Error(s) occurred while uploading the file(s):{vbNewLine & vbNewLine}" &
                                $"{String.Join(vbNewLine & vbNewLine, .UpdateErrorList.ToArray)}",
                            False
                        )
                    End If
                End If
            End With
        End Sub

#End Region

    End Class

End Namespace
