' Loads one sales order line into the work-request editor's controls, validates two numeric inputs
' and saves the edits through a single stored-procedure call. RefreshControls drives loading: on
' first use it clears every field and takes the line ID from the spawn parameters, then
' LoadScreenData fetches the row into SCREENDATA.CacheItem. After that, each field, flag and label
' is filled from that cached row. Main_PreSave must pass before Main_Save writes the values back,
' and a successful save stores the returned ID so the next refresh reloads the saved row. IsDirty
' is cleared after a completed refresh and after a successful save.
Option Explicit On
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Controls
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.MethodsModule
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common

Namespace SalesOrderLine_WorkReq.Editor
''' <summary>
''' Holds no screen state of its own apart from IsDirty; every value it reads or writes lives on the
''' shared configuration's Fields or in SCREENDATA.
''' </summary>
Public Class DataBinder
    ''' <summary>
    ''' Shared configuration supplying the field and control set, the spawn parameters, the
    ''' initialisation and abort flags, and the custom validation methods. It is set once in the
    ''' constructor and never replaced.
    ''' </summary>
    Private ReadOnly _cfg As Configuration


    ''' <summary>
    ''' Cleared here only at the end of a completed refresh and after a successful save; any code
    ''' that sets it to True lives outside this class.
    ''' </summary>
    Public Property IsDirty As Boolean = False


    ''' <summary>
    ''' Stores the configuration only; no data is read until RefreshControls is called.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub


    ''' <summary>
    ''' Fills SCREENDATA.CacheItem with the row for the current SalesOrderLineID, or sets it to
    ''' Nothing for a new record. Every later read from the cache in RefreshControls is guarded by
    ''' SalesOrderLineID.HasValue, so a Nothing cache is never dereferenced.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            If .SalesOrderLineID.HasValue Then

                ' The nullable ID is passed as it stands; this branch runs only when it has a
                ' value.
                Dim cacheItem = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing)

                If Not cacheItem.Success Then
                    ' A failed fetch ends the refresh with an exception, so controls are never
                    ' half-filled from a failed query.
                    Throw New ScreenDataException(cacheItem, False, False)
                End If
                If Not cacheItem.IsSingleRow Then
                    ' Zero rows or several rows for one ID are both rejected, with the second
                    ' exception flag set to True to mark this case apart from a plain failure.
                    ' Every GetSingleValue call in RefreshControls relies on there being exactly
                    ' one row.
                    Throw New ScreenDataException(cacheItem, True, False)
                End If


                SCREENDATA.CacheItem = cacheItem
            Else
                ' Clearing the cache for a new record stops data from a previously loaded line
                ' from remaining in SCREENDATA.
                SCREENDATA.CacheItem = Nothing
            End If
        End With

    End Sub


    ''' <summary>
    ''' Clears and reloads every field in a fixed order, because the required flags must be read
    ''' before the labels that depend on them. The first call, made while the configuration is not
    ''' yet initialised, resets everything and seeds values from the spawn parameters. Later calls
    ''' skip the reset and re-read from the database whenever a SalesOrderLineID is set. A
    ''' ScreenDataException from any fetch propagates to the caller, and the Finally still
    ''' re-enables events.
    ''' </summary>
    Public Sub RefreshControls()
        With _cfg.Fields
            ' Events are suppressed while every field is assigned, so change handlers do not react
            ' to loaded values as if the user had typed them. The Finally below sets this back to
            ' False on every return path.
            WFSV.IsSuppressEvents = True
            Try
            ' Only the first refresh wipes the hidden fields, the flags and every text box and
            ' combo box, so the screen never starts with leftover values. Later refreshes keep
            ' what the user has entered.
            If Not _cfg.IsInitialised Then
                .ReverseRepairParentAssetInstanceID = Nothing
                .SalesOrderLineID = Nothing


                .IsCloseOnSave = False
                .ScreenDispatchOrderID = Nothing
                .StockCageStockLocationName_IsInternal = False
                .SuggestedStockCageStockLocationID = Nothing
                .AssetSerialNoTextBox.Value = Nothing
                .LayerCountTextBox.Value = Nothing
                .StockCageStockLocationNameTextBox.Value = Nothing
                .StockLayerStockLocationNameTextBox.Value = Nothing
                .SuggestedParentStockLocationFullNameTextBox.Value = Nothing
                .SuggestedStockCageStockLocationNameTextBox.Value = Nothing


                .AssetID = Nothing
                .AssetInstanceID = Nothing
                .DeliveryPalletStockLocationID = Nothing
                .HasCheckInPhoto = False
                .IsCleanAtCheckInReq = False
                .IsConveyor = False
                .IsGasRegulator = False
                .IsNoOfCapsReq = False
                .IsRepairAtCheckInReq = False
                .IsReverseRepairChildAssetReq = False
                .IsReverseRepairReq = False
                .LocationID = Nothing
                .PrevNoOfCaps = Nothing
                .TrafficLightID = Nothing
                .WorkflowTypeTrafficLightID = Nothing
                .WorkReqAtCheckInYNAnswerID_IsYes = False
                .AssetModelNameTextBox.Value = Nothing
                .AssetStatusNameTextBox.Value = Nothing
                .AssetTypeNameTextBox.Value = Nothing
                .CleanAtCheckInYNAnswerIDComboBox.SelectedValue = Nothing
                .CompositeOwnerClientNameTextBox.Value = Nothing
                .ConsignmentClientNameTextBox.Value = Nothing
                .CriticalFailureCategoryNameTextBox.Value = Nothing
                .ModelGroupNameTextBox.Value = Nothing
                .NoOfCapsTextBox.Value = Nothing
                .ParentStockLocationFullNameTextBox.Value = Nothing
                .RepairAtCheckInYNAnswerIDComboBox.SelectedValue = Nothing
                .ReturnReasonNameTextBox.Value = Nothing
                .ReverseRepairYNAnswerIDComboBox.SelectedValue = Nothing
                .ServiceContractFullNameTextBox.Value = Nothing
                .StockLocationFullNameTextBox.Value = Nothing
                .WorkFlowTypeNameTextBox.Value = Nothing

                ' Taken from the spawn parameters only after the reset above has cleared it. This
                ' decides whether the screen edits an existing line (ID present) or starts a new
                ' one (ID absent).
                .SalesOrderLineID = _cfg.SpawnParameters.SalesOrderLineID
            End If

            ' Must run before any field is read below, because every HasValue branch reads from
            ' the cache item this call fills.
            LoadScreenData()
            ' On abort the method leaves before touching any control.
            If _cfg.IsAbortAndClose Then
                Exit Sub
            End If

            ' An existing line takes its reverse-repair parent from the stored row. A new line
            ' gets it from the spawn parameters, but only on the first refresh, so later refreshes
            ' keep the earlier value.
            If .SalesOrderLineID.HasValue Then
                .ReverseRepairParentAssetInstanceID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.REVERSEREPAIRPARENTASSETINSTANCEID, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso Not _cfg.IsInitialised Then
                .ReverseRepairParentAssetInstanceID = _cfg.SpawnParameters.ReverseRepairParentAssetInstanceID
            End If
            ' An existing line never closes on save. A new line follows the spawn parameter on its
            ' first refresh.
            If .SalesOrderLineID.HasValue AndAlso Not _cfg.IsInitialised Then
                .IsCloseOnSave = False
            End If
            If Not .SalesOrderLineID.HasValue AndAlso Not _cfg.IsInitialised Then
                .IsCloseOnSave = _cfg.SpawnParameters.IsCloseOnSave
            End If
            ' Both branches assign False, so on the first refresh this flag starts False whether
            ' or not a line ID is present.
            If .SalesOrderLineID.HasValue AndAlso Not _cfg.IsInitialised Then
                .StockCageStockLocationName_IsInternal = False
            End If
            If Not .SalesOrderLineID.HasValue AndAlso Not _cfg.IsInitialised Then
                .StockCageStockLocationName_IsInternal = False
            End If
            ' Fills the serial number from the stored row. For a new record the box keeps whatever
            ' it held before.
            If .SalesOrderLineID.HasValue Then
                .AssetSerialNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETSERIALNO, True)

            End If
            ' For a new record, a serial number or stock cage name already in its box is run
            ' through the same Validated handler the control would fire, with Nothing passed as
            ' the event arguments. Any message from the handler is shown to the user. On the first
            ' refresh both boxes have just been cleared, so this only runs on later refreshes that
            ' still have no line ID.
            If Not .SalesOrderLineID.HasValue AndAlso .AssetSerialNoTextBox.Value IsNot Nothing Then
                _cfg.CustomMethodResult = _cfg.CustomMethods.AssetSerialNoTextBox_Validated(.AssetSerialNoTextBox, Nothing)
                If _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .StockCageStockLocationNameTextBox.Value IsNot Nothing Then
                _cfg.CustomMethodResult = _cfg.CustomMethods.StockCageStockLocationNameTextBox_Validated(.StockCageStockLocationNameTextBox, Nothing)
                If _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            End If
            ' The same pattern repeats for each column that follows: when a line ID exists, the
            ' value comes from the cached single row. Hidden IDs and flags are set on Fields, and
            ' display values are set on the matching text box or combo box.
            If .SalesOrderLineID.HasValue Then
                .AssetID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETID, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .AssetID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETID, True)
            End If
            If .SalesOrderLineID.HasValue Then
                .AssetInstanceID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETINSTANCEID, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .AssetInstanceID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETINSTANCEID, True)
            End If
            If .SalesOrderLineID.HasValue Then
                .DeliveryPalletStockLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.DELIVERYPALLETSTOCKLOCATIONID, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .DeliveryPalletStockLocationID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.DELIVERYPALLETSTOCKLOCATIONID, True)
            End If
            If .SalesOrderLineID.HasValue Then
                .HasCheckInPhoto = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.HASCHECKINPHOTO, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .HasCheckInPhoto = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.HASCHECKINPHOTO, True)
            End If
            If .SalesOrderLineID.HasValue Then
                .IsCleanAtCheckInReq = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISCLEANATCHECKINREQ, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .IsCleanAtCheckInReq = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISCLEANATCHECKINREQ, True)
            End If
            ' A required flag adds " *" to its label. For example, IsCleanAtCheckInReq = True
            ' gives "Cleaned?: *", and False gives "Cleaned?: ". On the first refresh of a new
            ' record all flags were reset to False, so no asterisks appear.
            If .IsCleanAtCheckInReq Then
                .CleanAtCheckInYNAnswerIDComboBox_Label.Caption = "Cleaned?: *"
            Else
                .CleanAtCheckInYNAnswerIDComboBox_Label.Caption = "Cleaned?: "
            End If
            If .SalesOrderLineID.HasValue Then
                .IsConveyor = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISCONVEYOR, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .IsConveyor = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISCONVEYOR, True)
            End If
            If .SalesOrderLineID.HasValue Then
                .IsGasRegulator = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISGASREGULATOR, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .IsGasRegulator = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISGASREGULATOR, True)
            End If
            If .SalesOrderLineID.HasValue Then
                .IsNoOfCapsReq = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISNOOFCAPSREQ, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .IsNoOfCapsReq = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISNOOFCAPSREQ, True)
            End If
            ' Uses the same asterisk rule as above, driven by IsNoOfCapsReq read just before.
            If .IsNoOfCapsReq Then
                .NoOfCapsTextBox_Label.Caption = "No of Caps Replaced: *"
            Else
                .NoOfCapsTextBox_Label.Caption = "No of Caps Replaced: "
            End If
            If .SalesOrderLineID.HasValue Then
                .IsRepairAtCheckInReq = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISREPAIRATCHECKINREQ, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .IsRepairAtCheckInReq = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISREPAIRATCHECKINREQ, True)
            End If
            ' Uses the same asterisk rule, driven by IsRepairAtCheckInReq.
            If .IsRepairAtCheckInReq Then
                .RepairAtCheckInYNAnswerIDComboBox_Label.Caption = "Non-Separation Repair?: *"
            Else
                .RepairAtCheckInYNAnswerIDComboBox_Label.Caption = "Non-Separation Repair?: "
            End If
            If .SalesOrderLineID.HasValue Then
                .IsReverseRepairChildAssetReq = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISREVERSEREPAIRCHILDASSETREQ, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .IsReverseRepairChildAssetReq = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISREVERSEREPAIRCHILDASSETREQ, True)
            End If
            If .SalesOrderLineID.HasValue Then
                .IsReverseRepairReq = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISREVERSEREPAIRREQ, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .IsReverseRepairReq = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISREVERSEREPAIRREQ, True)
            End If
            ' Uses the same asterisk rule, driven by IsReverseRepairReq.
            If .IsReverseRepairReq Then
                .ReverseRepairYNAnswerIDComboBox_Label.Caption = "Reverse Repair?: *"
            Else
                .ReverseRepairYNAnswerIDComboBox_Label.Caption = "Reverse Repair?: "
            End If
            If .SalesOrderLineID.HasValue Then
                .LocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.LOCATIONID, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .LocationID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.LOCATIONID, True)
            End If
            If .SalesOrderLineID.HasValue Then
                ' Reads the same NOOFCAPS column that fills NoOfCapsTextBox further down. After a
                ' load, both start equal, but only the text box is editable, so PrevNoOfCaps keeps
                ' the value as loaded.
                .PrevNoOfCaps = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.NOOFCAPS, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .PrevNoOfCaps = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.NOOFCAPS, True)
            End If
            If .SalesOrderLineID.HasValue Then
                .TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.TRAFFICLIGHTID, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .TrafficLightID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.TRAFFICLIGHTID, True)
            End If
            If .SalesOrderLineID.HasValue Then
                .WorkflowTypeTrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.WORKFLOWTYPETRAFFICLIGHTID, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .WorkflowTypeTrafficLightID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.WORKFLOWTYPETRAFFICLIGHTID, True)
            End If
            If .SalesOrderLineID.HasValue Then
                .WorkReqAtCheckInYNAnswerID_IsYes = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.WORKREQATCHECKINYNANSWERID_ISYES, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .WorkReqAtCheckInYNAnswerID_IsYes = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.WORKREQATCHECKINYNANSWERID_ISYES, True)
            End If
            If .SalesOrderLineID.HasValue Then
                .AssetModelNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETMODELNAME, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .AssetModelNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of System.String)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETMODELNAME, True)
            End If
            If .SalesOrderLineID.HasValue Then
                .AssetStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETSTATUSNAME, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .AssetStatusNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of System.String)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETSTATUSNAME, True)
            End If
            If .SalesOrderLineID.HasValue Then
                .AssetTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETTYPENAME, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .AssetTypeNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of System.String)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETTYPENAME, True)
            End If
            ' Each Yes/No combo box is set up in the same three steps: set its permission type,
            ' fetch the Yes/No list, then bind it by ID and name. This happens on every refresh,
            ' not only the first.
            .CleanAtCheckInYNAnswerIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Alternate
            SCREENDATA.CleanAtCheckInYNAnswerIDComboBox_CACHEITEM = APSV.DataLayer.YNAnswer_YesNo.Get(Nothing, Nothing)
            ' A failed lookup fetch throws just as a failed row fetch does, so a combo box is
            ' never bound to a failed result.
            If Not SCREENDATA.CleanAtCheckInYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CleanAtCheckInYNAnswerIDComboBox_CACHEITEM, False, False)
            ' The list is bound before SelectedValue is set below, so the stored answer ID is
            ' applied against the loaded items.
            .CleanAtCheckInYNAnswerIDComboBox.Initialize(SCREENDATA.CleanAtCheckInYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer_YesNo.Fields.YNANSWERID, Silos.YNAnswer_YesNo.Fields.YNANSWERNAME)
            If .SalesOrderLineID.HasValue Then
                ' For a new record no value is assigned here. On the first refresh the combo box
                ' therefore stays at the Nothing set during the reset.
                .CleanAtCheckInYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.CLEANATCHECKINYNANSWERID, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .CleanAtCheckInYNAnswerIDComboBox.SelectedValue = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.CLEANATCHECKINYNANSWERID, True)
            End If
            If .SalesOrderLineID.HasValue Then
                .CompositeOwnerClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.COMPOSITEOWNERCLIENTNAME, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .CompositeOwnerClientNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of System.String)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.COMPOSITEOWNERCLIENTNAME, True)
            End If
            If .SalesOrderLineID.HasValue Then
                .ConsignmentClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.CONSIGNMENTCLIENTNAME, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .ConsignmentClientNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of System.String)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.CONSIGNMENTCLIENTNAME, True)
            End If
            If .SalesOrderLineID.HasValue Then
                .CriticalFailureCategoryNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.CRITICALFAILURECATEGORYNAME, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .CriticalFailureCategoryNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of System.String)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.CRITICALFAILURECATEGORYNAME, True)
            End If
            If .SalesOrderLineID.HasValue Then
                .ModelGroupNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.MODELGROUPNAME, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .ModelGroupNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of System.String)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.MODELGROUPNAME, True)
            End If
            If .SalesOrderLineID.HasValue Then
                ' This text box is editable and is checked against its MinValue in Main_PreSave.
                ' It is passed to the save procedure in Main_Save.
                .NoOfCapsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.NOOFCAPS, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .NoOfCapsTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.NOOFCAPS, True)
            End If
            If .SalesOrderLineID.HasValue Then
                .ParentStockLocationFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.PARENTSTOCKLOCATIONFULLNAME, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .ParentStockLocationFullNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of System.String)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.PARENTSTOCKLOCATIONFULLNAME, True)
            End If
            .RepairAtCheckInYNAnswerIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Alternate
            ' Each combo box fetches and stores its own copy of the Yes/No list in its own
            ' SCREENDATA slot, so the three lists are bound independently.
            SCREENDATA.RepairAtCheckInYNAnswerIDComboBox_CACHEITEM = APSV.DataLayer.YNAnswer_YesNo.Get(Nothing, Nothing)
            If Not SCREENDATA.RepairAtCheckInYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.RepairAtCheckInYNAnswerIDComboBox_CACHEITEM, False, False)
            .RepairAtCheckInYNAnswerIDComboBox.Initialize(SCREENDATA.RepairAtCheckInYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer_YesNo.Fields.YNANSWERID, Silos.YNAnswer_YesNo.Fields.YNANSWERNAME)
            If .SalesOrderLineID.HasValue Then
                .RepairAtCheckInYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.REPAIRATCHECKINYNANSWERID, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .RepairAtCheckInYNAnswerIDComboBox.SelectedValue = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.REPAIRATCHECKINYNANSWERID, True)
            End If
            If .SalesOrderLineID.HasValue Then
                .ReturnReasonNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.RETURNREASONNAME, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .ReturnReasonNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of System.String)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.RETURNREASONNAME, True)
            End If
            .ReverseRepairYNAnswerIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Alternate
            ' This is the third and last Yes/No combo box, set up like the other two. Its selected
            ' ID is one of the three answers passed to the save procedure.
            SCREENDATA.ReverseRepairYNAnswerIDComboBox_CACHEITEM = APSV.DataLayer.YNAnswer_YesNo.Get(Nothing, Nothing)
            If Not SCREENDATA.ReverseRepairYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ReverseRepairYNAnswerIDComboBox_CACHEITEM, False, False)
            .ReverseRepairYNAnswerIDComboBox.Initialize(SCREENDATA.ReverseRepairYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer_YesNo.Fields.YNANSWERID, Silos.YNAnswer_YesNo.Fields.YNANSWERNAME)
            If .SalesOrderLineID.HasValue Then
                .ReverseRepairYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.REVERSEREPAIRYNANSWERID, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .ReverseRepairYNAnswerIDComboBox.SelectedValue = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.REVERSEREPAIRYNANSWERID, True)
            End If
            If .SalesOrderLineID.HasValue Then
                .ServiceContractFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.SERVICECONTRACTFULLNAME, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .ServiceContractFullNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of System.String)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.SERVICECONTRACTFULLNAME, True)
            End If
            If .SalesOrderLineID.HasValue Then
                .StockLocationFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.STOCKLOCATIONFULLNAME, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .StockLocationFullNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of System.String)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.STOCKLOCATIONFULLNAME, True)
            End If
            If .SalesOrderLineID.HasValue Then
                .WorkFlowTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.String)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.WORKFLOWTYPENAME, True)
            End If
            If Not .SalesOrderLineID.HasValue AndAlso .SalesOrderLineID.HasValue Then
                .WorkFlowTypeNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of System.String)(Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.WORKFLOWTYPENAME, True)
            End If
            ' Reached only when the refresh runs to the end. An abort exit or an exception leaves
            ' IsDirty unchanged, although the Finally still turns event suppression off.
            Me.IsDirty = False
            Finally
                WFSV.IsSuppressEvents = False
            End Try
        End With

    End Sub


    Public Sub SetControlInitialValues()
    End Sub


    ''' <summary>
    ''' Checks the two numeric inputs against each control's own MinValue and collects one message
    ''' per breach. All messages are shown together in one box. It returns True only when the list
    ''' is empty, so Main_Save is meant to run only after this returns True.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        With _cfg.Fields
            Dim result As New List(Of String)
            ' An empty box is skipped because AndAlso stops at the Nothing check, so a blank value
            ' passes. For example, with MinValue 1 and a value of 0, this adds "* No of Layers is
            ' less than the minimum value (1)". No maximum or required check is made here.
            If Not .LayerCountTextBox.Value Is Nothing AndAlso .LayerCountTextBox.Value < .LayerCountTextBox.MinValue Then result.Add(String.Format("* No of Layers is less than the minimum value ({0})", .LayerCountTextBox.MinValue))
            If Not .NoOfCapsTextBox.Value Is Nothing AndAlso .NoOfCapsTextBox.Value < .NoOfCapsTextBox.MinValue Then result.Add(String.Format("* No of Caps Replaced is less than the minimum value ({0})", .NoOfCapsTextBox.MinValue))

            ' Messages are joined with line breaks. If both fields fail, the user sees two lines
            ' in one dialog rather than two dialogs.
            If result.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, result), False)

            ' Returning False when any message was added lets the caller stop before saving.
            Return result.Count = 0
        End With
    End Function


    ''' <summary>
    ''' Sends the edited values to the save procedure in a single call. On success it adopts the
    ''' returned ID and clears IsDirty. On failure it shows the user an error message and leaves
    ''' IsDirty as it was. The return value tells the caller whether the write succeeded.
    ''' </summary>
    Public Function Main_Save() As Boolean
        With _cfg.Fields
            ' The arguments are positional: the line ID (Nothing for a new record), the cage and
            ' layer names, caps count, the three Yes/No answer IDs, and the screen dispatch order
            ' ID, with Nothing in the remaining slots. The argument order must match the
            ' procedure's parameter list.
            Dim procResult = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationID.Execute(.SalesOrderLineID, .StockCageStockLocationNameTextBox.Value, .StockLayerStockLocationNameTextBox.Value, .NoOfCapsTextBox.Value, .CleanAtCheckInYNAnswerIDComboBox.SelectedValue, .RepairAtCheckInYNAnswerIDComboBox.SelectedValue, .ReverseRepairYNAnswerIDComboBox.SelectedValue, Nothing, Nothing, Nothing, Nothing, .ScreenDispatchOrderID, Nothing)

            If procResult.Success Then
                ' Storing the returned ID turns a new record into an existing one. The next
                ' RefreshControls then loads the saved row through the cache path instead of
                ' treating the screen as new.
                .SalesOrderLineID = procResult.ReturnValue
                Me.IsDirty = False
            Else
                ' Only failures that are not validation errors are logged. Validation failures are
                ' shown to the user but not logged.
                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
            End If

            ' Set on both success and failure, so the configuration always reflects the most
            ' recent save attempt rather than an older one.
            _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

            ' Mirrors the procedure's success flag, so the caller can decide whether to close or
            ' stay on the screen after the save.
            Return procResult.Success
        End With
    End Function


End Class
End Namespace
