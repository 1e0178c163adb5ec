' Loads one sales order and its child lists into the screen's shared fields and controls, and
' writes edits back through the data layer. RefreshControls blanks everything on first entry,
' fetches the order row through LoadScreenData into SCREENDATA.CacheItem, then copies columns into
' fields and combos while WFSV.IsSuppressEvents is True. Each Refresh_* grid method reloads one
' child list and merges back rows that failed in the last save. The PreSave, Save, grid Save and
' SaveFile methods validate and persist, parking failed grid rows in each grid's ErrorData so the
' next grid refresh shows them again.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace SalesOrder.Details
  Public Class DataBinder
    ' Private data
    Private Const CurrentSource As String = "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\DataBinder.vb"
    ''' <summary>
    ''' Screen configuration shared with the rest of the screen. Its Fields object holds every value
    ''' and control this class reads and writes. IsInitialised, IsAbortAndClose and SpawnParameters
    ''' steer how RefreshControls behaves. It is set once in the constructor and never replaced.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ' Public properties
    Public Property IsDirty As Boolean = False
    ' Public methods
    Public Sub New(configuration As Configuration)

      ' Only stores the configuration; no data is fetched here, so fields hold no order values
      ' until RefreshControls has run.
      _cfg = configuration
      IsDirty = False

    End Sub
    ' PRIVATE METHODS
    Private Sub LoadScreenData()

      ' Fetches the single sales order row for the current SalesOrderID and keeps it in
      ' SCREENDATA.CacheItem. Every later GetSingleValue call in RefreshControls reads that cache
      ' item. Failures are thrown as ScreenDataException to the caller; this method does not touch
      ' the abort flag itself.
      With _cfg.Fields

        ' A null SalesOrderID means a new order. Nothing is fetched and the cache item is cleared,
        ' and RefreshControls skips every field copy guarded by the same check, so the Nothing
        ' cache item is never read.
        If (.SalesOrderID IsNot Nothing) Then

          Dim item As GALROREN.Common.DAL.Framework.CacheItem = APSV.DataLayer.SalesOrder.Get(.SalesOrderID, Nothing)
          ' Three checks run in order: the query must succeed, it must report a single row, and
          ' that row must carry a non-null ID. Each case passes different Boolean arguments to
          ' ScreenDataException, so the caller receives a different error for each.
          If (Not item.Success) Then Throw New ScreenDataException(item, False, False)
          If (Not item.IsSingleRow) Then Throw New ScreenDataException(item, True, False)
          ' Read straight from row 0 of the table; because IsSingleRow has already passed, that
          ' row is the only one.
          Dim dbID = item.Data.Rows(0).Field(Of Integer?)(Silos.SalesOrder.Fields.SALESORDERID)
          If (dbID Is Nothing) Then Throw New ScreenDataException("An error occurred while filtering results for 'SalesOrderLine_OriginalServiceContractIDFilterComboBox': 'SalesOrderID' is NULL", False, True, Nothing, item.ParameterText)
          ' Assigned only after all three checks pass, so a load that throws leaves whatever cache
          ' item was there before in place.
          SCREENDATA.CacheItem = item

        Else

          SCREENDATA.CacheItem = Nothing

        End If

      End With

    End Sub
    ' PUBLIC METHODS
    ' - REFRESH CONTROLS
    Public Sub RefreshControls()
      ' Purpose : Refresh data & non-repeating controls on the general tab of the screen
      '
      With _cfg.Fields

        ' Disable events during control re-loading
        WFSV.IsSuppressEvents = True

        ' Clear fields on first entry
        If (_cfg.IsInitialised = False) Then

          ' First entry only (IsInitialised False): every ID, count and flag is reset so that
          ' loading starts from a known blank state. Flags go to False and IDs, counts, names and
          ' paths go to Nothing. SalesOrderID is cleared here too, then set again from
          ' SpawnParameters at the end of this block.
          .ClientID = Nothing
          .ConsignmentClientID = Nothing
          .HasConsignmentSummaryRecipient = False
          .HasMissingRepatriationNotification = False
          .HasNoDisposal = False
          .HasNoRepatriation = False
          .HasNoSalesOrderLineImport = False
          .HasNoSalesOrderTransferLineImport = False
          .HasNoTriageRefurbishment = False
          .HasOriginatorSummaryRecipient = False
          .HasSalesOrderLine = False
          .HasSalesOrderLineImport = False
          .HasSalesOrderTransferLine = False
          .HasSalesOrderTransferLineImport = False
          .IsCheckedIn = False
          .IsConfirmed = False
          .IsConsignmentClientOwner = False
          .IsIncoming = False
          .IsInvalidServiceContractTransfer = False
          .IsNotCheckedIn = False
          .IsNotConfirmed = False
          .IsNotIncoming = False
          .IsOpenTransfer = False
          .IsQuarantineTransferAdd = False
          .IsQuarantineTransferRemove = False
          .IsRepatriationTransfer = False
          .IsServiceContractTransfer = False
          .IsTHN = False
          .IsTHNAndIsIncoming = False
          .IsTransfer = False
          .LocationID = Nothing
          .OriginatorClientID = Nothing
          .RepatriatedFromClientID = Nothing
          .SalesOrderFullName = Nothing
          .SalesOrderID = Nothing
          .SalesOrderLineForeignAssetCount = Nothing
          .SalesOrderLineNotCheckedInCount = Nothing
          .SalesOrderStatusID = Nothing
          .SalesOrderTransferLineCount = Nothing
          .SalesOrderTypeID = Nothing
          .TrafficLightID = Nothing
          .SourceFilePath = Nothing

          ' Control values are cleared through the controls themselves (Value, IsChecked,
          ' SelectedValue) rather than through backing fields. These assignments happen while
          ' WFSV.IsSuppressEvents is True.
          .ActualDeliveryDateTimeTextBox.Value = Nothing
          .ConsignmentClientNameTextBox.Value = Nothing
          .DeliveryPalletCountTextBox.Value = Nothing
          .ExpectedPalletCountTextBox.Value = Nothing
          .IsChargeableCheckBox.IsChecked = False
          .IsNonConformingCheckBox.IsChecked = False
          .LocationNameTextBox.Value = Nothing
          .NonConformanceNotesTextBox.Value = Nothing
          .OrderDateTimeTextBox.Value = Nothing
          .OrderNotesTextBox.Value = Nothing
          .OriginatorClientNameTextBox.Value = Nothing
          .RepatriatedFromClientNameTextBox.Value = Nothing
          .SalesOrderLoadID = Nothing
          .SalesOrderNoTextBox.Value = Nothing
          .SalesOrderStatusNameTextBox.Value = Nothing
          .SalesOrderTypeNameTextBox.Value = Nothing
          .ScheduledCollectionDateTextBox.Value = Nothing
          .ScheduledDeliveryDateTextBox.Value = Nothing
          .TransportCostTextBox.Value = Nothing
          .UnloadedWeightTextBox.Value = Nothing
          .WeighbridgeTicketNameTextBox.Value = Nothing

          ' Combo selections, IsInvoiceGroup and FileSubTypeID are reset here as well. Later steps
          ' in this method decide them again from the order row or from the lookups.
          .CollectionAddressIDComboBox.SelectedValue = Nothing
          .ClientInvoiceGroupTypeIDComboBox.SelectedValue = Nothing
          .IsInvoiceGroup = False
          .ClientInvoiceGroupIDComboBox.SelectedValue = Nothing
          .FileSubTypeID = Nothing
          .ActualDeliveryTextTextBox.Value = Nothing
          .AddedTextTextBox.Value = Nothing
          .CancelledTextTextBox.Value = Nothing
          .CheckedInTextTextBox.Value = Nothing
          .ConfirmedTextTextBox.Value = Nothing
          .DisposalReportSentTextTextBox.Value = Nothing
          .LastUpdatedTextTextBox.Value = Nothing
          .RepatriationReportSentTextTextBox.Value = Nothing
          .TriageConsignmentReportSentTextTextBox.Value = Nothing
          .TriageOriginatorReportSentTextTextBox.Value = Nothing

          '- set the screen primary key from the SpawnParameters class
          .SalesOrderID = _cfg.SpawnParameters.SalesOrderID

        End If

        ' Load the data for the screen
        LoadScreenData()
        ' LoadScreenData reports failure by throwing, so this flag shows abort state already held
        ' in _cfg. Events are switched back on before the early return so the screen is not left
        ' with them suppressed.
        If (_cfg.IsAbortAndClose = True) Then

          ' An error has occurred
          WFSV.IsSuppressEvents = False
          Return

        End If

        ' Set fields

        If (.SalesOrderID IsNot Nothing) Then
          ' Every copy below is guarded by SalesOrderID, so a new order never reads
          ' SCREENDATA.CacheItem, which is Nothing in that case. ClientID and ConsignmentClientID
          ' are both read from the consignment client column. ClientID later decides whether the
          ' invoice group combo is loaded and made editable.
          .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.CONSIGNMENTCLIENTID, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .ConsignmentClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.CONSIGNMENTCLIENTID, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          ' The Has and Is flags use GetSingleValue(Of Boolean) while IDs and counts use (Of
          ' Integer?). The type argument has to match what the column holds for each field.
          .HasConsignmentSummaryRecipient = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.HASCONSIGNMENTSUMMARYRECIPIENT, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .HasMissingRepatriationNotification = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.HASMISSINGREPATRIATIONNOTIFICATION, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .HasNoDisposal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.HASNODISPOSAL, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .HasNoRepatriation = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.HASNOREPATRIATION, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .HasNoSalesOrderLineImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.HASNOSALESORDERLINEIMPORT, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .HasNoSalesOrderTransferLineImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.HASNOSALESORDERTRANSFERLINEIMPORT, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .HasNoTriageRefurbishment = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.HASNOTRIAGEREFURBISHMENT, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .HasOriginatorSummaryRecipient = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.HASORIGINATORSUMMARYRECIPIENT, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .HasSalesOrderLine = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.HASSALESORDERLINE, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .HasSalesOrderLineImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.HASSALESORDERLINEIMPORT, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .HasSalesOrderTransferLine = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.HASSALESORDERTRANSFERLINE, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .HasSalesOrderTransferLineImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.HASSALESORDERTRANSFERLINEIMPORT, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          ' The check-in and confirmation states arrive as separate positive and negative flags
          ' (IsCheckedIn and IsNotCheckedIn, and so on). Each is read from its own column; neither
          ' is derived from the other here.
          .IsCheckedIn = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISCHECKEDIN, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .IsConfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISCONFIRMED, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .IsConsignmentClientOwner = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISCONSIGNMENTCLIENTOWNER, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .IsIncoming = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISINCOMING, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .IsInvalidServiceContractTransfer = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISINVALIDSERVICECONTRACTTRANSFER, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .IsNotCheckedIn = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISNOTCHECKEDIN, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .IsNotConfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISNOTCONFIRMED, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .IsNotIncoming = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISNOTINCOMING, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .IsOpenTransfer = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISOPENTRANSFER, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .IsQuarantineTransferAdd = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISQUARANTINETRANSFERADD, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .IsQuarantineTransferRemove = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISQUARANTINETRANSFERREMOVE, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .IsRepatriationTransfer = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISREPATRIATIONTRANSFER, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .IsServiceContractTransfer = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISSERVICECONTRACTTRANSFER, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .IsTHN = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISTHN, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .IsTHNAndIsIncoming = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISTHNANDISINCOMING, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .IsTransfer = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISTRANSFER, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          ' LocationID, OriginatorClientID and RepatriatedFromClientID are kept as plain IDs and
          ' sent back unchanged by Main_Save. OriginatorClientID also decides, further down,
          ' whether the collection address combo is loaded.
          .LocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.LOCATIONID, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .OriginatorClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.ORIGINATORCLIENTID, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .RepatriatedFromClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.REPATRIATEDFROMCLIENTID, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          ' SalesOrderFullName is read as a string; GetScreenSubTitle returns it as-is, so it
          ' stays Nothing for a new order.
          .SalesOrderFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.SALESORDERFULLNAME, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          ' The counts are Integer?, so a null column leaves the field Nothing rather than 0.
          .SalesOrderLineForeignAssetCount = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.SALESORDERLINEFOREIGNASSETCOUNT, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .SalesOrderLineNotCheckedInCount = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.SALESORDERLINENOTCHECKEDINCOUNT, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .SalesOrderStatusID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.SALESORDERSTATUSID, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .SalesOrderTransferLineCount = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.SALESORDERTRANSFERLINECOUNT, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .SalesOrderTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.SALESORDERTYPEID, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.TRAFFICLIGHTID, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          ' DateTime?, Integer? and Decimal? values go straight into the text boxes' Value
          ' properties. A null column leaves the control empty.
          .ActualDeliveryDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.SalesOrder.Fields.ACTUALDELIVERYDATETIME, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .ConsignmentClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.CONSIGNMENTCLIENTNAME, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .DeliveryPalletCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.DELIVERYPALLETCOUNT, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .ExpectedPalletCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.EXPECTEDPALLETCOUNT, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .IsChargeableCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISCHARGEABLE, True)
        End If
        ' For an existing order the box follows the stored flag. For a new order it is forced to
        ' False only on first entry, so a tick the user makes survives later refreshes of an
        ' unsaved order: with SalesOrderID Nothing and IsInitialised True, neither branch runs.
        If (.SalesOrderID Is Nothing) AndAlso (Not _cfg.IsInitialised) Then
          .IsChargeableCheckBox.IsChecked = False
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .IsNonConformingCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISNONCONFORMING, True)
        End If
        ' Same rule as the chargeable box: stored value for an existing order, False on first
        ' entry of a new one, untouched otherwise.
        If (.SalesOrderID Is Nothing) AndAlso (Not _cfg.IsInitialised) Then
          .IsNonConformingCheckBox.IsChecked = False
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .LocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.LOCATIONNAME, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .NonConformanceNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.NONCONFORMANCENOTES, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .OrderDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.SalesOrder.Fields.ORDERDATETIME, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .OrderNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.ORDERNOTES, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .OriginatorClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.ORIGINATORCLIENTNAME, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .RepatriatedFromClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.REPATRIATEDFROMCLIENTNAME, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          ' SalesOrderLoadID holds the raw ID, while the selector shows a load number looked up
          ' from it. The display call therefore follows unconditionally, and it clears the
          ' selector itself when the ID is Nothing.
          .SalesOrderLoadID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.SALESORDERLOADID, True)
        End If
        SalesOrderLoadIDSelector_SetDisplayValue()

        If (.SalesOrderID IsNot Nothing) Then
          ' The order number is read as Integer? and shown in a text box; it is not sent back by
          ' either Save method.
          .SalesOrderNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.SALESORDERNO, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .SalesOrderStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.SALESORDERSTATUSNAME, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .SalesOrderTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.SALESORDERTYPENAME, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .ScheduledCollectionDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.SalesOrder.Fields.SCHEDULEDCOLLECTIONDATE, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .ScheduledDeliveryDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.SalesOrder.Fields.SCHEDULEDDELIVERYDATE, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          ' Transport cost and unloaded weight are Decimal? columns. Only TransportCostTextBox is
          ' range-checked in Main_PreSave and sent in the save call.
          .TransportCostTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.TRANSPORTCOST, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .UnloadedWeightTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.UNLOADEDWEIGHT, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .WeighbridgeTicketNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.WEIGHBRIDGETICKETNAME, True)
        End If


        ' The invoice group type list is fetched and the combo initialised for new and existing
        ' orders alike. The stored selection is applied only afterwards, once the combo holds its
        ' items. A failed fetch throws out of RefreshControls, which has no handler of its own.
        SCREENDATA.ClientInvoiceGroupTypeIDComboBox_CACHEITEM = APSV.DataLayer.ClientInvoiceGroupType.Get(Nothing, True)
        If (Not SCREENDATA.ClientInvoiceGroupTypeIDComboBox_CACHEITEM.Success) Then Throw New ScreenDataException(SCREENDATA.ClientInvoiceGroupTypeIDComboBox_CACHEITEM, False, False)
        .ClientInvoiceGroupTypeIDComboBox.Initialize(
          SCREENDATA.ClientInvoiceGroupTypeIDComboBox_CACHEITEM.Data,
          Silos.ClientInvoiceGroupType.Fields.CLIENTINVOICEGROUPTYPEID,
          Silos.ClientInvoiceGroupType.Fields.CLIENTINVOICEGROUPTYPENAME
        )

        If (.SalesOrderID IsNot Nothing) Then
          .ClientInvoiceGroupTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.CLIENTINVOICEGROUPTYPEID, True)
        End If


        ' Taken together, these two checks set FileSubTypeID to the sales order file subtype on
        ' first entry, whatever SalesOrderID holds. On later refreshes it keeps its value.
        ' SaveFile reads FileSubTypeID.Value, so it depends on this step having run.
        If (.SalesOrderID IsNot Nothing) AndAlso (Not _cfg.IsInitialised) Then
          .FileSubTypeID = CInt(Common.DAL.Constants.Enums.FileSubType.SalesOrderFile)
        End If
        If (.SalesOrderID Is Nothing) AndAlso (Not _cfg.IsInitialised) Then
          .FileSubTypeID = CInt(Common.DAL.Constants.Enums.FileSubType.SalesOrderFile)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          ' The text fields below are string columns copied unchanged into their text boxes; none
          ' of them is passed to the save call.
          .ActualDeliveryTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.ACTUALDELIVERYTEXT, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .AddedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.ADDEDTEXT, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .CancelledTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.CANCELLEDTEXT, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .CheckedInTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.CHECKEDINTEXT, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .ConfirmedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.CONFIRMEDTEXT, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .DisposalReportSentTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.DISPOSALREPORTSENTTEXT, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .LastUpdatedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.LASTUPDATEDTEXT, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .RepatriationReportSentTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.REPATRIATIONREPORTSENTTEXT, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .TriageConsignmentReportSentTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.TRIAGECONSIGNMENTREPORTSENTTEXT, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .TriageOriginatorReportSentTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.TRIAGEORIGINATORREPORTSENTTEXT, True)
        End If

        ' The collection address combo depends on the originator client. With one, the combo is
        ' made editable and filled with that client's addresses for this order. Without one, it is
        ' set to view only and is not re-initialised, so it keeps any items it already had.
        If (.OriginatorClientID IsNot Nothing) Then

          .CollectionAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.EDIT
          SCREENDATA.CollectionAddressIDComboBox_CACHEITEM = APSV.DataLayer.Address_BySalesOrderID.Get(.OriginatorClientID, .SalesOrderID)
          If (Not SCREENDATA.CollectionAddressIDComboBox_CACHEITEM.Success) Then Throw New ScreenDataException(SCREENDATA.CollectionAddressIDComboBox_CACHEITEM, False, False)
          .CollectionAddressIDComboBox.Initialize(
            SCREENDATA.CollectionAddressIDComboBox_CACHEITEM.Data,
            Silos.Address_BySalesOrderID.Fields.ADDRESSID,
            Silos.Address_BySalesOrderID.Fields.SHORTADDRESSTEXT
          )

        Else

          .CollectionAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.VIEW

        End If

        ' The stored selection is applied after the list is loaded. When OriginatorClientID is
        ' Nothing, the value is set on a combo that this call did not refill.
        If (.SalesOrderID IsNot Nothing) Then
          .CollectionAddressIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.COLLECTIONADDRESSID, True)
        End If

        If (.SalesOrderID IsNot Nothing) Then
          .IsInvoiceGroup = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISINVOICEGROUP, True)
        End If
        ' For an existing order IsInvoiceGroup comes from the order row. For a new order it is
        ' looked up from the selected invoice group type, and it is left unchanged when no type is
        ' selected. Example: a new order with a type whose ISINVOICEGROUP is True gives
        ' IsInvoiceGroup True, and the label below gains its asterisk.
        If (.SalesOrderID Is Nothing) Then
          If (.ClientInvoiceGroupTypeIDComboBox.SelectedValue IsNot Nothing) Then
            .IsInvoiceGroup = APSV.DataLayer.ClientInvoiceGroupType.Get(.ClientInvoiceGroupTypeIDComboBox.SelectedValue, False).GetSingleValue(Of Boolean)(Silos.ClientInvoiceGroupType.Fields.ISINVOICEGROUP, True)
          End If
        End If
        ' The asterisk in the caption is the only effect of IsInvoiceGroup in this method:
        ' 'Invoice Group: *' when True, 'Invoice Group: ' otherwise.
        If (.IsInvoiceGroup = True) Then
          .ClientInvoiceGroupIDComboBox_Label.Caption = "Invoice Group: *"
        Else
          .ClientInvoiceGroupIDComboBox_Label.Caption = "Invoice Group: "
        End If

        ' Invoice groups are listed only once ClientID is known; without it the combo is view only
        ' and not re-initialised. The second argument to the lookup is True exactly when the order
        ' is new (SalesOrderID Nothing).
        If (.ClientID IsNot Nothing) Then

          .ClientInvoiceGroupIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.EDIT
          SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM = APSV.DataLayer.ClientInvoiceGroup.Get(.ClientID, (.SalesOrderID Is Nothing))
          If (Not SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM.Success) Then Throw New ScreenDataException(SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM, False, False)
          .ClientInvoiceGroupIDComboBox.Initialize(
            SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM.Data,
            Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPID,
            Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPNAME
          )

        Else

          .ClientInvoiceGroupIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.VIEW

        End If

        If (.SalesOrderID IsNot Nothing) Then
          ' The selection is applied last, after the combo has been loaded for the current client.
          .ClientInvoiceGroupIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.CLIENTINVOICEGROUPID, True)
        End If

        ' Re-Enable events
        WFSV.IsSuppressEvents = False
        ' Not Dirty as just loaded from the database
        IsDirty = False

      End With

    End Sub
    ' - SET INITIAL VALUES FOR CONTROLS (IF REQUIRED)
    Public Sub SetControlInitialValues()
      ' Purpose : For all controls that require their first option to be selected in the drop-down,
      '           set the selection to this on first entry to the screen.
      '           (This is done to minimize the spawn procedures.)

    End Sub
    ' - SET DISPLAY VALUES FOR SALES ORDER LOAD ID SELECTOR
    Public Sub SalesOrderLoadIDSelector_SetDisplayValue()
      ' Purpose : Sets the display value for SalesOrderLoadIDSelector
      '
      With _cfg.Fields

        ' Turns SalesOrderLoadID into the load number shown in the selector by searching loads by
        ' that ID and reading LOADNO from row 0. A null ID and an empty result both clear the
        ' selector. A failed query throws ScreenDataException, which RefreshControls, its caller
        ' here, does not catch.
        If (.SalesOrderLoadID IsNot Nothing) Then

          Dim item As GALROREN.Common.DAL.Framework.CacheItem = APSV.DataLayer.SalesOrderLoad_Search.Get(Nothing, False, .SalesOrderLoadID)
          If (Not item.Success) Then Throw New ScreenDataException(item, False, False)
          If (Not item.IsEmpty) Then
            .SalesOrderLoadIDSelector.Value = item.Data.Rows(0).Field(Of Integer?)(Silos.SalesOrderLoad_Search.Fields.LOADNO)
          Else
            .SalesOrderLoadIDSelector.Value = Nothing
          End If

        Else

          .SalesOrderLoadIDSelector.Value = Nothing

        End If

      End With

    End Sub
    ' - REFRESH TAB GRID CONTENTS
    Public Sub Refresh_SalesOrderLineGrid()
      ' Purpose : Used to initialise & refresh the specified grid, based on current
      '           screen fields & filters
      '
      With _cfg.Fields

        ' Errors are caught here rather than passed out. A ScreenDataException hands its message,
        ' parameter text and user message to SetAbortAndClose, while any other exception hands
        ' over only itself. The Finally reports a critical screen error whenever the shared abort
        ' flag is set, including when it was set before this call.
        Try

          ' Without a SalesOrderID the grid is hidden and nothing is queried. With one, lines are
          ' fetched using the three filter combos on the tab as criteria; their current
          ' selections, possibly Nothing, are passed as they stand.
          If (.SalesOrderID IsNot Nothing) Then

            SalesOrderLineGrid_DATA.CacheItem = APSV.DataLayer.SalesOrderLine_List.Get(.SalesOrderID, .SalesOrderLine_AssetStatusIDFilterComboBox.SelectedValue, .SalesOrderLine_FilterAssetMatchTypeIDFilterComboBox.SelectedValue, .SalesOrderLine_OriginalServiceContractIDFilterComboBox.SelectedValue, Nothing)

            If (Not SalesOrderLineGrid_DATA.CacheItem.Success) Then Throw New ScreenDataException(SalesOrderLineGrid_DATA.CacheItem, False, False)
            If (SalesOrderLineGrid_DATA.CacheItem.IsEmpty) Then
              .SalesOrderLineGrid.ControlPermissions.RuntimePermissionType = PermissionType.EDIT
            Else
              .SalesOrderLineGrid.ControlPermissions.RuntimePermissionType = PermissionType.EDIT
            End If

            Dim gridData As DataTable = SalesOrderLineGrid_DATA.CacheItem.Data

            ' Five bookkeeping columns are appended to the fetched table with defaults, so each
            ' loaded row starts valid, not deleted, unchanged, unflagged and with empty error
            ' text. The Save methods pick rows by ISDELETED and HASCHANGED, and failed saves write
            ' ERRORFLAG and ERRORTEXT.
            gridData.Columns.Add(New DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            gridData.Columns.Add(New DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' ErrorData holds copies of rows that failed in the last SalesOrderLineGrid_Save. They
            ' are merged into the freshly loaded table so the user sees the failed values and
            ' their messages instead of the stored state.
            If (.SalesOrderLineGrid.ErrorData IsNot Nothing) Then

              Dim affectedRows As New List(Of String)
              For Each errorRow As DataRow In .SalesOrderLineGrid.ErrorData.Rows

                ' Process adding errors
                Dim id As Integer? = errorRow.Field(Of Integer?)(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID.ColumnName)
                ' A failed row with no SalesOrderLineID has no stored counterpart to match, so it
                ' is added at the top. Each one is inserted at index 0, so failed adds A then B
                ' end up in the order B, A.
                If (id Is Nothing) Then
                  ' Insert ADD Errors back into the grid so a delete is available and they can be fixed
                  Dim newRow As DataRow = gridData.NewRow()
                  ' ItemArray copies values by position. This relies on ErrorData having the same
                  ' column order as gridData; ErrorData is made with Data.Clone() in the grid's
                  ' Save method.
                  newRow.ItemArray = errorRow.ItemArray
                  gridData.Rows.InsertAt(newRow, 0)
                  Continue For
                End If

                ' Process edit errors
                Dim actualRows = (From row As DataRow In gridData.Rows Select row Where (row.Field(Of Integer?)(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID.ColumnName) = id)
                                 ).Select(Function(row) row)
                ' The match compares nullable IDs, so a reloaded row with a null ID gives Nothing
                ' for the comparison and never matches. When no row matches, the line is no longer
                ' in the reloaded list, and its error is collected for the message box instead of
                ' the grid.
                If (actualRows.Any = False) Then
                  Dim errorText As String = errorRow.Field(Of String)(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  affectedRows.Add($"{Fields.SalesOrderLineGrid_Columns.SalesOrderLineID.ColumnName}: {id}{vbCrLf}{If(errorText.Substring(Math.Max(0, errorText.IndexOf("*"c))) & vbCrLf, "")}")
                Else
                  ' Only the first matching row is used. All its values, including error flag and
                  ' error text, are replaced with those of the failed row.
                  Dim errorRowIndex As Integer = gridData.Rows.IndexOf(actualRows(0))
                  gridData.Rows(errorRowIndex).ItemArray = errorRow.ItemArray
                End If

              Next

              If (affectedRows.Count > 0) Then
                ' All unmatched errors are reported in one message after the loop, not one box per
                ' row.
                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, affectedRows.ToArray)}", False)
              End If

              ' The error button column stays visible while at least one error row is on the grid.
              ' Example: 3 error rows with 1 unmatched gives 3 > 1, so it is visible; 2 error rows
              ' with both unmatched gives 2 > 2 false, so it is hidden.
              If (.SalesOrderLineGrid.ErrorData.Rows.Count > affectedRows.Count) Then
                Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.VIEW
              Else
                Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN
              End If
              ' Marking the grid dirty makes SalesOrderLineGrid_Save act on the next save, so the
              ' re-shown rows are processed again.
              .SalesOrderLineGrid.IsDirty = True

            Else

              Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN
              .SalesOrderLineGrid.IsDirty = False

            End If
            ' Cleared once merged, so the same errors are not merged twice on a later refresh;
            ' only a new failed save fills it again.
            .SalesOrderLineGrid.ErrorData = Nothing

            ' Re-load the grid data
            .SalesOrderLineGrid.RefreshGrid(gridData, Nothing)
            .SalesOrderLineGrid.ControlPermissions.DesignPermissionType = PermissionType.EDIT

          Else

            .SalesOrderLineGrid.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN

          End If

          ' Runs on both branches, so the grid's visibility follows the permission types set
          ' above.
          .SalesOrderLineGrid.ControlPermissions.ApplyPermissionType()

        Catch StockLocationExceptionError As ScreenDataException

          _cfg.SetAbortAndClose(StockLocationExceptionError, StockLocationExceptionError.Message, StockLocationExceptionError.ParameterText, StockLocationExceptionError.UserErrorMessage, Nothing, CurrentSource, "Refresh_SalesOrderLineGrid")

        Catch ex As Exception

          _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, CurrentSource, "Refresh_SalesOrderLineGrid")

        Finally

          If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)

        End Try

      End With

    End Sub
    Public Sub Refresh_SalesOrderTransferLineGrid()
      ' Purpose : Used to initialise & refresh the specified grid, based on current
      '           screen fields & filters
      '
      With _cfg.Fields

        Try

          ' Combo data is refreshed before the SalesOrderID check, so the service contract and
          ' suggested owner columns receive their lists even when the grid ends up hidden.
          RefreshGridCombos_SalesOrderTransferLineGrid()

          If (.SalesOrderID IsNot Nothing) Then

            RefreshGridCombos_SalesOrderTransferLineGrid()
            ' Transfer lines are filtered only by the asset type combo on this tab; its selection
            ' may be Nothing.
            SalesOrderTransferLineGrid_DATA.CacheItem = APSV.DataLayer.SalesOrderTransferLine_List.Get(.SalesOrderID, .SalesOrderTransferLine_AssetTypeIDFilterComboBox.SelectedValue)

            If (Not SalesOrderTransferLineGrid_DATA.CacheItem.Success) Then Throw New ScreenDataException(SalesOrderTransferLineGrid_DATA.CacheItem, False, False)
            If (SalesOrderTransferLineGrid_DATA.CacheItem.IsEmpty) Then
              .SalesOrderTransferLineGrid.ControlPermissions.RuntimePermissionType = PermissionType.EDIT
            Else
              .SalesOrderTransferLineGrid.ControlPermissions.RuntimePermissionType = PermissionType.EDIT
            End If

            Dim gridData As DataTable = SalesOrderTransferLineGrid_DATA.CacheItem.Data

            gridData.Columns.Add(New DataColumn(Fields.SalesOrderTransferLineGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            gridData.Columns.Add(New DataColumn(Fields.SalesOrderTransferLineGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.SalesOrderTransferLineGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.SalesOrderTransferLineGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.SalesOrderTransferLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            If (.SalesOrderTransferLineGrid.ErrorData IsNot Nothing) Then

              Dim affectedRows As New List(Of String)
              For Each errorRow As DataRow In .SalesOrderTransferLineGrid.ErrorData.Rows

                ' Process adding errors
                Dim id As Integer? = errorRow.Field(Of Integer?)(Fields.SalesOrderTransferLineGrid_Columns.TransferFromSalesOrderLineID.ColumnName)
                ' Failed rows are keyed on TransferFromSalesOrderLineID. A failed row without one
                ' is treated as an add and inserted at the top; a row with one replaces the
                ' reloaded row with the same value.
                If (id Is Nothing) Then
                  ' Insert ADD Errors back into the grid so a delete is available and they can be fixed
                  Dim newRow As DataRow = gridData.NewRow()
                  newRow.ItemArray = errorRow.ItemArray
                  gridData.Rows.InsertAt(newRow, 0)
                  Continue For
                End If

                ' Process edit errors
                Dim actualRows = (From row As DataRow In gridData.Rows Select row Where (row.Field(Of Integer?)(Fields.SalesOrderTransferLineGrid_Columns.TransferFromSalesOrderLineID.ColumnName) = id)
                                 ).Select(Function(row) row)
                If (actualRows.Any = False) Then
                  Dim errorText As String = errorRow.Field(Of String)(Fields.SalesOrderTransferLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  ' Same trimming as the other grids: text from the first '*' onwards, or the
                  ' whole text when there is none.
                  affectedRows.Add($"{Fields.SalesOrderTransferLineGrid_Columns.TransferFromSalesOrderLineID.ColumnName}: {id}{vbCrLf}{If(errorText.Substring(Math.Max(0, errorText.IndexOf("*"c))) & vbCrLf, "")}")
                Else
                  Dim errorRowIndex As Integer = gridData.Rows.IndexOf(actualRows(0))
                  gridData.Rows(errorRowIndex).ItemArray = errorRow.ItemArray
                End If

              Next

              If (affectedRows.Count > 0) Then
                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, affectedRows.ToArray)}", False)
              End If

              ' Visible while at least one error row found its way onto the grid, hidden when
              ' every error was unmatched.
              If (.SalesOrderTransferLineGrid.ErrorData.Rows.Count > affectedRows.Count) Then
                Fields.SalesOrderTransferLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.VIEW
              Else
                Fields.SalesOrderTransferLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN
              End If
              ' A dirty grid makes SalesOrderTransferLineGrid_Save process deletes and changes on
              ' the next save.
              .SalesOrderTransferLineGrid.IsDirty = True

            Else

              Fields.SalesOrderTransferLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN
              .SalesOrderTransferLineGrid.IsDirty = False

            End If
            ' Emptied after the merge so the errors are shown once per failed save.
            .SalesOrderTransferLineGrid.ErrorData = Nothing

            ' Re-load the grid data
            .SalesOrderTransferLineGrid.RefreshGrid(gridData, Nothing)
            .SalesOrderTransferLineGrid.ControlPermissions.DesignPermissionType = PermissionType.EDIT

          Else

            .SalesOrderTransferLineGrid.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN

          End If

          .SalesOrderTransferLineGrid.ControlPermissions.ApplyPermissionType()

        Catch StockLocationExceptionError As ScreenDataException

          _cfg.SetAbortAndClose(StockLocationExceptionError, StockLocationExceptionError.Message, StockLocationExceptionError.ParameterText, StockLocationExceptionError.UserErrorMessage, Nothing, CurrentSource, "Refresh_SalesOrderTransferLineGrid")

        Catch ex As Exception

          _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, CurrentSource, "Refresh_SalesOrderTransferLineGrid")

        Finally

          If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)

        End Try

      End With

    End Sub
    Public Sub Refresh_StockLocation_DeliveryPalletGrid()
      ' Purpose : Used to initialise & refresh the specified grid, based on current
      '           screen fields & filters
      '
      With _cfg.Fields

        Try

          If (.SalesOrderID IsNot Nothing) Then

            ' Pallets are fetched for the order alone; the other three criteria are passed as
            ' Nothing.
            StockLocation_DeliveryPalletGrid_DATA.CacheItem = APSV.DataLayer.StockLocation_DeliveryPalletList.Get(.SalesOrderID, Nothing, Nothing, Nothing)

            If (Not StockLocation_DeliveryPalletGrid_DATA.CacheItem.Success) Then Throw New ScreenDataException(StockLocation_DeliveryPalletGrid_DATA.CacheItem, False, False)
            If (StockLocation_DeliveryPalletGrid_DATA.CacheItem.IsEmpty) Then
              .StockLocation_DeliveryPalletGrid.ControlPermissions.RuntimePermissionType = PermissionType.EDIT
            Else
              .StockLocation_DeliveryPalletGrid.ControlPermissions.RuntimePermissionType = PermissionType.EDIT
            End If

            Dim gridData As DataTable = StockLocation_DeliveryPalletGrid_DATA.CacheItem.Data

            gridData.Columns.Add(New DataColumn(Fields.StockLocation_DeliveryPalletGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            gridData.Columns.Add(New DataColumn(Fields.StockLocation_DeliveryPalletGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.StockLocation_DeliveryPalletGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.StockLocation_DeliveryPalletGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.StockLocation_DeliveryPalletGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            If (.StockLocation_DeliveryPalletGrid.ErrorData IsNot Nothing) Then

              Dim affectedRows As New List(Of String)
              For Each errorRow As DataRow In .StockLocation_DeliveryPalletGrid.ErrorData.Rows

                ' Process adding errors
                Dim id As Integer? = errorRow.Field(Of Integer?)(Fields.StockLocation_DeliveryPalletGrid_Columns.StockLocationID.ColumnName)
                ' Failed rows are keyed on StockLocationID. Without one, the row is inserted at
                ' the top; with one, it overwrites the reloaded row whose StockLocationID is
                ' equal.
                If (id Is Nothing) Then
                  ' Insert ADD Errors back into the grid so a delete is available and they can be fixed
                  Dim newRow As DataRow = gridData.NewRow()
                  newRow.ItemArray = errorRow.ItemArray
                  gridData.Rows.InsertAt(newRow, 0)
                  Continue For
                End If

                ' Process edit errors
                Dim actualRows = (From row As DataRow In gridData.Rows Select row Where (row.Field(Of Integer?)(Fields.StockLocation_DeliveryPalletGrid_Columns.StockLocationID.ColumnName) = id)
                                 ).Select(Function(row) row)
                If (actualRows.Any = False) Then
                  Dim errorText As String = errorRow.Field(Of String)(Fields.StockLocation_DeliveryPalletGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  ' Unmatched errors are listed under the StockLocationID column name with the
                  ' trimmed error text.
                  affectedRows.Add($"{Fields.StockLocation_DeliveryPalletGrid_Columns.StockLocationID.ColumnName}: {id}{vbCrLf}{If(errorText.Substring(Math.Max(0, errorText.IndexOf("*"c))) & vbCrLf, "")}")
                Else
                  Dim errorRowIndex As Integer = gridData.Rows.IndexOf(actualRows(0))
                  gridData.Rows(errorRowIndex).ItemArray = errorRow.ItemArray
                End If

              Next

              If (affectedRows.Count > 0) Then
                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, affectedRows.ToArray)}", False)
              End If

              If (.StockLocation_DeliveryPalletGrid.ErrorData.Rows.Count > affectedRows.Count) Then
                Fields.StockLocation_DeliveryPalletGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.VIEW
              Else
                Fields.StockLocation_DeliveryPalletGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN
              End If
              ' This grid has no Save method in this class, so setting it dirty here only matters
              ' to code that reads the grid's IsDirty.
              .StockLocation_DeliveryPalletGrid.IsDirty = True

            Else

              Fields.StockLocation_DeliveryPalletGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN
              .StockLocation_DeliveryPalletGrid.IsDirty = False

            End If
            ' Cleared so the same failed rows are not merged again.
            .StockLocation_DeliveryPalletGrid.ErrorData = Nothing

            ' Re-load the grid data
            .StockLocation_DeliveryPalletGrid.RefreshGrid(gridData, Nothing)
            .StockLocation_DeliveryPalletGrid.ControlPermissions.DesignPermissionType = PermissionType.EDIT

          Else

            .StockLocation_DeliveryPalletGrid.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN

          End If

          .StockLocation_DeliveryPalletGrid.ControlPermissions.ApplyPermissionType()

        Catch StockLocationExceptionError As ScreenDataException

          _cfg.SetAbortAndClose(StockLocationExceptionError, StockLocationExceptionError.Message, StockLocationExceptionError.ParameterText, StockLocationExceptionError.UserErrorMessage, Nothing, CurrentSource, "Refresh_StockLocation_DeliveryPalletGrid")

        Catch ex As Exception

          _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, CurrentSource, "Refresh_StockLocation_DeliveryPalletGrid")

        Finally

          If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)

        End Try

      End With

    End Sub
    Public Sub Refresh_SalesOrderAssetTypeGrid()
      ' Purpose : Used to initialise & refresh the specified grid, based on current
      '           screen fields & filters
      '
      With _cfg.Fields

        Try

          If (.SalesOrderID IsNot Nothing) Then

            ' Asset types are fetched for the order with no further filter.
            SalesOrderAssetTypeGrid_DATA.CacheItem = APSV.DataLayer.SalesOrderAssetType_List.Get(.SalesOrderID)

            If (Not SalesOrderAssetTypeGrid_DATA.CacheItem.Success) Then Throw New ScreenDataException(SalesOrderAssetTypeGrid_DATA.CacheItem, False, False)
            If (SalesOrderAssetTypeGrid_DATA.CacheItem.IsEmpty) Then
              .SalesOrderAssetTypeGrid.ControlPermissions.RuntimePermissionType = PermissionType.EDIT
            Else
              .SalesOrderAssetTypeGrid.ControlPermissions.RuntimePermissionType = PermissionType.EDIT
            End If

            Dim gridData As DataTable = SalesOrderAssetTypeGrid_DATA.CacheItem.Data

            gridData.Columns.Add(New DataColumn(Fields.SalesOrderAssetTypeGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            gridData.Columns.Add(New DataColumn(Fields.SalesOrderAssetTypeGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.SalesOrderAssetTypeGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.SalesOrderAssetTypeGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.SalesOrderAssetTypeGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            If (.SalesOrderAssetTypeGrid.ErrorData IsNot Nothing) Then

              Dim affectedRows As New List(Of String)
              For Each errorRow As DataRow In .SalesOrderAssetTypeGrid.ErrorData.Rows

                ' Process adding errors
                Dim id As Integer? = errorRow.Field(Of Integer?)(Fields.SalesOrderAssetTypeGrid_Columns.SalesOrderAssetTypeID.ColumnName)
                ' Failed rows are keyed on SalesOrderAssetTypeID. A failed row without one, which
                ' SalesOrderAssetTypeGrid_Save can send when the row had no ID, is inserted at the
                ' top.
                If (id Is Nothing) Then
                  ' Insert ADD Errors back into the grid so a delete is available and they can be fixed
                  Dim newRow As DataRow = gridData.NewRow()
                  newRow.ItemArray = errorRow.ItemArray
                  gridData.Rows.InsertAt(newRow, 0)
                  Continue For
                End If

                ' Process edit errors
                Dim actualRows = (From row As DataRow In gridData.Rows Select row Where (row.Field(Of Integer?)(Fields.SalesOrderAssetTypeGrid_Columns.SalesOrderAssetTypeID.ColumnName) = id)
                                 ).Select(Function(row) row)
                If (actualRows.Any = False) Then
                  Dim errorText As String = errorRow.Field(Of String)(Fields.SalesOrderAssetTypeGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  affectedRows.Add($"{Fields.SalesOrderAssetTypeGrid_Columns.SalesOrderAssetTypeID.ColumnName}: {id}{vbCrLf}{If(errorText.Substring(Math.Max(0, errorText.IndexOf("*"c))) & vbCrLf, "")}")
                Else
                  Dim errorRowIndex As Integer = gridData.Rows.IndexOf(actualRows(0))
                  gridData.Rows(errorRowIndex).ItemArray = errorRow.ItemArray
                End If

              Next

              If (affectedRows.Count > 0) Then
                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, affectedRows.ToArray)}", False)
              End If

              ' Visible while at least one failed asset type row is on the grid.
              If (.SalesOrderAssetTypeGrid.ErrorData.Rows.Count > affectedRows.Count) Then
                Fields.SalesOrderAssetTypeGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.VIEW
              Else
                Fields.SalesOrderAssetTypeGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN
              End If
              ' Makes SalesOrderAssetTypeGrid_Save send the changed rows again on the next save.
              .SalesOrderAssetTypeGrid.IsDirty = True

            Else

              Fields.SalesOrderAssetTypeGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN
              .SalesOrderAssetTypeGrid.IsDirty = False

            End If
            .SalesOrderAssetTypeGrid.ErrorData = Nothing

            ' Re-load the grid data
            .SalesOrderAssetTypeGrid.RefreshGrid(gridData, Nothing)
            .SalesOrderAssetTypeGrid.ControlPermissions.DesignPermissionType = PermissionType.EDIT

          Else

            .SalesOrderAssetTypeGrid.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN

          End If

          .SalesOrderAssetTypeGrid.ControlPermissions.ApplyPermissionType()

        Catch StockLocationExceptionError As ScreenDataException

          _cfg.SetAbortAndClose(StockLocationExceptionError, StockLocationExceptionError.Message, StockLocationExceptionError.ParameterText, StockLocationExceptionError.UserErrorMessage, Nothing, CurrentSource, "Refresh_SalesOrderAssetTypeGrid")

        Catch ex As Exception

          _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, CurrentSource, "Refresh_SalesOrderAssetTypeGrid")

        Finally

          If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)

        End Try

      End With

    End Sub
    Public Sub Refresh_SalesOrderFileGrid()
      ' Purpose : Used to initialize & refresh the specified grid, based on current
      '           screen fields & filters
      '
      With _cfg.Fields
        Try
          If (.SalesOrderID IsNot Nothing) Then

            ' The file list is fetched by order ID only.
            SalesOrderFileGrid_DATA.CacheItem = APSV.DataLayer.SalesOrderFile.Get(.SalesOrderID)

            If (Not SalesOrderFileGrid_DATA.CacheItem.Success) Then Throw New ScreenDataException(SalesOrderFileGrid_DATA.CacheItem, False, False)

            If (SalesOrderFileGrid_DATA.CacheItem.IsEmpty) Then
              .SalesOrderFileGrid.ControlPermissions.RuntimePermissionType = PermissionType.EDIT
            Else
              .SalesOrderFileGrid.ControlPermissions.RuntimePermissionType = PermissionType.EDIT
            End If

            Dim gridData As DataTable = SalesOrderFileGrid_DATA.CacheItem.Data

            gridData.Columns.Add(New DataColumn(Fields.SalesOrderFileGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            gridData.Columns.Add(New DataColumn(Fields.SalesOrderFileGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.SalesOrderFileGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.SalesOrderFileGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.SalesOrderFileGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            If (.SalesOrderFileGrid.ErrorData IsNot Nothing) Then

              Dim affectedRows As New List(Of String)
              For Each errorRow As DataRow In .SalesOrderFileGrid.ErrorData.Rows

                ' Process adding errors
                Dim id As Integer? = errorRow.Field(Of Integer?)(Fields.SalesOrderFileGrid_Columns.SalesOrderFileID.ColumnName)
                ' Failed rows are keyed on SalesOrderFileID. SalesOrderFileGrid_Save only deletes,
                ' so its failures carry the ID of an existing row and normally match a reloaded
                ' row.
                If (id Is Nothing) Then
                  ' Insert ADD Errors back into the grid so a delete is available and they can be fixed
                  Dim newRow As DataRow = gridData.NewRow()
                  newRow.ItemArray = errorRow.ItemArray
                  gridData.Rows.InsertAt(newRow, 0)
                  Continue For
                End If

                ' Process edit errors
                Dim actualRows = (From row As DataRow In gridData.Rows Select row Where (row.Field(Of Integer?)(Fields.SalesOrderFileGrid_Columns.SalesOrderFileID.ColumnName) = id)
                                 ).Select(Function(row) row)
                If (actualRows.Any = False) Then
                  Dim errorText As String = errorRow.Field(Of String)(Fields.SalesOrderFileGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  affectedRows.Add($"{Fields.SalesOrderFileGrid_Columns.SalesOrderFileID.ColumnName}: {id}{vbCrLf}{If(errorText.Substring(Math.Max(0, errorText.IndexOf("*"c))) & vbCrLf, "")}")
                Else
                  Dim errorRowIndex As Integer = gridData.Rows.IndexOf(actualRows(0))
                  gridData.Rows(errorRowIndex).ItemArray = errorRow.ItemArray
                End If

              Next

              If (affectedRows.Count > 0) Then
                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, affectedRows.ToArray)}", False)
              End If

              ' Visible while at least one failed file row is on the grid.
              If (.SalesOrderFileGrid.ErrorData.Rows.Count > affectedRows.Count) Then
                Fields.SalesOrderFileGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.VIEW
              Else
                Fields.SalesOrderFileGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN
              End If
              .SalesOrderFileGrid.IsDirty = True

            Else

              Fields.SalesOrderFileGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN
              .SalesOrderFileGrid.IsDirty = False

            End If
            ' Cleared so the merge happens once per failed save.
            .SalesOrderFileGrid.ErrorData = Nothing

            ' Re-load the grid data
            .SalesOrderFileGrid.RefreshGrid(gridData, Nothing)
            .SalesOrderFileGrid.ControlPermissions.DesignPermissionType = PermissionType.EDIT

          Else

            .SalesOrderFileGrid.ControlPermissions.DesignPermissionType = PermissionType.HIDDEN

          End If

          .SalesOrderFileGrid.ControlPermissions.ApplyPermissionType()

        Catch screenDataError As ScreenDataException

          _cfg.SetAbortAndClose(screenDataError, screenDataError.Message, screenDataError.ParameterText, screenDataError.UserErrorMessage, Nothing, CurrentSource, "Refresh_SalesOrderFileGrid")

        Catch ex As Exception

          _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, CurrentSource, "Refresh_SalesOrderFileGrid")

        Finally

          If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)

        End Try

      End With

    End Sub
    ' - REFRESH GRID COMBOS
    Private Sub RefreshGridCombos_SalesOrderTransferLineGrid()
      ' Purpose : Refreshes the data for all combos present on a repeating grid
      '
      With _cfg.Fields

        ' The service contract list is fetched only when an order exists. Otherwise the cache item
        ' keeps its previous value, and the ?. operator passes Nothing to SetComboData when that
        ' value is Nothing rather than throwing.
        If (.SalesOrderID IsNot Nothing) Then

          SalesOrderTransferLineGrid_DATA.ServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_BySalesOrderID.Get(Nothing, .SalesOrderID, Nothing)
          If (Not SalesOrderTransferLineGrid_DATA.ServiceContractID_CACHEITEM.Success) Then Throw New ScreenDataException(SalesOrderTransferLineGrid_DATA.ServiceContractID_CACHEITEM, False, False)

        End If

        .SalesOrderTransferLineGrid.SetComboData(
          Fields.SalesOrderTransferLineGrid_Columns.ServiceContractID,
          SalesOrderTransferLineGrid_DATA.ServiceContractID_CACHEITEM?.Data
        )

        ' The owner client list is fetched whether or not an order exists. A failure throws to the
        ' calling grid refresh, whose handler sets the abort flag.
        SalesOrderTransferLineGrid_DATA.SuggestedOwnerClientID_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get(False, True, Nothing, Nothing)
        If (Not SalesOrderTransferLineGrid_DATA.SuggestedOwnerClientID_CACHEITEM.Success) Then Throw New ScreenDataException(SalesOrderTransferLineGrid_DATA.SuggestedOwnerClientID_CACHEITEM, False, False)
        .SalesOrderTransferLineGrid.SetComboData(
          Fields.SalesOrderTransferLineGrid_Columns.SuggestedOwnerClientID,
          SalesOrderTransferLineGrid_DATA.SuggestedOwnerClientID_CACHEITEM?.Data
        )

      End With

    End Sub
    ' - REFRESH TAB CONTROL FILTERS
    Public Sub RefreshTabFilters_SalesOrderLineTab()
      ' Purpose : Used to refreshes the filters for tab SalesOrderLineTabGrid
      '
      Try

        With _cfg.Fields

          ' Each filter combo is filled from its lookup, with WFSV.IsSuppressEvents True only
          ' around Initialize. A failed lookup throws to the Catch below before that combo is
          ' touched.
          TAB_SALESORDERLINE_FILTER_DATA.FilterAssetMatchTypeID_CACHEITEM = APSV.DataLayer.AssetMatchType.Get(False)
          If (Not TAB_SALESORDERLINE_FILTER_DATA.FilterAssetMatchTypeID_CACHEITEM.Success) Then Throw New ScreenDataException(TAB_SALESORDERLINE_FILTER_DATA.FilterAssetMatchTypeID_CACHEITEM, False, False)
          WFSV.IsSuppressEvents = True
          .SalesOrderLine_FilterAssetMatchTypeIDFilterComboBox.Initialize(
            TAB_SALESORDERLINE_FILTER_DATA.FilterAssetMatchTypeID_CACHEITEM.Data,
            Silos.AssetMatchType.Fields.ASSETMATCHTYPEID,
            Silos.AssetMatchType.Fields.ASSETMATCHTYPENAME
          )
          WFSV.IsSuppressEvents = False
          ' -5 is selected only the first time the tab is set up, after events are re-enabled.
          ' This method does not set the selection on later calls.
          If (_cfg.SalesOrderLineTab_IsInitialised = False) Then
            .SalesOrderLine_FilterAssetMatchTypeIDFilterComboBox.SelectedValue = -5
          End If

          ' Asset statuses are fetched with a fixed set of Boolean options; the combo is refilled
          ' on every call.
          TAB_SALESORDERLINE_FILTER_DATA.AssetStatusID_CACHEITEM = APSV.DataLayer.AssetStatus.Get(Nothing, False, False, False, True, False, False, False)
          If (Not TAB_SALESORDERLINE_FILTER_DATA.AssetStatusID_CACHEITEM.Success) Then Throw New ScreenDataException(TAB_SALESORDERLINE_FILTER_DATA.AssetStatusID_CACHEITEM, False, False)
          WFSV.IsSuppressEvents = True
          .SalesOrderLine_AssetStatusIDFilterComboBox.Initialize(
            TAB_SALESORDERLINE_FILTER_DATA.AssetStatusID_CACHEITEM.Data,
            Silos.AssetStatus.Fields.ASSETSTATUSID,
            Silos.AssetStatus.Fields.ASSETSTATUSNAME
          )
          WFSV.IsSuppressEvents = False

          ' SalesOrderID may be Nothing for a new order and is passed as it stands;
          ' RefreshGridCombos_SalesOrderTransferLineGrid makes the same call for the transfer
          ' grid's combo.
          TAB_SALESORDERLINE_FILTER_DATA.OriginalServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_BySalesOrderID.Get(Nothing, .SalesOrderID, Nothing)
          If (Not TAB_SALESORDERLINE_FILTER_DATA.OriginalServiceContractID_CACHEITEM.Success) Then Throw New ScreenDataException(TAB_SALESORDERLINE_FILTER_DATA.OriginalServiceContractID_CACHEITEM, False, False)
          WFSV.IsSuppressEvents = True
          .SalesOrderLine_OriginalServiceContractIDFilterComboBox.Initialize(
            TAB_SALESORDERLINE_FILTER_DATA.OriginalServiceContractID_CACHEITEM.Data,
            Silos.ServiceContract_BySalesOrderID.Fields.SERVICECONTRACTID,
            Silos.ServiceContract_BySalesOrderID.Fields.SERVICECONTRACTNAME
          )
          WFSV.IsSuppressEvents = False

        End With

      Catch ScreenExceptionError As ScreenDataException

        _cfg.SetAbortAndClose(ScreenExceptionError, ScreenExceptionError.Message, ScreenExceptionError.ParameterText, ScreenExceptionError.UserErrorMessage, Nothing, CurrentSource, "RefreshTabFilters_SalesOrderLineTab")

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, CurrentSource, "RefreshTabFilters_SalesOrderLineTab")

      Finally

        ' Reports a critical screen error whenever the abort flag is set, whether by this method's
        ' Catch or earlier.
        If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub
    Public Sub RefreshTabFilters_SalesOrderTransferLineTab()
      ' Purpose : Used to refreshes the filters for tab SalesOrderTransferLineTabGrid
      '
      Try

        With _cfg.Fields

          ' Asset types for the transfer tab filter are fetched with both criteria Nothing and
          ' loaded with events suppressed.
          TAB_SALESORDERTRANSFERLINE_FILTER_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
          If (Not TAB_SALESORDERTRANSFERLINE_FILTER_DATA.AssetTypeID_CACHEITEM.Success) Then Throw New ScreenDataException(TAB_SALESORDERTRANSFERLINE_FILTER_DATA.AssetTypeID_CACHEITEM, False, False)
          WFSV.IsSuppressEvents = True
          .SalesOrderTransferLine_AssetTypeIDFilterComboBox.Initialize(
            TAB_SALESORDERTRANSFERLINE_FILTER_DATA.AssetTypeID_CACHEITEM.Data,
            Silos.AssetType_SimpleList.Fields.ASSETTYPEID,
            Silos.AssetType_SimpleList.Fields.ASSETTYPENAME
          )
          WFSV.IsSuppressEvents = False

        End With

      Catch ScreenExceptionError As ScreenDataException

        _cfg.SetAbortAndClose(ScreenExceptionError, ScreenExceptionError.Message, ScreenExceptionError.ParameterText, ScreenExceptionError.UserErrorMessage, Nothing, CurrentSource, "RefreshTabFilters_SalesOrderTransferLineTab")

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, CurrentSource, "RefreshTabFilters_SalesOrderTransferLineTab")

      Finally

        If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub
    ' - TAB FILTER IS VALID
    Public Function SalesOrderLineTabFilters_IsValid() As Boolean
      ' Purpose : Used to determine if the SalesOrderLineTabGrid filters are ok (valid)
      '           Typically, this would be because they have been acceptably populated.
      '
      With _cfg.Fields

        ' Only the asset match type filter is required; the asset status and service contract
        ' filters may be left empty.
        If (.SalesOrderLine_FilterAssetMatchTypeIDFilterComboBox.SelectedValue Is Nothing) Then
          ' Filter hasn't been populated
          Return False

        End If

      End With

      Return True

    End Function
    Public Function SalesOrderTransferLineTabFilters_IsValid() As Boolean
      ' Purpose : Used to determine if the SalesOrderTransferLineTabGrid filters are ok (valid)
      '           Typically, this would be because they have been acceptably populated.
      '
      With _cfg.Fields

      End With

      ' No transfer tab filter is checked, so this always returns True.
      Return True

    End Function
    ' - GET SCREEN SUBTITLE
    Public Function GetScreenSubTitle() As String
      ' Purpose : Returns a subtitle describing the primary entity on this form
      '
      Return _cfg.Fields.SalesOrderFullName

    End Function
    ' - SAVE PRE-CHECK (saving bound data)
    Public Function Main_PreSave() As Boolean
      ' Purpose : Used to determine if the screen data is ok to save for the Main tab of the form
      '           Typically, this would be because required fields have been correctly populated. Error
      '           messages are collated and displayed for the user.
      '
      Dim errorList As New List(Of String)
      ' Minimum values are checked only when a value is present, so an empty box passes. Example:
      ' with MinValue 0, an expected pallet count of -2 adds '* Expected No of Pallets is less
      ' than the minimum value (0)'. All messages appear together in one box.
      With _cfg.Fields

        ' # CONTROL VALIDATION #
        If (.ExpectedPalletCountTextBox.Value IsNot Nothing) AndAlso (.ExpectedPalletCountTextBox.Value < .ExpectedPalletCountTextBox.MinValue) Then errorList.Add($"* Expected No of Pallets is less than the minimum value ({.ExpectedPalletCountTextBox.MinValue})")
        ' Same rule for transport cost: checked only when present, compared against the box's own
        ' MinValue.
        If (.TransportCostTextBox.Value IsNot Nothing) AndAlso (.TransportCostTextBox.Value < .TransportCostTextBox.MinValue) Then errorList.Add($"* Transport Cost is less than the minimum value ({.TransportCostTextBox.MinValue})")
        ' ########################
        If (errorList.Count > 0) Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorList), False)
        ' True only when no check added a message.
        Return (errorList.Count = 0)

      End With

    End Function
    ' - SAVE PRE-CHECK (other)
    Public Function InvoiceSettings_PreSave() As Boolean
      ' Purpose : Used to determine if the screen data is ok to save for the InvoiceSettings tab of the form
      '           Typically, this would be because required fields have been correctly populated. Error
      '           messages are collated and displayed for the user.
      '
      Dim errorList As New List(Of String)
      ' No checks fill the list, so this returns True without showing anything.
      With _cfg.Fields

        If (errorList.Count > 0) Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorList), False)
        Return (errorList.Count = 0)

      End With

    End Function
    ' - SAVE DATA
    Public Function Main_Save() As Boolean
      ' Purpose : Used to create or update the data associated with this screen
      '
      With _cfg.Fields

        ' The whole order is sent in one call, including both checkbox values, all combo
        ' selections and the load ID. InvoiceSettings_Save makes the identical call.
        Dim result As GALROREN.Common.DAL.Framework.ProcResult = APSV.DataLayer.SalesOrder.Save(.ConsignmentClientID, .OriginatorClientID, .SalesOrderID, .IsNonConformingCheckBox.IsChecked.Value, .LocationID, .CollectionAddressIDComboBox.SelectedValue, .ExpectedPalletCountTextBox.Value, .IsChargeableCheckBox.IsChecked.Value, .NonConformanceNotesTextBox.Value, .OrderNotesTextBox.Value, .SalesOrderTypeID, .RepatriatedFromClientID, .SalesOrderLoadID, .TransportCostTextBox.Value, .ClientInvoiceGroupIDComboBox.SelectedValue, .ClientInvoiceGroupTypeIDComboBox.SelectedValue)
        If (result.Success = True) Then
          ' On success the returned value becomes SalesOrderID, so a new order gets its key here;
          ' SaveFile and the grid refreshes then use it.
          .SalesOrderID = result.ReturnValue
          ' Set data object as not dirty
          IsDirty = False
        Else
          ' Only failures flagged as not validation are logged; the user sees the message in every
          ' failed case.
          If (result.IsNotValidation) Then MainForm.LogScreenProcResultError(result, CurrentSource, "Main_Save")
          MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
        End If
        ' Copied whether or not the save succeeded, so callers can inspect it after a failure as
        ' well.
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation
        Return result.Success

      End With

    End Function
    Public Function InvoiceSettings_Save() As Boolean
      ' Purpose : Used to create or update the data associated with this screen
      '
      With _cfg.Fields

        ' Same save call as Main_Save, but a success does not write the returned value back to
        ' SalesOrderID.
        Dim result As GALROREN.Common.DAL.Framework.ProcResult = APSV.DataLayer.SalesOrder.Save(.ConsignmentClientID, .OriginatorClientID, .SalesOrderID, .IsNonConformingCheckBox.IsChecked.Value, .LocationID, .CollectionAddressIDComboBox.SelectedValue, .ExpectedPalletCountTextBox.Value, .IsChargeableCheckBox.IsChecked.Value, .NonConformanceNotesTextBox.Value, .OrderNotesTextBox.Value, .SalesOrderTypeID, .RepatriatedFromClientID, .SalesOrderLoadID, .TransportCostTextBox.Value, .ClientInvoiceGroupIDComboBox.SelectedValue, .ClientInvoiceGroupTypeIDComboBox.SelectedValue)
        If (result.Success = True) Then
          ' Set data object as not dirty
          IsDirty = False
        Else
          If (result.IsNotValidation) Then MainForm.LogScreenProcResultError(result, CurrentSource, "InvoiceSettings_Save")
          MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
        End If
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation
        Return result.Success

      End With

    End Function
    ' - SAVE GRID CONTENTS
    Public Function SalesOrderLineGrid_Save() As Boolean
      ' Purpose : Used to create or update the repeating grid data associated with this screen
      '
      With _cfg.Fields

        ' When the grid is not dirty nothing is sent, and IsSuccess is read from whatever counts
        ' the grid already holds. Only deletions are handled for this grid: each row whose
        ' ISDELETED is True is deleted by its SALESORDERLINEID, and a null ISDELETED counts as
        ' False.
        If (.SalesOrderLineGrid.IsDirty) Then

          .SalesOrderLineGrid.ResetCounts()

          ' Handle any rows that have been flagged for deletion
          ' NOTE: RULE is: Top to bottom setting isvalid (This will cascade the validation data/other grids based on delete)
          For Each deletedRow As DataRow In (From row As DataRow In .SalesOrderLineGrid.Data Select row Where (row.Field(Of Boolean?)(Fields.SalesOrderLineGrid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault = True)
                                     ).Select(Function(row) row)

            Dim pr As GALROREN.Common.DAL.Framework.ProcResult = APSV.DataLayer.SalesOrderLine.Delete(deletedRow.Field(Of Integer?)(Silos.SalesOrderLine_List.Fields.SALESORDERLINEID))

            If (Not pr.Success) Then

              ' Delete was unsuccessful
              If (pr.IsNotValidation) Then MainForm.LogScreenProcResultError(pr, CurrentSource, "SalesOrderLineGrid_Save")
              deletedRow.SetField(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName, pr.UserErrorMessage)
              deletedRow.SetField(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
              ' ErrorData is created on the first failure as an empty table with the grid's
              ' columns (Clone copies structure, not rows). ImportRow then adds a copy of the
              ' failed row with its new error text and flag, which Refresh_SalesOrderLineGrid
              ' merges back later.
              If (.SalesOrderLineGrid.ErrorData Is Nothing) Then .SalesOrderLineGrid.ErrorData = .SalesOrderLineGrid.Data.Clone()
              .SalesOrderLineGrid.ErrorData.ImportRow(deletedRow)
              ' Success and error counts start from ResetCounts at the top of this save; IsSuccess
              ' is read from the grid after the loop.
              .SalesOrderLineGrid.ErrorCount += 1

            Else

              ' Delete was successful
              .SalesOrderLineGrid.SuccessCount += 1

            End If

          Next
          ' DELETES HAVE BEEN PROCESSED

        End If

        Return .SalesOrderLineGrid.IsSuccess

      End With

    End Function
    Public Function SalesOrderTransferLineGrid_Save() As Boolean
      ' Purpose : Used to create or update the repeating grid data associated with this screen
      '
      With _cfg.Fields

        ' Deletes are processed before updates, both only when the grid is dirty. Failed rows from
        ' either pass go into the same ErrorData table.
        If (.SalesOrderTransferLineGrid.IsDirty) Then

          .SalesOrderTransferLineGrid.ResetCounts()

          ' Handle any rows that have been flagged for deletion
          ' NOTE: RULE is: Top to bottom setting isvalid (This will cascade the validation data/other grids based on delete)
          For Each deletedRow As DataRow In (From row As DataRow In .SalesOrderTransferLineGrid.Data Select row Where (row.Field(Of Boolean?)(Fields.SalesOrderTransferLineGrid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault = True)
                                     ).Select(Function(row) row)

            Dim pr As GALROREN.Common.DAL.Framework.ProcResult = APSV.DataLayer.SalesOrderTransferLine.Delete(deletedRow.Field(Of Integer?)(Silos.SalesOrderTransferLine_List.Fields.SALESORDERTRANSFERLINEID))

            If (Not pr.Success) Then

              ' Delete was unsuccessful
              If (pr.IsNotValidation) Then MainForm.LogScreenProcResultError(pr, CurrentSource, "SalesOrderTransferLineGrid_Save")
              deletedRow.SetField(Fields.SalesOrderTransferLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName, pr.UserErrorMessage)
              deletedRow.SetField(Fields.SalesOrderTransferLineGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
              ' The first failure creates ErrorData from the grid's schema. Later failures,
              ' deletes and updates alike, are imported into the same table.
              If (.SalesOrderTransferLineGrid.ErrorData Is Nothing) Then .SalesOrderTransferLineGrid.ErrorData = .SalesOrderTransferLineGrid.Data.Clone()
              .SalesOrderTransferLineGrid.ErrorData.ImportRow(deletedRow)
              .SalesOrderTransferLineGrid.ErrorCount += 1

            Else

              ' Delete was successful
              .SalesOrderTransferLineGrid.SuccessCount += 1

            End If

          Next
          ' DELETES HAVE BEEN PROCESSED

          ' # UPDATE/ADDS  #
          For Each changedRow As DataRow In (From row As DataRow In .SalesOrderTransferLineGrid.Data Select row Where (row.Field(Of Boolean?)(Fields.SalesOrderTransferLineGrid_Columns.COLUMN_HASCHANGED.ColumnName).GetValueOrDefault() = True AndAlso row.Field(Of Boolean?)(Fields.SalesOrderTransferLineGrid_Columns.COLUMN_ISDELETED.ColumnName) = False)
                                   ).Select(Function(row) row)

            ' Updates send only the line ID, service contract and suggested owner. Rows are chosen
            ' by HASCHANGED True and ISDELETED exactly False, so a row whose ISDELETED is null
            ' gives Nothing for the comparison and is skipped, as is any deleted row.
            Dim result As GALROREN.Common.DAL.Framework.ProcResult = APSV.DataLayer.SalesOrderTransferLine.Save(changedRow.Field(Of Integer?)(Silos.SalesOrderTransferLine_List.Fields.SALESORDERTRANSFERLINEID), changedRow.Field(Of Integer?)(Silos.SalesOrderTransferLine_List.Fields.SERVICECONTRACTID), changedRow.Field(Of Integer?)(Silos.SalesOrderTransferLine_List.Fields.SUGGESTEDOWNERCLIENTID))

            If (Not result.Success) Then

              ' Save was unsuccessful
              If (result.IsNotValidation) Then MainForm.LogScreenProcResultError(result, CurrentSource, "SalesOrderTransferLineGrid_Save")
              changedRow.SetField(Fields.SalesOrderTransferLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
              changedRow.SetField(Fields.SalesOrderTransferLineGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
              ' A failed update is stored like a failed delete, so the transfer grid refresh shows
              ' both kinds with their messages.
              If (.SalesOrderTransferLineGrid.ErrorData Is Nothing) Then .SalesOrderTransferLineGrid.ErrorData = .SalesOrderTransferLineGrid.Data.Clone()
              .SalesOrderTransferLineGrid.ErrorData.ImportRow(changedRow)
              .SalesOrderTransferLineGrid.ErrorCount += 1

            Else

              ' Save was successful
              .SalesOrderTransferLineGrid.SuccessCount += 1

            End If
            ' EDITS/ADDS HAVE BEEN PROCESSED

          Next

        End If

        Return .SalesOrderTransferLineGrid.IsSuccess

      End With

    End Function
    Public Function SalesOrderAssetTypeGrid_Save() As Boolean
      ' Purpose : Used to create or update the repeating grid data associated with this screen
      '
      With _cfg.Fields

        ' Asset type rows are never deleted here. Only changed rows are sent, each through Execute
        ' with the asset type, row ID, order ID and selection flag.
        If (.SalesOrderAssetTypeGrid.IsDirty) Then

          .SalesOrderAssetTypeGrid.ResetCounts()

          For Each changedRow As DataRow In (From row As DataRow In .SalesOrderAssetTypeGrid.Data Select row Where (row.Field(Of Boolean?)(Fields.SalesOrderAssetTypeGrid_Columns.COLUMN_HASCHANGED.ColumnName).GetValueOrDefault() = True AndAlso row.Field(Of Boolean?)(Fields.SalesOrderAssetTypeGrid_Columns.COLUMN_ISDELETED.ColumnName) = False)
                                   ).Select(Function(row) row)

            ' A null ISSELECTED is sent as False through GetValueOrDefault; the row ID may be
            ' Nothing and is passed as it stands.
            Dim result As GALROREN.Common.DAL.Framework.ProcResult = APSV.DataLayer.SalesOrderAssetType.[Execute](changedRow.Field(Of Integer?)(Silos.SalesOrderAssetType_List.Fields.ASSETTYPEID), changedRow.Field(Of Integer?)(Silos.SalesOrderAssetType_List.Fields.SALESORDERASSETTYPEID), changedRow.Field(Of Integer?)(Silos.SalesOrderAssetType_List.Fields.SALESORDERID), changedRow.Field(Of Boolean?)(Silos.SalesOrderAssetType_List.Fields.ISSELECTED).GetValueOrDefault)

            If (Not result.Success) Then

              ' Save was unsuccessful
              If (result.IsNotValidation) Then MainForm.LogScreenProcResultError(result, CurrentSource, "SalesOrderAssetTypeGrid_Save")
              changedRow.SetField(Fields.SalesOrderAssetTypeGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
              changedRow.SetField(Fields.SalesOrderAssetTypeGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
              ' Failed rows are collected in ErrorData for Refresh_SalesOrderAssetTypeGrid to show
              ' again.
              If (.SalesOrderAssetTypeGrid.ErrorData Is Nothing) Then .SalesOrderAssetTypeGrid.ErrorData = .SalesOrderAssetTypeGrid.Data.Clone()
              .SalesOrderAssetTypeGrid.ErrorData.ImportRow(changedRow)
              .SalesOrderAssetTypeGrid.ErrorCount += 1

            Else

              ' Save was successful
              .SalesOrderAssetTypeGrid.SuccessCount += 1

            End If
            ' EDITS/ADDS HAVE BEEN PROCESSED

          Next

        End If

        Return .SalesOrderAssetTypeGrid.IsSuccess

      End With

    End Function
    Public Function SalesOrderFileGrid_Save() As Boolean
      ' Purpose : Used to create or update the repeating grid data associated with this screen
      '
      With _cfg.Fields

        ' Only deletions are handled for files: each row with ISDELETED True is deleted by its
        ' SALESORDERFILEID, and a null ISDELETED counts as False.
        If (.SalesOrderFileGrid.IsDirty) Then
          .SalesOrderFileGrid.ResetCounts()

          ' Handle any rows that have been flagged for deletion
          ' NOTE: RULE is: Top to bottom setting isvalid (This will cascade the validation data/other grids based on delete)
          For Each deletedRow As DataRow In (From row As DataRow In .SalesOrderFileGrid.Data Select row Where (row.Field(Of Boolean?)(Fields.SalesOrderFileGrid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault = True)
                                    ).Select(Function(row) row)

            Dim result As GALROREN.Common.DAL.Framework.ProcResult = APSV.DataLayer.SalesOrderFile.Delete(deletedRow.Field(Of Integer?)(Silos.SalesOrderFile.Fields.SALESORDERFILEID))

            If (Not result.Success) Then
              ' Delete was unsuccessful
              If (result.IsNotValidation = True) Then MainForm.LogScreenProcResultError(result, CurrentSource, "SalesOrderFileGrid_Save")

              deletedRow.SetField(Fields.SalesOrderFileGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
              deletedRow.SetField(Fields.SalesOrderFileGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

              ' The first failure creates ErrorData with the grid's columns; each failed row is
              ' imported with its error text and flag set.
              If (.SalesOrderFileGrid.ErrorData Is Nothing) Then .SalesOrderFileGrid.ErrorData = .SalesOrderFileGrid.Data.Clone()
              .SalesOrderFileGrid.ErrorData.ImportRow(deletedRow)
              .SalesOrderFileGrid.ErrorCount += 1

            Else
              ' Delete was successful
              .SalesOrderFileGrid.SuccessCount += 1

            End If
          Next
          ' DELETES HAVE BEEN PROCESSED

        End If

        Return .SalesOrderFileGrid.IsSuccess

      End With
    End Function
    ''' <summary>
    ''' Uploads the files listed in FileListBox and links each to the current order; when success is
    ''' False, nothing happens. ToList takes a copy of the items first, so the loop works on that
    ''' copy of the list.
    ''' </summary>
    Friend Sub SaveFile(ByVal success As Boolean)
      With _cfg.Fields
        If (success = True) Then
          ' File Upload Step
          For Each item As RalnoRo.WinForms.Controls.ListBoxes.ListBoxItem In .FileListBox.Items.ToList
            ' Nothing is passed as the file ID in the link call for every uploaded file.
            Dim salesOrderFileID As Integer? = Nothing
            ' Item2 of each list item holds the path of the file to upload.
            Dim fileToUpload As String = item.Item2 ' To Upload

            ' Upload the file to the Database
            Dim UploadFileTo As GALROREN.Common.Helpers.FileUploadHelperResult = GALROREN.Common.Helpers.FileUploadHelper.UploadFile(fileToUpload, .FileSubTypeID.Value, .ClientID, Nothing, Nothing, False, Nothing)
            ' A critical upload error is recorded and that file is not linked; the loop carries on
            ' with the next file.
            If (UploadFileTo.IsCriticalError = True) Then
              .UpdateErrorList.Add(UploadFileTo.CriticalErrorMessage)
            Else
              ' Save to the SalesOrderFile
              Dim pr As GALROREN.Common.DAL.Framework.ProcResult = APSV.DataLayer.SalesOrderFile.Save(UploadFileTo.FileRefID, salesOrderFileID, .SalesOrderID)
              ' Only failures flagged as not validation are logged. Every failure adds a message
              ' naming the file without its folder, so 'docs\report.pdf' appears as 'report.pdf'.
              If (pr.Success = False) Then
                If (pr.IsNotValidation = True) Then MainForm.LogScreenProcResultError(pr, CurrentSource, "SaveFile")
                .UpdateErrorList.Add($"An error occurred while saving '{IO.Path.GetFileName(item.Item2)}':{vbNewLine}{pr.ErrorMessage}")
              End If
            End If
          Next
          ' All messages gathered in UpdateErrorList are shown in one box, separated by blank
          ' lines, after every file has been tried.
          If (.UpdateErrorList.Count > 0) Then
            MessageBoxHelper.ShowOK($"Error(s) occurred while uploading the file(s):{vbNewLine}{vbNewLine}{String.Join($"{vbNewLine}{vbNewLine}", .UpdateErrorList.ToArray)}", False)
          End If
        End If
      End With
    End Sub
  End Class
End Namespace
