Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.Overnight
''' <summary>
''' Only shared members and no state of its own. The caches it clears belong to the data layer.
''' </summary>
Public Class CacheExpiry
    ''' <summary>
    ''' Empties the CacheItemList of each data-layer query named below, one after another. Nothing
    ''' is reloaded here. Each cache fills again only when its query is next read, so the first
    ''' reads after this run go to the database. There is no Try/Catch. If any Clear throws, every
    ''' block after it is skipped, those caches keep their old rows, and the exception goes to the
    ''' caller.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        '--Asset
        With APSV.DataLayer.Asset
            ' Only the caches named in this method are cleared. A query whose cache is not listed
            ' here keeps serving rows cached before the overnight run, so a newly cached query
            ' needs its own block here. No block reads the result of another, so the order below
            ' is for grouping only.
            .CacheItemList.Clear()
        End With
        ' The With block evaluates APSV.DataLayer.Asset_DispatchOrderProcessing once and resolves
        ' .CacheItemList against it. Each block therefore amounts to one qualified Clear call, and
        ' a new block can copy this three-line shape with only the member name changed.
        With APSV.DataLayer.Asset_DispatchOrderProcessing
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.Asset_DispatchPalletList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.Asset_Editor
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.Asset_Export
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.Asset_List
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.Asset_MissingStockLocationID
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.Asset_OverviewList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.Asset_Query
            .CacheItemList.Clear()
        End With
        ' Search caches are spread across headings. Besides Asset_Search, the names
        ' AssetPreCheckInItem_Search, SalesOrder_Search, SalesOrderLine_ProcessingSearch and
        ' SalesOrderLoad_Search each have a block of their own further down.
        With APSV.DataLayer.Asset_Search
            .CacheItemList.Clear()
        End With
        ' Stock cage caches are cleared under several headings. Besides Asset_StockCageList there
        ' are DispatchOrder_StockCageValidate and the StockLocation_StockCage,
        ' StockCageByHandlingUnitList, StockCageList, StockCageSimpleList and SuggestedStockCage
        ' blocks.
        With APSV.DataLayer.Asset_StockCageList
            .CacheItemList.Clear()
        End With
        ' Visual Basic names are case-insensitive, so the capital T in Asset_StockTakeSearch and
        ' the lower-case t in Asset_StocktakeSimpleSearch make no difference. These two stay under
        ' the Asset heading, while StocktakeAsset and StocktakeItem have their own heading lower
        ' down.
        With APSV.DataLayer.Asset_StockTakeSearch
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.Asset_StocktakeSimpleSearch
            .CacheItemList.Clear()
        End With
        ' Asset_Web and Asset_WebList get blocks separate from Asset and Asset_List. The same
        ' pairing of a name and its Web-named variant recurs under Movement, SalesOrderLine
        ' (CheckedInList and CheckedInWebList, AuditTrail and WebAuditTrail) and Stocktake, and
        ' both halves are always listed.
        With APSV.DataLayer.Asset_Web
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.Asset_WebList
            .CacheItemList.Clear()
        End With

        '--AssetCheckIn
        With APSV.DataLayer.AssetCheckIn
            ' AssetCheckIn and AssetCheckIn_List have their own heading. Other check-in caches,
            ' such as SalesOrderLine_CheckedInList, SalesOrderLine_CheckInEditor,
            ' Movement_CheckInMovedFromConveyorList and StockLocation_CheckInArea, are cleared
            ' under their own prefixes.
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.AssetCheckIn_List
            .CacheItemList.Clear()
        End With

        '--AssetEvent
        With APSV.DataLayer.AssetEvent
            .CacheItemList.Clear()
        End With

        '--AssetMatchType
        With APSV.DataLayer.AssetMatchType
            .CacheItemList.Clear()
        End With

        '--AssetPreCheckIn
        With APSV.DataLayer.AssetPreCheckIn_List
            ' This heading clears one AssetPreCheckIn_List block, then five AssetPreCheckInItem
            ' blocks (ExportList, FullList, List, Search, SummaryList). Each Item name needs its
            ' own block.
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.AssetPreCheckInItem_ExportList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.AssetPreCheckInItem_FullList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.AssetPreCheckInItem_List
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.AssetPreCheckInItem_Search
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.AssetPreCheckInItem_SummaryList
            .CacheItemList.Clear()
        End With

        '--AssetStatus
        With APSV.DataLayer.AssetStatus
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.AssetStatus_CurrentList
            .CacheItemList.Clear()
        End With
        ' The AssetStorage queries are cleared under the AssetStatus heading.
        With APSV.DataLayer.AssetStorage_List
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.AssetStorage_ReportList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.AssetStorage_Summary_ReportList
            .CacheItemList.Clear()
        End With

        '--ClientAsset
        With APSV.DataLayer.ClientAsset_ValbeTro_ImportCount
            ' ClientAsset_ValbeTro_ImportCount is the only block here whose name starts with
            ' ClientAsset. The seven after it start with ClientInvoiceLine or ClientPrice.
            .CacheItemList.Clear()
        End With
        ' The client invoice line and client price queries are cleared under the ClientAsset
        ' heading.
        With APSV.DataLayer.ClientInvoiceLine_AssetActivity
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.ClientInvoiceLine_ReportList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.ClientInvoiceLine_Summary
            .CacheItemList.Clear()
        End With
        ' ClientInvoiceLineType_GridList is cleared here. InvoiceLineType_List and
        ' InvoiceLineType_SimpleList are cleared under the Invoice heading, so line-type caches
        ' span both places.
        With APSV.DataLayer.ClientInvoiceLineType_GridList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.ClientPrice_List
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.ClientPriceItem
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.ClientPriceReview_FullList
            .CacheItemList.Clear()
        End With

        '--Config
        With APSV.DataLayer.Config_ConveyorMode
            ' Config and Config_UpdateScript are not cleared here. They are cleared further down,
            ' in the overnight group.
            .CacheItemList.Clear()
        End With
        ' Conveyor-named caches are spread over several headings: the two Config_Conveyor blocks,
        ' the Conveyor heading, SalesOrderLine_ConveyorList and the two
        ' Movement_CheckInMovedFromConveyor lists.
        With APSV.DataLayer.Config_ConveyorWebDetails
            .CacheItemList.Clear()
        End With

        '--Contact
        With APSV.DataLayer.Contact_InvoiceRecipientList
            ' Contact_InvoiceRecipientList is the only Contact block. Recipient lists also appear
            ' under ForeignAsset, RepatAsset and SalesOrder, each in a block of its own.
            .CacheItemList.Clear()
        End With

        '--Conveyor
        With APSV.DataLayer.ConveyorAsset
            ' ConveyorLane and ConveyorLane_List are cleared in separate blocks. So are the other
            ' name-and-list pairs here, such as PickList and PickList_List, SalesOrderLoad and
            ' SalesOrderLoad_List.
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.ConveyorLane
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.ConveyorLane_List
            .CacheItemList.Clear()
        End With

        '--DBUser
        With APSV.DataLayer.DBUser_SimpleList
            ' Only the simple user list is cleared under this heading. The other user, security
            ' group, role and permission caches are cleared together further down, so changes to
            ' user caching may need both places.
            .CacheItemList.Clear()
        End With

        '--DestructionCertificate
        With APSV.DataLayer.DestructionCertificate_AssetList
            .CacheItemList.Clear()
        End With

        '--DispatchOrder
        With APSV.DataLayer.DispatchOrder_StockCageValidate
            ' DispatchOrder_StockCageValidate is the only DispatchOrder block. Other
            ' dispatch-named caches sit under Asset, Movement, SalesOrderLine and StockLocation
            ' (StockLocation_SuggestedDispatchPallet).
            .CacheItemList.Clear()
        End With

        '--FileRef
        With APSV.DataLayer.FileRef_OrphanList
            .CacheItemList.Clear()
        End With

        '--ForeignAsset
        With APSV.DataLayer.ForeignAsset_ConsignmentRecipientList
            ' These two recipient lists mirror SalesOrder_ConsignmentRecipientList and
            ' SalesOrder_OriginatorRecipientList under the SalesOrder heading. A change to one
            ' pair's caching may need the same change in the other place.
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.ForeignAsset_OriginatorRecipientList
            .CacheItemList.Clear()
        End With

        '--Invoice
        With APSV.DataLayer.InvoiceLineType_List
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.InvoiceLineType_SimpleList
            .CacheItemList.Clear()
        End With

        '--Location
        With APSV.DataLayer.Location
            .CacheItemList.Clear()
        End With

        '--ManufactureYear
        With APSV.DataLayer.ManufactureYear
            .CacheItemList.Clear()
        End With

        '--Movement
        With APSV.DataLayer.Movement_CheckInMovedFromConveyorList
            ' The four Movement blocks form two pairs, each a list and its Web counterpart. After
            ' a normal return, both halves of each pair have been cleared.
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.Movement_CheckInMovedFromConveyorWebList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.Movement_DispatchOrderProcessedList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.Movement_DispatchOrderProcessedWebList
            .CacheItemList.Clear()
        End With

        '--MovementType
        With APSV.DataLayer.MovementType_SimpleList
            .CacheItemList.Clear()
        End With

        '--PickList
        With APSV.DataLayer.PickList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.PickList_List
            .CacheItemList.Clear()
        End With

        '--RepatAsset
        With APSV.DataLayer.RepatAsset_SuggestedOwnerRecipientList
            ' The RepatAsset heading holds four blocks. The seven SalesOrderLine_Repat caches
            ' (RepatAllOwnerEmailList through RepatriationTransferList) are cleared under
            ' SalesOrderLine instead.
            .CacheItemList.Clear()
        End With
        ' The underscore in RepatAssetAllOwner_RecipientList comes after AllOwner, unlike in
        ' RepatAsset_SuggestedOwnerRecipientList. A search for names starting RepatAsset_ does not
        ' find this block.
        With APSV.DataLayer.RepatAssetAllOwner_RecipientList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.RepatAssetDecision
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.RepatAssetStatus
            .CacheItemList.Clear()
        End With

        '--SalesOrder
        With APSV.DataLayer.SalesOrder
            ' The SalesOrder heading clears eight blocks. SalesOrderLine, SalesOrderLoad,
            ' SalesOrderStatus, SalesOrderTransferLine and SalesOrderType follow under headings of
            ' their own, so names sharing the SalesOrder prefix are grouped by their full first
            ' word.
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrder_Add
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrder_ConsignmentRecipientList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrder_List
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrder_OriginatorRecipientList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrder_Report
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrder_SalesOrderLoadList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrder_Search
            .CacheItemList.Clear()
        End With

        '--SalesOrderLine
        With APSV.DataLayer.SalesOrderLine
            ' SalesOrderLine is the largest heading, with 48 blocks in alphabetical order from
            ' SalesOrderLine to SalesOrderLine_WebAuditTrail. Keeping that order makes a missing
            ' or doubled name easy to spot when one is added.
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_AssetMatchTypeID
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_AssetSerialNoList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_AuditTrail
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_ByAssetID
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_ByDispatchLoadID
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_ByDispatchOrderID
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_CheckedInList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_CheckedInWebList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_CheckInEditor
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_ConveyorList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_DestructionApprovalList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_DestructionList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_DispatchApprovalList
            .CacheItemList.Clear()
        End With
        ' The seven ForeignAsset lists here (Confirmed, ConfirmedSummary, DecisionInProgress,
        ' DecisionReview, DispatchDestruction, Pending, PendingSummary) are cleared under
        ' SalesOrderLine. The ForeignAsset heading clears only its two recipient lists.
        With APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_LastCheckedIn
            .CacheItemList.Clear()
        End With
        ' SalesOrderLine_List is the 24th of the 48 SalesOrderLine blocks. If its Clear threw, the
        ' 24 blocks after it under this heading, and every heading below down to WebsiteAction,
        ' would keep their entries.
        With APSV.DataLayer.SalesOrderLine_List
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_MissingFileRefID
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_MoreWorkReq
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_OperativeDestructionList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_OperativeProcessingList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_OriginalServiceContractList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_ProcessingSearch
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_RepatAssetActionList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_RepatList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_RepatriationTransferList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_ServiceContractTransferList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_SimpleList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_Summary_ReportList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLine_WebAuditTrail
            .CacheItemList.Clear()
        End With

        '--SalesOrderLoad
        With APSV.DataLayer.SalesOrderLoad
            ' SalesOrderLoad, SalesOrderLoad_List and SalesOrderLoad_Search are the three blocks
            ' here. SalesOrder_SalesOrderLoadList and SalesOrderLine_ByDispatchLoadID, which also
            ' name loads, were cleared earlier under other headings.
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLoad_List
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SalesOrderLoad_Search
            .CacheItemList.Clear()
        End With

        '--SalesOrderStatus
        With APSV.DataLayer.SalesOrderStatus
            .CacheItemList.Clear()
        End With

        '--SalesOrderTransferLine
        With APSV.DataLayer.SalesOrderTransferLine_List
            .CacheItemList.Clear()
        End With

        '--SalesOrderType
        With APSV.DataLayer.SalesOrderType
            .CacheItemList.Clear()
        End With

        '--ServiceType
        With APSV.DataLayer.ServiceType
            ' ServiceType and ServiceType_All are two blocks. The service contract caches
            ' (IsCheckedInServiceContractReq, OriginalServiceContractList,
            ' ServiceContractTransferList) are cleared under SalesOrderLine.
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.ServiceType_All
            .CacheItemList.Clear()
        End With

        '--StockLocation
        With APSV.DataLayer.StockLocation_CheckInArea
            ' The StockLocation heading clears 14 blocks in alphabetical order, from CheckInArea
            ' to Summary. Three of them carry the Suggested prefix.
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.StockLocation_DeliveryPalletCheckIn
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.StockLocation_HandlingUnitList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.StockLocation_ItemList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.StockLocation_ItemReportList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.StockLocation_StockCage
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.StockLocation_StockCageByHandlingUnitList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.StockLocation_StockCageList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.StockLocation_StockCageSimpleList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.StockLocation_StockLocationList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.StockLocation_SuggestedDispatchPallet
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.StockLocation_Summary
            .CacheItemList.Clear()
        End With

        '--Stocktake
        With APSV.DataLayer.StocktakeAsset
            ' The Stocktake heading has four blocks: three StocktakeAsset names and
            ' StocktakeItem_FullList.
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.StocktakeAsset_FullList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.StocktakeAsset_WebList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.StocktakeItem_FullList
            .CacheItemList.Clear()
        End With

        '--VATRate
        With APSV.DataLayer.VATRate
            ' VATRate stands alone under its heading. It is the last block before the second
            ' DBUser heading.
            .CacheItemList.Clear()
        End With

        '--DBUser
        With APSV.DataLayer.DBSecurityGroup
            ' After this group, the next reads of users, security groups, roles and permissions
            ' come from the database. Changes made to them since they were cached are then seen.
            .CacheItemList.Clear()
        End With
        ' The second DBUser heading clears 14 blocks, from DBSecurityGroup to UnauthorisedSession.
        ' Permissions, SQLUser_Invalid, SQLUser_Missing and UnauthorisedSession are among them,
        ' though their names do not start with DBUser.
        With APSV.DataLayer.DBUser
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.DBUser_DALSecurity
            .CacheItemList.Clear()
        End With
        ' The three DBUser_Is...Pending names, for password reset, two-factor and verify emails,
        ' each have a block. A further pending flag would need one of its own.
        With APSV.DataLayer.DBUser_IsAllPasswordResetEmailPending
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.DBUser_IsVerifyEmailPending
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.DBUser_List
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.DBUser_Options
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.DBUser_SQLServerList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.DBUserRoleSecurity_List
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.Permissions
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SQLUser_Invalid
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.SQLUser_Missing
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.UnauthorisedSession
            .CacheItemList.Clear()
        End With

        '--Overnight--

        '--Config
        With APSV.DataLayer.Config
            ' The Config, schedule, error log and WebsiteAction caches are cleared last, after
            ' every process-related cache above. A failure in any earlier block leaves these
            ' uncleared too.
            .CacheItemList.Clear()
        End With
        ' With this block, all four Config names in the method have been cleared once each:
        ' Config_ConveyorMode and Config_ConveyorWebDetails in the process group, and Config and
        ' Config_UpdateScript here.
        With APSV.DataLayer.Config_UpdateScript
            .CacheItemList.Clear()
        End With

        '--ScheduleJob
        With APSV.DataLayer.DBSchedule
            ' DBScheduler_List ends in Scheduler, unlike DBSchedule and DBScheduleJob. All three
            ' are separate names with blocks of their own.
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.DBScheduleJob
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.DBScheduler_List
            .CacheItemList.Clear()
        End With

        '--ErrorLog
        With APSV.DataLayer.ErrorLog_SQLTimeoutAlertText
            ' The ErrorLog heading clears three blocks, two of them named for SQL timeouts.
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.ErrorLog_SQLTimeoutList
            .CacheItemList.Clear()
        End With
        With APSV.DataLayer.ErrorLog_Summary
            .CacheItemList.Clear()
        End With

        '--WebsiteAction
        With APSV.DataLayer.WebsiteAction
            ' WebsiteAction is the final Clear. No name appears in two blocks, so a normal return
            ' means each cache named in the method was cleared exactly once. A block added after
            ' this one would be the last to run.
            .CacheItemList.Clear()
        End With

    End Sub
End Class
End Namespace
