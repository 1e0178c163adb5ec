Namespace Constants

    ''' <summary>
    ''' Every member in this module has an explicit value, so adding or moving a member never
    ''' renumbers another; only changing a literal does. No enum here declares an underlying type,
    ''' so each one is Integer. None carries the Flags attribute, and none has a member equal to 0.
    ''' A variable of any of these types that is never assigned therefore holds 0, which names
    ''' nothing. Casting an integer that no member names, for instance CType(16, AssetStatus),
    ''' raises no error: the result matches no member in a Select Case and its ToString is "16".
    ''' Enum.IsDefined is the way to tell such values apart. Because the container is a Module, its
    ''' enums are promoted to the namespace and can be written as AssetStatus as well as
    ''' Enums.AssetStatus.
    ''' </summary>
    Public Module Enums

        '========================================================
        'OBJECT-ENUMS
        '========================================================
        Public Enum AssetStatus
            ''' <summary>
            ''' Members named Composite are -5 to -1, below the lowest positive member (1), so no
            ''' composite shares a number with a single status. A new single status takes an unused
            ''' positive number and a new composite an unused negative one. The positive run skips
            ''' 16, 19 and 21. Names that reappear elsewhere carry other numbers: CheckedInPhotoReq
            ''' is 24 here and 13 in AssetReportStatus, and CheckedInServiceContractReq is 26 and
            ''' 14. Transferred is 17 here, 12 in AssetReportStatus and 15 in AssetEventType.
            ''' DestructionApproved is 18 here and 2 in RepatAssetDecision.
            ''' </summary>
            CompositeIsAllInStock = -5
            ''' <summary>
            ''' Composites run -5 to -1, but their order does not follow the single statuses named
            ''' in them: InStock is -5, CriticalFail -4 and Complete -3. A composite compared with =
            ''' to any stored single status is never equal, because no number is shared. The enum
            ''' itself records nothing about which singles a composite stands for.
            ''' </summary>
            CompositeIsAllCriticalFail = -4
            CompositeIsAllComplete = -3
            CompositeIsAllProcessingComplete = -2
            CompositeIsAllProcessingRequired = -1
            ''' <summary>
            ''' Every single status is 1 or above and every composite is below 0, so value &gt; 0
            ''' picks out the singles. The unassigned value 0 fails that test without being a
            ''' composite either. Sorting by value puts OrderCancelled (1) before OrderOpen (2).
            ''' </summary>
            OrderCancelled = 1
            OrderOpen = 2
            OrderConfirmed = 3
            OrderDelivered = 4
            Missing = 5
            Destroyed = 6
            Dispatched = 7
            DispatchApproved = 8
            ''' <summary>
            ''' CheckedIn is 9 here but 1 in MovementType, so a movement value cast to AssetStatus
            ''' lands on OrderCancelled. CheckedInPhotoReq (24) and CheckedInServiceContractReq (26)
            ''' share the CheckedIn prefix but sit 15 and 17 above it. Any range from 9 to 26 also
            ''' takes in the test, transfer and destruction statuses between them.
            ''' </summary>
            CheckedIn = 9
            ''' <summary>
            ''' The critical-failure statuses are 10, 11 and 12, plus CriticalFailNonWarranty at 25.
            ''' A range test such as status &gt;= 10 And status &lt;= 12 therefore misses 25, so a
            ''' check for any critical failure has to name all four.
            ''' </summary>
            CriticalFailOutOfWarranty = 10
            CriticalFailInWarranty = 11
            CriticalFailUnknownWarranty = 12
            ''' <summary>
            ''' Test completions are not contiguous. VisualTestComplete 13 and
            ''' FunctionalTestComplete 14 sit next to ProcessingComplete 15, but LoadTestComplete is
            ''' 22 and CleaningCheckComplete 23, and no member is named for Packing. The
            ''' ServiceItemType values VisualTest 1 and FunctionalTest 2 would suggest adding 12 to
            ''' reach a completion status. LoadTest 4 plus 12 gives 16, which has no member, so the
            ''' mapping has to go by name.
            ''' </summary>
            VisualTestComplete = 13
            FunctionalTestComplete = 14
            ProcessingComplete = 15
            Transferred = 17
            DestructionApproved = 18
            ''' <summary>
            ''' RepatAsset 20 and ForeignAsset 27 are seven apart, while WorkflowType numbers its
            ''' RepatAsset and ForeignAsset members 2 and 3. A status cast to WorkflowType therefore
            ''' names nothing for either, and an asset status converts to a workflow type only by
            ''' name.
            ''' </summary>
            RepatAsset = 20
            LoadTestComplete = 22
            CleaningCheckComplete = 23
            CheckedInPhotoReq = 24
            CriticalFailNonWarranty = 25
            CheckedInServiceContractReq = 26
            ForeignAsset = 27
            ''' <summary>
            ''' OrderScheduled is 28, far from the other Order members at 1 to 4, so a range test
            ''' from OrderCancelled to OrderDelivered does not include it.
            ''' </summary>
            OrderScheduled = 28
        End Enum

        ''' <summary>
        ''' Email is 1 here and 1 in TwoFactorType, but 3 in RemoteServerType, so equal names across
        ''' these enums do not imply equal numbers. Other (4) is the highest value. DBProcData has
        ''' usp_GetApprovalMethod at 22408.
        ''' </summary>
        Public Enum ApprovalMethod
            Email = 1
            Phone = 2
            Web = 3
            Other = 4
        End Enum

        ''' <summary>
        ''' Several names here reappear in InvoiceLineType with other numbers: AssetCheckIn is 7
        ''' here and 38 there, CapsReplaced 9 and 40, Transferred 15 and 43, and
        ''' ResortAndPalletisationForDispatchPalletReSort 4 and 60. A cast keeps the number, so
        ''' AssetCheckIn cast to InvoiceLineType becomes 7, FunctionalProcessingSoftwareUpdate.
        ''' DispatchApproval 22 and UndoDispatchApproval 23 are 12 and 13 in
        ''' SalesOrderLineChangeLogType. Any conversion between these enums has to go by name. Here
        ''' 17 has no member, so 16 is followed by 18.
        ''' </summary>
        Public Enum AssetEventType
            ''' <summary>
            ''' No constant offset maps these to their InvoiceLineType namesakes. The first three
            ''' are 29 below theirs (1 and 30 through 3 and 32), and QuarantineReturnsProcessing is
            ''' 30 below (5 and 35). RepatriationProcessing to CapsReplaced are 31 below (6 and 37
            ''' through 9 and 40), and ReverseRepairAtCheckIn is 23 below (10 and 33).
            ''' CleanedAtCheckIn and NonSeparationRepairAtCheckIn are 47 below (11 and 58, 12 and
            ''' 59), and AssetCheckInPhotoTaken to Transferred are 28 below (13 and 41 through 15
            ''' and 43).
            ''' </summary>
            ResortAndPalletisationForDispatch = 1
            ResortAndPalletisationForStocktake = 2
            ResortAndPalletisationForAudit = 3
            ResortAndPalletisationForDispatchPalletReSort = 4
            QuarantineReturnsProcessing = 5
            RepatriationProcessing = 6
            AssetCheckIn = 7
            DataManagementAndReportingPerAsset = 8
            CapsReplaced = 9
            ReverseRepairAtCheckIn = 10
            CleanedAtCheckIn = 11
            NonSeparationRepairAtCheckIn = 12
            AssetCheckInPhotoTaken = 13
            PalletisationAtScanAndSort = 14
            Transferred = 15
            ''' <summary>
            ''' AssetDispatch has no same-named member in InvoiceLineType. Nor do the SuggestedOwner
            ''' and IndustryList events (18 to 21), DispatchApproval 22, UndoDispatchApproval 23 or
            ''' SuggestedOwnerRejected 24. Matching these events to invoice line types by name finds
            ''' nothing for any of them.
            ''' </summary>
            AssetDispatch = 16
            ''' <summary>
            ''' SuggestedOwnerEmailSent 18 and SuggestedOwnerEmailExpired 19 correspond by name to
            ''' RepatAssetStatus.SuggestedOwnerEmailSent 2 and SuggestedOwnerNotificationExpired 3.
            ''' The numbers differ by 16, and the second pair differs in wording as well, so neither
            ''' a cast nor an exact name match joins the two enums.
            ''' </summary>
            SuggestedOwnerEmailSent = 18
            SuggestedOwnerEmailExpired = 19
            ''' <summary>
            ''' RepatAssetStatus has no IndustryList members. Its second email pair is
            ''' AllOwnerEmailSent 5 and AllOwnerNotificationExpired 6, so IndustryListEmailSent 20
            ''' and IndustryListEmailExpired 21 have no counterpart there by name or by number.
            ''' </summary>
            IndustryListEmailSent = 20
            IndustryListEmailExpired = 21
            DispatchApproval = 22
            UndoDispatchApproval = 23
            SuggestedOwnerRejected = 24
        End Enum

        ''' <summary>
        ''' Composites are -5 to -1, and single match types run 1 to 12 without gaps. Names starting
        ''' ForeignAsset are 3, 4 and 10, and names starting AddedAtCheckIn are 7, 8, 9 and 11, so
        ''' neither set forms a number range. ForeignAssetConfirmed is 10 here and 3 in
        ''' ForeignAssetDecision.
        ''' </summary>
        Public Enum AssetMatchType
            CompositeAllOriginal = -5
            CompositeAll = -4
            CompositeAllCheckedIn = -3
            CompositeAllExceptForeign = -2
            CompositeAllForeign = -1
            ''' <summary>
            ''' OperativeProcessingStatus has AssetCheckedInExpectedorAdditionalAssets at 1 and
            ''' AssetCheckedInForeignAssets at 2. AdditionalAsset (2 here) and
            ''' AssetCheckedInForeignAssets (2 there) therefore share a number while their names
            ''' point to different match types, and a conversion between the enums has to go by
            ''' name.
            ''' </summary>
            ExpectedAsset = 1
            AdditionalAsset = 2
            ForeignAssetOpenOrder = 3
            ForeignAssetPending = 4
            Missing = 5
            ''' <summary>
            ''' NotCheckedIn is a single match type at 6. In AssetPreCheckInStatus the same words
            ''' form the composite CompositeAllNotCheckedIn at -1, so a NotCheckedIn test written
            ''' for one enum does not carry over to the other.
            ''' </summary>
            NotCheckedIn = 6
            AddedAtCheckInClientAsset = 7
            AddedAtCheckInNoForeignAsset = 8
            AddedAtCheckInBadgeLabel = 9
            ForeignAssetConfirmed = 10
            AddedAtCheckInExForeignAsset = 11
            ''' <summary>
            ''' TransferredTo is the only member ending in To. SalesOrderStatus.Transferred is 10
            ''' and InvoiceLineType.Transferred is 43, while MovementType splits the idea into
            ''' TransferredIn 5 and TransferredOut 7. Each of these has to be matched by name.
            ''' </summary>
            TransferredTo = 12
            ' Called by SalesOrderLine_CheckIn; dbo.assetmatchtype has no rows for these, so no id above is reused.
            Unknown = 13
            ''' <summary>
            ''' The three External members carry on from Unknown 13, so the single match types run 1
            ''' to 16 with no gap, and 16 is now the highest. A loop from ExpectedAsset to
            ''' ExternalServiceItemMatch meets every single type and no composite.
            ''' </summary>
            ExternalModuleMatch = 14
            ExternalSIMMatch = 15
            ExternalServiceItemMatch = 16
        End Enum

        ''' <summary>
        ''' Only 3000 has a name. Any other model number cast here is a legal value with no name,
        ''' and its ToString returns its digits.
        ''' </summary>
        Public Enum AssetModel
            ''' <summary>
            ''' Enum.GetValues on this type returns just one value, 3000. AssetType.GasRegulator is
            ''' 2, and nothing in either enum links the two numbers.
            ''' </summary>
            DomesticRegulator = 3000
        End Enum

        ''' <summary>
        ''' Missing is 4 here and 5 in AssetStatus and AssetMatchType. CheckedIn is 1 here and 9 in
        ''' AssetStatus. The single composite is -1.
        ''' </summary>
        Public Enum AssetPreCheckInStatus
            CompositeAllNotCheckedIn = -1
            CheckedIn = 1
            ''' <summary>
            ''' Pending is 2 here but 1 in ServiceContractStatus, ImportStatus and ReportStatus, and
            ''' 6 in StocktakeItemStatus. A Pending test must use the member of the right enum
            ''' rather than a shared literal.
            ''' </summary>
            Pending = 2
            Overdue = 3
            Missing = 4
            Expired = 5
            Superseded = 6
        End Enum

        ''' <summary>
        ''' 6 has no member, so IHD is 5 and AMR is 7. A loop from GasMeter (1) to Chipboard (9)
        ''' meets one unnamed value, for which Enum.IsDefined returns False.
        ''' </summary>
        Public Enum AssetType
            GasMeter = 1
            GasRegulator = 2
            ElectricityMeter = 3
            CommsHub = 4
            IHD = 5
            AMR = 7
            WaterMeter = 8
            ' Called by StockLocation_StockCage (one layer by default); dbo.assettype has no row for it, so no id above is reused.
            Chipboard = 9
        End Enum

        ''' <summary>
        ''' Unlike AssetStatus, this enum has no composites. CheckedInPhotoReq 13 and
        ''' CheckedInServiceContractReq 14 are 24 and 26 in AssetStatus, and Transferred is 12 here
        ''' against 17 there, so a value cannot be cast across between the two.
        ''' </summary>
        Public Enum AssetReportStatus
            WIPWaitingProcessing = 1
            WIPWaitingDecision = 2
            ''' <summary>
            ''' Members 3 to 10 come in pairs: the waiting or outstanding state has an odd number
            ''' and the finished state the next even number. The pairs are ScrapWaiting 3 and
            ''' ScrapDestroyed 4, ReturnToManufacturer 5 and 6, ReturnToOtherParty 7 and 8, and
            ''' Refurbished 9 and 10. Adding 1 to an odd value from 3 to 9 gives its finished state;
            ''' for example, ReturnToOtherPartyOutstanding 7 + 1 = ReturnToOtherPartyDispatched 8.
            ''' </summary>
            ScrapWaiting = 3
            ScrapDestroyed = 4
            ReturnToManufacturerOutstanding = 5
            ReturnToManufacturerDispatched = 6
            ReturnToOtherPartyOutstanding = 7
            ReturnToOtherPartyDispatched = 8
            RefurbishedOutstanding = 9
            RefurbishedDispatched = 10
            ''' <summary>
            ''' WaitingCheckIn breaks the pairing above: 11 is odd, but 12 is Transferred, not a
            ''' finished form of it, so the + 1 rule holds only from 3 to 10.
            ''' </summary>
            WaitingCheckIn = 11
            Transferred = 12
            CheckedInPhotoReq = 13
            CheckedInServiceContractReq = 14
        End Enum

        ''' <summary>
        ''' Only the sentinel -1 has a name; any other integer cast to Client has none.
        ''' </summary>
        Public Enum Client
            ''' <summary>
            ''' Unknown is -1 here, 3 in ReturnReason and 13 in AssetMatchType, so an Unknown
            ''' sentinel cannot be tested with one number across types. ServiceType.None is also -1,
            ''' but it is a separate type and only compares equal after both are converted to
            ''' Integer.
            ''' </summary>
            Unknown = -1
        End Enum

        ''' <summary>
        ''' Owner, Manufacturer and Installer are 1, 2 and 4, which look like bit values, but there
        ''' is no Flags attribute and 5 is a member of its own. Owner Or Installer gives 5, which
        ''' reads as Other, and Owner Or Manufacturer gives 3, which has no name. These values can
        ''' only be compared with =. 3 has no member.
        ''' </summary>
        Public Enum ClientType
            Owner = 1
            Manufacturer = 2
            Installer = 4
            ''' <summary>
            ''' Other equals Owner + Installer (1 + 4) as an integer sum. Adding or Or-ing those two
            ''' types therefore yields Other. A bit test for Owner, value And Owner, is also
            ''' non-zero for Other, since 5 And 1 is 1.
            ''' </summary>
            Other = 5
        End Enum

        ''' <summary>
        ''' StocktakeReSort is 3 here, while AssetEventType.ResortAndPalletisationForStocktake is 2.
        ''' DispatchPalletReSort is 5 here, against 4 in AssetEventType and 60 in InvoiceLineType.
        ''' Only the CheckIn name has no ReSort spelling to compare, so these modes relate to events
        ''' and invoice lines by name alone.
        ''' </summary>
        Public Enum ConveyorMode
            CheckIn = 1
            PostCheckInReSort = 2
            StocktakeReSort = 3
            DispatchPick = 4
            DispatchPalletReSort = 5
        End Enum

        ''' <summary>
        ''' Error is a reserved word in VB, hence the brackets in the declaration.
        ''' ConveyorStatus.Error needs none after the dot, and ToString gives "Error".
        ''' CompositeAllSuccess (-1) is the only value below 1.
        ''' </summary>
        Public Enum ConveyorStatus
            CompositeAllSuccess = -1
            ''' <summary>
            ''' Success is 1 here but 2 in EventStatus, where Success is an alias of Completed, so a
            ''' conveyor status cannot be compared with an event status by number.
            ''' </summary>
            Success = 1
            Warning = 2
            [Error] = 3
        End Enum

        ''' <summary>
        ''' StatementApprovalWarning and StatementApprovalExceeded are 1 and 2 here but 5 and 6 in
        ''' ClientInvoiceStatus. A status cast to this type gives 5 or 6, which name nothing here,
        ''' so the mapping has to go by name.
        ''' </summary>
        Public Enum ClientInvoiceEmailType
            StatementApprovalWarning = 1
            StatementApprovalExceeded = 2
        End Enum

        ''' <summary>
        ''' DBProcData has usp_ProcessClientInvoice_AddInvoiceGroup (21836),
        ''' usp_ProcessClientInvoice_AddSeparate (21725) and usp_ProcessClientInvoice_AddManual
        ''' (22210). Their names end in the words of InvoiceGroup 2, Separate 3 and Manual 4.
        ''' GeneralInvoicing 1 has no such procedure name.
        ''' </summary>
        Public Enum ClientInvoiceGroupType
            GeneralInvoicing = 1
            InvoiceGroup = 2
            Separate = 3
            Manual = 4
        End Enum

        ''' <summary>
        ''' The two composites are -2 and -1, and 8 has no member. Every Statement member except
        ''' StatementCancelled lies below InvoiceSent (10), but StatementCancelled is 13. A test
        ''' such as status &lt; InvoiceSent therefore leaves StatementCancelled out and also admits
        ''' both composites.
        ''' </summary>
        Public Enum ClientInvoiceStatus
            CompositeAllNotComplete = -2
            CompositeAllNotCancelled = -1
            StatementPendingMissingPrices = 1
            StatementPending = 2
            StatementConfirmed = 3
            StatementOpenQuery = 4
            StatementApprovalWarning = 5
            StatementApprovalExceeded = 6
            StatementApproved = 7
            ''' <summary>
            ''' StatementConfirmedPendingFile is 9, six above StatementConfirmed (3) and past
            ''' StatementApproved (7). A test such as status &gt;= StatementConfirmed And status
            ''' &lt;= StatementApproved therefore leaves it out. DestructionCertificateStatus puts
            ''' its pending-file state, SignedPendingFile 2, below Signed 3 instead.
            ''' </summary>
            StatementConfirmedPendingFile = 9
            InvoiceSent = 10
            InvoicePending = 11
            InvoiceConfirmed = 12
            StatementCancelled = 13
        End Enum

        ''' <summary>
        ''' MissingPrices is 1 here, the same number as
        ''' ClientInvoiceStatus.StatementPendingMissingPrices. StatementRequired 2 and OnStatement
        ''' 3, however, land on StatementPending and StatementConfirmed if cast to
        ''' ClientInvoiceStatus, so line and invoice statuses relate by name only.
        ''' </summary>
        Public Enum ClientInvoiceLineStatus
            MissingPrices = 1
            StatementRequired = 2
            OnStatement = 3
        End Enum

        ''' <summary>
        ''' Open 1 matches the Open members of StocktakeStatus, DispatchLoadStatus,
        ''' DispatchOrderStatus and PickListStatus by number. Closed 2 does not match
        ''' StockLocationStatus.Closed, which is 7.
        ''' </summary>
        Public Enum ClientInvoiceQueryStatus
            Open = 1
            Closed = 2
        End Enum

        ''' <summary>
        ''' CompositeDue -1 is the only grouping value here. NextReviewDue 2 and NextReviewOverdue 3
        ''' both contain Due, so a name search for Due meets them and CompositeDue but not
        ''' NeverReviewed 4. DBProcData has usp_GetClientPriceReviewStatus (21660).
        ''' </summary>
        Public Enum ClientPriceReviewStatus
            CompositeDue = -1
            NotDue = 1
            NextReviewDue = 2
            NextReviewOverdue = 3
            NeverReviewed = 4
        End Enum

        ''' <summary>
        ''' No value here is below 1, so unlike most status enums in this module this one has no
        ''' grouping value. DBProcData has usp_ProcessDestructionCertificate_Sign (19245),
        ''' usp_SaveDestructionCertificate_FileRef (19120) and usp_GetDestructionCertificateStatus
        ''' (19244).
        ''' </summary>
        Public Enum DestructionCertificateStatus
            Unsigned = 1
            SignedPendingFile = 2
            Signed = 3
        End Enum

        ''' <summary>
        ''' Several names here recur elsewhere with other numbers. Dispatched is 4 here, 7 in
        ''' AssetStatus, 3 in DispatchLoadStatus and MovementType, and 8 in StockLocationStatus.
        ''' OnLoad is 3 here and 9 in StockLocationStatus. OnAnotherOrder is 5 here, while
        ''' OnAnotherDispatchOrder is 11 in StockLocationStatus. No member is negative.
        ''' </summary>
        Public Enum DispatchApprovedStatus
            'Composite not required because value returned from 2 different sets of data
            DispatchApproved = 1
            OnPallet = 2
            OnLoad = 3
            Dispatched = 4
            OnAnotherOrder = 5
            InvalidPallet = 6
        End Enum

        ''' <summary>
        ''' The negative member here is named All rather than Composite, as are those in
        ''' PickListStatus (AllInProgress) and EventStatus (AllPending, AllNotCompleted). A search
        ''' for grouping values needs both prefixes. Cancelled is 4 here and 3 in
        ''' DispatchOrderStatus.
        ''' </summary>
        Public Enum DispatchLoadStatus
            AllOpen = -1
            Open = 1
            ''' <summary>
            ''' PalletsAssigned 2 sits between Open 1 and Dispatched 3. DBProcData has
            ''' usp_ProcessStockLocation_AssignDispatchPalletDispatchLoadID (20679) and
            ''' usp_ProcessStockLocation_AssignAllDispatchPalletDispatchLoadID (20681), whose names
            ''' join dispatch pallets and dispatch loads.
            ''' </summary>
            PalletsAssigned = 2
            Dispatched = 3
            Cancelled = 4
        End Enum

        ''' <summary>
        ''' Priority rises as the number falls: High is 1 and Low is 3, so an ascending sort on the
        ''' value lists High first.
        ''' </summary>
        Public Enum DispatchOrderPriority
            High = 1
            Medium = 2
            Low = 3
        End Enum

        ''' <summary>
        ''' AvailableToProcess 4 and PickingComplete 5 are numbered after Complete 2 and Cancelled
        ''' 3, so a range such as status &lt;= Complete does not cover them. The composites are -2
        ''' and -1.
        ''' </summary>
        Public Enum DispatchOrderStatus
            CompositeIsNotCancelled = -2
            CompositeIsAllOpen = -1
            Open = 1
            Complete = 2
            Cancelled = 3
            AvailableToProcess = 4
            PickingComplete = 5
        End Enum

        ''' <summary>
        ''' Single is a reserved type keyword in VB, so the declaration needs brackets.
        ''' DispatchOrderType.Single works without them after the dot, and ToString gives "Single".
        ''' </summary>
        Public Enum DispatchOrderType
            [Single] = 1
            Repeat = 2
        End Enum

        ''' <summary>
        ''' FileType and FileSubType share both name and number only for 1 to 3 and 5 to 9. At 4,
        ''' FileType has SalesOrderLineFile where FileSubType has CheckInPhoto, and at 10 it has
        ''' StocktakeAssetFile against StocktakeAssetPhoto. ClientInvoiceQueryFile is 12 here and 15
        ''' in FileSubType, where 12 is ClientInvoiceBreakdown. A sub-type number therefore cannot
        ''' stand in for a type number, nor the reverse.
        ''' </summary>
        Public Enum FileType
            AssetServiceFile = 1
            ReportFile = 2
            CertificateFile = 3
            SalesOrderLineFile = 4
            TemplateFile = 5
            DispatchOrderFile = 6
            SalesOrderFile = 7
            ServiceContractFile = 8
            RepatAssetAction = 9
            StocktakeAssetFile = 10
            ClientInvoiceFile = 11
            ClientInvoiceQueryFile = 12
        End Enum

        Public Enum FileSubType
            AssetServiceFile = 1
            ReportFile = 2
            CertificateFile = 3
            CheckInPhoto = 4
            TemplateFile = 5
            DispatchOrderFile = 6
            SalesOrderFile = 7
            ServiceContractFile = 8
            RepatAssetAction = 9
            StocktakeAssetPhoto = 10
            ''' <summary>
            ''' At 11 the two enums agree on number but not name: FileType.ClientInvoiceFile against
            ''' ClientInvoice here. Text built from ToString therefore differs for the same number.
            ''' </summary>
            ClientInvoice = 11
            ClientInvoiceBreakdown = 12
            ''' <summary>
            ''' FileType stops at 12, so ClientInvoiceApproval 13, ClientInvoiceDocument 14,
            ''' ClientInvoiceQueryFile 15 and ClientInvoiceStatement 16 name nothing when cast to
            ''' FileType.
            ''' </summary>
            ClientInvoiceApproval = 13
            ClientInvoiceDocument = 14
            ClientInvoiceQueryFile = 15
            ClientInvoiceStatement = 16
        End Enum

        ''' <summary>
        ''' RepatAssetDecision also has three members, numbered 1 to 3, but the two enums share no
        ''' name: OwnedByConsignmentClient, Repatriation and ForeignAssetConfirmed here, against
        ''' DispatchRequired, DestructionApproved and Transfer there. DBProcData gives them
        ''' neighbouring lookups, usp_GetForeignAssetDecision 20403 and usp_GetRepatAssetDecision
        ''' 20404.
        ''' </summary>
        Public Enum ForeignAssetDecision
            OwnedByConsignmentClient = 1
            Repatriation = 2
            ForeignAssetConfirmed = 3
        End Enum

        ''' <summary>
        ''' ApprovedForDestruction is 8 here and 9 in RepatAssetStatus, and ApprovedForDispatch is 9
        ''' here and 10 there. The same number means different states in the two enums: 9 is
        ''' ApprovedForDispatch here but ApprovedForDestruction in RepatAssetStatus.
        ''' </summary>
        Public Enum ForeignAssetStatus
            ''' <summary>
            ''' Consignment states take 1 to 4 and Originator states 5 to 7. Adding 4 maps
            ''' ConsignmentEmailNotSent 1 to OriginatorEmailNotSent 5 and ConsignmentEmailSent 2 to
            ''' OriginatorEmailSent 6. The rule stops there, since Consignment 3 and 4 are
            ''' in-progress states and Originator 7 is an expiry.
            ''' </summary>
            ConsignmentEmailNotSent = 1
            ConsignmentEmailSent = 2
            ConsignmentImportInProgress = 3
            ConsignmentDecisionInProgress = 4
            OriginatorEmailNotSent = 5
            OriginatorEmailSent = 6
            OriginatorNotificationExpired = 7
            ApprovedForDestruction = 8
            ApprovedForDispatch = 9
        End Enum

        ''' <summary>
        ''' Critical is 1 and NonCritical is 2, while AssetServiceItemStatus numbers its
        ''' NonCriticalFail 5. A failure type is not an item status by number.
        ''' </summary>
        Public Enum FailureType
            Critical = 1
            NonCritical = 2
        End Enum

        ''' <summary>
        ''' Internal 1 and ThirdParty 3 have the same numbers as in DBUserRoleType, but
        ''' WorkflowType.Internal is 4, so a shared name does not settle the number. DBProcData has
        ''' usp_GetHaulierType (20455).
        ''' </summary>
        Public Enum HaulierType
            Internal = 1
            SubContract = 2
            ThirdParty = 3
        End Enum

        ''' <summary>
        ''' HazardousBattery (2) is the only group whose word also appears in InvoiceLineType names,
        ''' at 49 to 51, 65 and 66. HazardousMercury and HazardousOther have no invoice line names
        ''' of their own.
        ''' </summary>
        Public Enum HazardGroup
            NonHazardous = 1
            HazardousBattery = 2
            HazardousMercury = 3
            HazardousOther = 4
        End Enum

        ''' <summary>
        ''' DBProcData has usp_GetLoadType at 20454, next to usp_GetHaulierType at 20455, and
        ''' usp_GetHaulier_ByDispatchLoadTypeID (20616) and usp_GetHaulier_BySalesOrderLoadTypeID
        ''' (20617) carry the LoadType word in their names.
        ''' </summary>
        Public Enum LoadType
            Delivery = 1
            Collection = 2
        End Enum

        ''' <summary>
        ''' Monthly is 2 here, while InvoicePriceBasis.PerMonth is 3. InvoiceLineType writes the
        ''' period into member names (PerWeek at 46 and 47, PerMonth at 63 and 64), so a frequency
        ''' reaches those only by name.
        ''' </summary>
        Public Enum InvoiceFrequency
            Weekly = 1
            Monthly = 2
        End Enum

        ''' <summary>
        ''' Each name here also ends a usp_GetClientInvoiceLine_ member of DBProcData: AssetActivity
        ''' 22264, AssetStorage 22265, CostPlusTransport 22266, MonthlyFee 22268, PalletStorage
        ''' 22269 and TonneDestroyed 22435. The format numbers 1 to 6 follow a different order from
        ''' those.
        ''' </summary>
        Public Enum InvoiceLineFormat
            AssetActivity = 1
            MonthlyFee = 2
            TonneDestroyed = 3
            CostPlusTransport = 4
            AssetStorage = 5
            PalletStorage = 6
        End Enum

        ''' <summary>
        ''' Values run 1 to 66 with no gap, but related lines are not adjacent. Packing and
        ''' PackingRepair are 21 and 22, but PackingRepairMajor is 57. Per-week storage is 46 and 47
        ''' and per-month storage 63 and 64, with the hazardous-battery variants at 49 to 51, 65 and
        ''' 66. Selecting a family by a number range misses members.
        ''' </summary>
        Public Enum InvoiceLineType
            ''' <summary>
            ''' The families have different sizes. Visual takes 1 to 3 (inspection, repair, major
            ''' repair), Functional 4 to 11, LoadSoundness 12 to 14 and Cleaning 15 to 18.
            ''' OperativeProcessingStatus uses a fixed block of four per test, so no arithmetic
            ''' carries a number from one enum to the other.
            ''' </summary>
            VisualInspection = 1
            VisualRepair = 2
            VisualRepairMajor = 3
            FunctionalProcessing = 4
            FunctionalProcessingReset = 5
            FunctionalProcessingSoftwareUpdate = 6
            FunctionalProcessingFirmwareUpgrade = 7
            FunctionalProcessingSIMRecovery = 8
            FunctionalProcessingSIMReplacement = 9
            FunctionalRepair = 10
            FunctionalRepairMajor = 11
            LoadSoundnessTesting = 12
            LoadSoundnessRepair = 13
            LoadSoundnessRepairMajor = 14
            Cleaning = 15
            CleaningPainting = 16
            CleaningRepair = 17
            CleaningRepairMajor = 18
            PaintRepairBoss = 19
            PaintRepairCannister = 20
            Packing = 21
            PackingRepair = 22
            CannibalisationDuringProcessing = 23
            PalletisationAtProcessing = 24
            DestructionPerAsset = 25
            ''' <summary>
            ''' SIMRecoveryAtDestruction is 26, far from FunctionalProcessingSIMRecovery at 8, so
            ''' the two SIM recovery lines cannot be found together by range.
            ''' </summary>
            SIMRecoveryAtDestruction = 26
            DestructionPerKG = 27
            ISTMaintenanceOfCalibrationEquipment = 28
            ISTEnvironmentControlledTestArea = 29
            ResortAndPalletisationForDispatch = 30
            ResortAndPalletisationForStocktake = 31
            ResortAndPalletisationForAudit = 32
            ReverseRepairAtCheckIn = 33
            WarrantyFailureReturnsProcessing = 34
            QuarantineReturnsProcessing = 35
            ForeignAssetProcessing = 36
            RepatriationProcessing = 37
            AssetCheckIn = 38
            DataManagementAndReportingPerAsset = 39
            CapsReplaced = 40
            AssetCheckInPhotoTaken = 41
            PalletisationAtScanAndSort = 42
            Transferred = 43
            DataManagementAndReportingPerMonth = 44
            MonthlyFees = 45
            StoragePerAssetPerWeek = 46
            StoragePerPalletPerWeek = 47
            RHDPerPallet = 48
            StoragePerAssetPerWeekHazardousBatteryAndDestructionApproved = 49
            StoragePerPalletPerWeekHazardousBatteryAndDestructionApproved = 50
            RHDPerPalletHazardousBatteryAndDestructionApproved = 51
            ''' <summary>
            ''' Transport lines take 52 to 55. The PerAsset pair (52, 53) and the CostPlusBasis pair
            ''' (54, 55) carry in their names the words of InvoicePriceBasis.PerAsset 1 and CostPlus
            ''' 2, but the enum stores no basis, so that link is by name only.
            ''' </summary>
            TransportInboundPerAsset = 52
            TransportOutboundPerAsset = 53
            TransportInboundCostPlusBasis = 54
            TransportOutboundCostPlusBasis = 55
            ISTCalibrationOfMeter = 56
            PackingRepairMajor = 57
            CleanedAtCheckIn = 58
            NonSeparationRepairAtCheckIn = 59
            ResortAndPalletisationForDispatchPalletReSort = 60
            ''' <summary>
            ''' MonthlyCredit 61 and MonthlyInsurancePremium 62 are apart from MonthlyFees 45.
            ''' MonthlyFees is plural, while InvoiceLineFormat has MonthlyFee, so an exact name
            ''' match between the two fails.
            ''' </summary>
            MonthlyCredit = 61
            MonthlyInsurancePremium = 62
            StoragePerAssetPerMonth = 63
            StoragePerPalletPerMonth = 64
            ''' <summary>
            ''' The order of Asset and Pallet flips here. Per-week storage puts Asset before Pallet
            ''' (46, 47 and 49, 50), and so does per-month storage (63, 64), but the hazardous
            ''' per-month pair puts Pallet at 65 and Asset at 66.
            ''' </summary>
            StoragePerPalletPerMonthHazardousBatteryAndDestructionApproved = 65
            StoragePerAssetPerMonthHazardousBatteryAndDestructionApproved = 66
        End Enum

        ''' <summary>
        ''' PerAsset, PerMonth and CostPlus occur inside InvoiceLineType names, but no
        ''' InvoiceLineType name contains PerItem, so PerItem (4) has no line type that a name
        ''' search could find.
        ''' </summary>
        Public Enum InvoicePriceBasis
            PerAsset = 1
            CostPlus = 2
            PerMonth = 3
            PerItem = 4
        End Enum

        ''' <summary>
        ''' Committed is the only state after Pending. DBProcData has usp_GetImportStatus (20434),
        ''' and its many names ending in _Commit (20335 to 20339, for instance) carry the word of
        ''' Committed.
        ''' </summary>
        Public Enum ImportStatus
            Pending = 1
            Committed = 2
        End Enum

        ''' <summary>
        ''' Debit 5 and Credit 6 end the list. DBProcData has usp_SaveClientInvoiceDebitLine (22171)
        ''' and usp_SaveClientInvoiceCreditLine (22170), and InvoiceLineType.MonthlyCredit is 61, so
        ''' credit appears in several enums under different numbers.
        ''' </summary>
        Public Enum InvoiceType
            ScanAndSort = 1
            Processing = 2
            Transport = 3
            Storage = 4
            Debit = 5
            Credit = 6
        End Enum

        ''' <summary>
        ''' Values run 1 to 9 with no gap. Names mix upper case with underscores and mixed case, and
        ''' ToString returns each exactly as written, TORVILIO_R for 1 for instance, so text
        ''' comparisons need that exact form. DBProcData has usp_GetLocation (16142).
        ''' </summary>
        Public Enum Location
            TORVILIO_R = 1
            TORVILIO_T = 2
            TORVILIO_S = 3
            DORVORO = 4
            TORVILIO_A = 5
            TORVILIO_G = 6
            TORVILIO_B = 7
            Coventry = 8
            TorvoVo = 9
        End Enum

        ''' <summary>
        ''' 8 has no member, so Created is 9. ReSorted 6 sits between TransferredIn 5 and
        ''' TransferredOut 7. Dispatched is 3 here and 7 in AssetStatus.
        ''' </summary>
        Public Enum MovementType
            CheckedIn = 1
            Moved = 2
            Dispatched = 3
            Destroyed = 4
            ''' <summary>
            ''' TransferredIn 5 and TransferredOut 7 are split by ReSorted 6, so a range from 5 to 7
            ''' also includes ReSorted.
            ''' </summary>
            TransferredIn = 5
            ReSorted = 6
            TransferredOut = 7
            Created = 9
            ''' <summary>
            ''' DeActivated 10 and ReActivated 11 keep a capital A inside the word, and ToString
            ''' returns that spelling, so a case-sensitive comparison with Deactivated fails.
            ''' </summary>
            DeActivated = 10
            ReActivated = 11
            Uncaged = 12
            ''' <summary>
            ''' CheckInMovedFromConveyor 13 is the highest. Its words reappear in DBProcData as
            ''' usp_GetMovement_CheckInMovedFromConveyorList (22065) and
            ''' usp_GetMovement_CheckInMovedFromConveyorWebList (22090).
            ''' </summary>
            CheckInMovedFromConveyor = 13
        End Enum

        ''' <summary>
        ''' Values start at 100 and run to 112 without gaps, so 0 or any small integer cast here has
        ''' no name.
        ''' </summary>
        Public Enum NominalCode
            SalesAccrual = 100
            SalesBatteryCollection = 101
            ''' <summary>
            ''' SalesCarboard is spelled this way in the enum, and ToString returns "SalesCarboard",
            ''' so text built from or compared with this value must use that spelling.
            ''' </summary>
            SalesCarboard = 102
            SalesMiscellaneous = 103
            SalesMetal = 104
            SalesPlastic = 105
            SalesTransport = 106
            ''' <summary>
            ''' Storage is 107 here, 4 in InvoiceType and 5 in ServiceType, so Storage values cannot
            ''' pass from one of these types to another by cast.
            ''' </summary>
            Storage = 107
            Reporting = 108
            MeterDisposalCharges = 109
            MeterSortingScanning = 110
            CostRecharge = 111
            MiscellaneousIncome = 112
        End Enum

        ''' <summary>
        ''' Results for values 4 to 23 come in blocks of four in a fixed order: PassedWithoutRepair,
        ''' PassedWithRepair, NonCriticalFailure, CriticalFailure. So (value - 4) Mod 4 gives the
        ''' result (0 to 3), and (value - 4) \ 4 gives the block: 0 Visual, 1 Functional, 2
        ''' LoadSoundness, 3 Cleaning, 4 Packing. FunctionalTestCriticalFailure = 11 gives result 3
        ''' in block 1. The block order is not ServiceItemType order: Packing is block 4 here, but
        ''' ServiceItemType.Packing is 3. Members 1 to 3 and 24 to 27 fall outside the blocks, and a
        ''' member inserted inside 4 to 23 would break the pattern.
        ''' </summary>
        Public Enum OperativeProcessingStatus
            ''' <summary>
            ''' The member is spelled AssetCheckedInExpectedorAdditionalAssets, with a lower-case
            ''' "or", and ToString keeps that casing.
            ''' </summary>
            AssetCheckedInExpectedorAdditionalAssets = 1
            AssetCheckedInForeignAssets = 2
            AssetCheckedInCapsApplied = 3
            VisualTestPassedWithoutRepair = 4
            VisualTestPassedWithRepair = 5
            VisualTestNonCriticalFailure = 6
            VisualTestCriticalFailure = 7
            FunctionalTestPassedWithoutRepair = 8
            FunctionalTestPassedWithRepair = 9
            FunctionalTestNonCriticalFailure = 10
            FunctionalTestCriticalFailure = 11
            LoadSoundnessTestPassedWithoutRepair = 12
            LoadSoundnessTestPassedWithRepair = 13
            LoadSoundnessTestNonCriticalFailure = 14
            LoadSoundnessTestCriticalFailure = 15
            CleaningPassedWithoutRepair = 16
            CleaningPassedWithRepair = 17
            CleaningNonCriticalFailure = 18
            CleaningCriticalFailure = 19
            PackingPassedWithoutRepair = 20
            PackingPassedWithRepair = 21
            PackingNonCriticalFailure = 22
            PackingCriticalFailure = 23
            ''' <summary>
            ''' Destroyed is 24 here, 6 in AssetStatus and 4 in MovementType, and it lies outside
            ''' the blocks of four, so the Mod 4 rule in the summary does not apply to it.
            ''' </summary>
            Destroyed = 24
            StocktakeAsset = 25
            ''' <summary>
            ''' CheckInPhoto is 26 here and 4 in FileSubType, so a processing status cannot stand in
            ''' for a file sub-type.
            ''' </summary>
            CheckInPhoto = 26
            DispatchOrderPick = 27
        End Enum

        ''' <summary>
        ''' Outbound is 1 and Aborted 5 for items, while in PickListStatus Outbound is 2 and Aborted
        ''' 6. Missing is 4 here and 5 in AssetStatus.
        ''' </summary>
        Public Enum PickListItemStatus
            Outbound = 1
            Received = 2
            Unexpected = 3
            Missing = 4
            Aborted = 5
        End Enum

        ''' <summary>
        ''' PickListItemStatus has no Cancelled. Its 5 is Aborted, while 5 here is Cancelled.
        ''' Inbound 3 has no item state of that name; items use Received 2.
        ''' </summary>
        Public Enum PickListStatus
            AllInProgress = -1
            Open = 1
            Outbound = 2
            Inbound = 3
            Complete = 4
            Cancelled = 5
            Aborted = 6
        End Enum

        ''' <summary>
        ''' 7 and 8 have no member. RemoteServer lists individual servers, and shared words carry
        ''' different numbers there: SecurityWebService is 4 here and 3 in RemoteServer, and WebSite
        ''' is 5 here and 4 there. Only WebService is 6 in both, so a RemoteServer value cannot be
        ''' cast to obtain its type.
        ''' </summary>
        Public Enum RemoteServerType
            FTP = 1
            Blob = 2
            Email = 3
            SecurityWebService = 4
            WebSite = 5
            WebService = 6
            ''' <summary>
            ''' SFTP is 9 after a gap at 7 and 8. RemoteServer has two servers whose names end in
            ''' SFTP, ConveyorSFTP 11 and InvoiceReportsSFTP 12, neither numbered 9.
            ''' </summary>
            SFTP = 9
        End Enum

        ''' <summary>
        ''' 2, 7 and 8 have no member. MainEmail is 1 here, while Email is 3 in RemoteServerType.
        ''' </summary>
        Public Enum RemoteServer
            MainEmail = 1
            SecurityWebService = 3
            WebSite = 4
            ''' <summary>
            ''' BlobStorage is 5 here, while RemoteServerType calls the type Blob and gives it 2.
            ''' The email servers here are MainEmail 1, ForeignAssetEmail 9, RepatAssetEmail 10 and
            ''' ClientInvoiceEmail 13, none of them 3, the number of RemoteServerType.Email.
            ''' </summary>
            BlobStorage = 5
            WebService = 6
            ForeignAssetEmail = 9
            RepatAssetEmail = 10
            ConveyorSFTP = 11
            InvoiceReportsSFTP = 12
            ClientInvoiceEmail = 13
        End Enum

        ''' <summary>
        ''' SuggestedOwner states 1 to 3 and AllOwner states 4 to 6 follow the same order: email not
        ''' sent, email sent, notification expired. Adding 3 maps one to the other; for example,
        ''' SuggestedOwnerEmailSent 2 + 3 = AllOwnerEmailSent 5.
        ''' </summary>
        Public Enum RepatAssetStatus
            SuggestedOwnerEmailNotSent = 1
            SuggestedOwnerEmailSent = 2
            SuggestedOwnerNotificationExpired = 3
            AllOwnerEmailNotSent = 4
            AllOwnerEmailSent = 5
            AllOwnerNotificationExpired = 6
            OwnerDecisionInProgress = 7
            OwnerImportInProgress = 8
            ApprovedForDestruction = 9
            ApprovedForDispatch = 10
            DispatchRequired = 11
        End Enum

        ''' <summary>
        ''' DispatchRequired is 1 here and 11 in RepatAssetStatus. DestructionApproved is 2 here and
        ''' 18 in AssetStatus.
        ''' </summary>
        Public Enum RepatAssetDecision
            DispatchRequired = 1
            DestructionApproved = 2
            ''' <summary>
            ''' Transfer is 3 here, while SalesOrderType.RepatriationTransfer is 4, so a decision
            ''' value is not a sales order type by cast.
            ''' </summary>
            Transfer = 3
        End Enum

        ''' <summary>
        ''' DBProcData has usp_GetReportFile_Pending (18418), whose name carries the word of Pending
        ''' 1. NoData 3 is a separate outcome from Available 2.
        ''' </summary>
        Public Enum ReportStatus
            Pending = 1
            Available = 2
            NoData = 3
        End Enum

        ''' <summary>
        ''' The SalesOrderLine_ names take 1 to 10 and AssetStorage names take 11 and 12. The
        ''' underscore stays in ToString. DBProcData has usp_GetAssetStorage_ReportList (17700) and
        ''' usp_GetAssetStorage_Summary_ReportList (17701), whose names match AssetStorage and
        ''' AssetStorage_Summary.
        ''' </summary>
        Public Enum ReportType
            SalesOrderLine_CheckInPhotoBreakdown = 1
            SalesOrderLine_ProcessingSummary = 2
            SalesOrderLine_CheckedInBreakdown = 3
            SalesOrderLine_ProcessingBreakdown = 4
            SalesOrderLine_DestructionBreakdown = 5
            SalesOrderLine_AssetSummary = 6
            SalesOrderLine_AssetBreakdown = 7
            SalesOrderLine_StockCageReSortBreakdown = 8
            SalesOrderLine_AbbreviatedSummary = 9
            SalesOrderLine_AbbreviatedBreakdown = 10
            AssetStorage = 11
            AssetStorage_Summary = 12
        End Enum

        ''' <summary>
        ''' Only 3 has a name; 1 and 2 cast to ReturnReason have none.
        ''' </summary>
        Public Enum ReturnReason
            Unknown = 3
        End Enum

        ''' <summary>
        ''' FullyInvoiced is 3 here and 12 in SalesOrderStatus.
        ''' </summary>
        Public Enum SalesOrderLineInvoiceStatus
            NotInvoiced = 1
            PartiallyInvoiced = 2
            FullyInvoiced = 3
        End Enum

        ''' <summary>
        ''' Members 1 to 9 all end in Changed. From 10 each action is followed directly by its undo:
        ''' RepatAssetActionImport 10 and UndoRepatAssetActionImport 11, then DispatchApproval 12
        ''' and UndoDispatchApproval 13. Adding 1 gives the undo of either action.
        ''' </summary>
        Public Enum SalesOrderLineChangeLogType
            AssetSerialNoChanged = 1
            AssetTypeChanged = 2
            AssetModelChanged = 3
            ManufacturerChanged = 4
            ManufactureYearChanged = 5
            BadgeClientChanged = 6
            LabelClientChanged = 7
            ModuleSerialNoChanged = 8
            ManufacturerSerialNoChanged = 9
            RepatAssetActionImport = 10
            UndoRepatAssetActionImport = 11
            DispatchApproval = 12
            UndoDispatchApproval = 13
        End Enum

        ''' <summary>
        ''' CompositeAllOpen is -1. Scheduled is 2 here, 11 in SalesOrderStatus and, as
        ''' OrderScheduled, 28 in AssetStatus. Cancelled is 6 here and 7 in SalesOrderStatus.
        ''' </summary>
        Public Enum SalesOrderLoadStatus
            CompositeAllOpen = -1
            Open = 1
            Scheduled = 2
            DeliveredPartial = 3
            Delivered = 4
            Complete = 5
            Cancelled = 6
        End Enum

        ''' <summary>
        ''' The three composites are -3 to -1. The numbers are not in the order the names suggest.
        ''' CheckInPending is 5 and CheckInPartial 8, both above CheckInComplete 4, and Scheduled is
        ''' 11, above Delivered 3. A test such as status &gt;= CheckInComplete therefore also admits
        ''' CheckInPending, CheckInPartial and Scheduled. FullyInvoiced is 12 here and 3 in
        ''' SalesOrderLineInvoiceStatus, and Scheduled is 2 in SalesOrderLoadStatus.
        ''' </summary>
        Public Enum SalesOrderStatus
            CompositeIsAllCheckIn = -3
            CompositeIsAllOutstanding = -2
            CompositeIsAllCurrent = -1
            Open = 1
            Confirmed = 2
            Delivered = 3
            CheckInComplete = 4
            CheckInPending = 5
            Processed = 6
            Cancelled = 7
            CheckInPartial = 8
            OrderComplete = 9
            Transferred = 10
            Scheduled = 11
            FullyInvoiced = 12
        End Enum

        ''' <summary>
        ''' Incoming 1 is the only name without Transfer. QuarantineTransferAdd 5 and
        ''' QuarantineTransferRemove 6 form a pair. InvalidServiceContractTransfer 7 is four above
        ''' ServiceContractTransfer 3, so a range from 3 to 7 also takes in the repatriation and
        ''' quarantine types.
        ''' </summary>
        Public Enum SalesOrderType
            Incoming = 1
            ForeignAssetTransfer = 2
            ServiceContractTransfer = 3
            RepatriationTransfer = 4
            QuarantineTransferAdd = 5
            QuarantineTransferRemove = 6
            InvalidServiceContractTransfer = 7
        End Enum

        ''' <summary>
        ''' Confirmed 2 has a process procedure in DBProcData, usp_ProcessServiceContract_Confirm
        ''' (16441). Inactive 3 is 3 here but 12 in DBUserStatus.
        ''' </summary>
        Public Enum ServiceContractStatus
            Pending = 1
            Confirmed = 2
            Inactive = 3
        End Enum

        ''' <summary>
        ''' Mapping to OperativeProcessingStatus blocks goes by name: VisualTest 1 to block 0,
        ''' FunctionalTest 2 to block 1, LoadTest 4 to block 2, CleaningCheck 5 to block 3 and
        ''' Packing 3 to block 4. For example, LoadTest leads to
        ''' LoadSoundnessTestPassedWithoutRepair 12, the first member of block 2.
        ''' </summary>
        Public Enum ServiceItemType
            VisualTest = 1
            FunctionalTest = 2
            Packing = 3
            LoadTest = 4
            CleaningCheck = 5
        End Enum

        ''' <summary>
        ''' The composites are -3 to -1, and 6 has no member. CriticalFail is 4 here, while
        ''' FailureType.Critical is 1 and YNAnswer.FailCritical is 3.
        ''' </summary>
        Public Enum AssetServiceItemStatus
            CompositeAllPassesInclPassAfterRepair = -3
            CompositeAllFailuresInclPassAfterRepair = -2
            CompositeAllFailures = -1
            Pass = 1
            PassAfterRepair = 2
            ''' <summary>
            ''' Names ending Req are 3, 7, 8, 9 and 10, so they form no range. CriticalFailRepairReq
            ''' 3 sits below CriticalFail 4, and a test for any Req value has to name all five.
            ''' </summary>
            CriticalFailRepairReq = 3
            CriticalFail = 4
            NonCriticalFail = 5
            FailRepairReq = 7 'Requires a failure category, may not require report value
            ReportValueReq = 8 'May or may not require a failure category
            SIMIMEINoReq = 9
            ''' <summary>
            ''' CannibalisePartsReq is 10 here, while InvoiceLineType spells its line
            ''' CannibalisationDuringProcessing and gives it 23, so neither name nor number links
            ''' the two.
            ''' </summary>
            CannibalisePartsReq = 10
        End Enum

        ''' <summary>
        ''' None is -1, not 0, so an unassigned ServiceType (0) does not equal None.
        ''' </summary>
        Public Enum ServiceType
            None = -1
            ''' <summary>
            ''' Repatriation is 2 here and also 2 in ForeignAssetDecision, but the types are
            ''' distinct, and an equal integer says nothing across them. DBProcData has
            ''' usp_GetServiceType (16144) and usp_GetServiceType_All (18419).
            ''' </summary>
            Disposal = 1
            Repatriation = 2
            TriageRefurbishment = 3
            Quarantine = 4
            Storage = 5
            Forwarding = 6
        End Enum

        ''' <summary>
        ''' The digit in SMETS1 and SMETS2 equals the value, but NonSMETS is 3, so a group number
        ''' cannot be read off a name's digit for every member.
        ''' </summary>
        Public Enum SmartMeterGroup
            SMETS1 = 1
            SMETS2 = 2
            NonSMETS = 3
        End Enum

        ''' <summary>
        ''' CompositeAllInUse is -1. CheckInPending 1 and CheckInPartial 2 are 5 and 8 in
        ''' SalesOrderStatus. Dispatched 8 and OnLoad 9 are 4 and 3 in DispatchApprovedStatus.
        ''' </summary>
        Public Enum StockLocationStatus
            CompositeAllInUse = -1
            CheckInPending = 1
            CheckInPartial = 2
            Complete = 3
            Empty = 4
            InUse = 5
            NotActive = 6
            Closed = 7
            Dispatched = 8
            OnLoad = 9
            ''' <summary>
            ''' OnCurrentDispatchOrder 10 and OnAnotherDispatchOrder 11 are adjacent, and both sit
            ''' above Dispatched 8 and OnLoad 9. A test such as status &gt;= Dispatched therefore
            ''' takes in all four.
            ''' </summary>
            OnCurrentDispatchOrder = 10
            OnAnotherDispatchOrder = 11
        End Enum

        ''' <summary>
        ''' Layer counts a stock cage is given by default (SalesOrderLine_CheckIn: a gas regulator with
        ''' no suggested stock cage starts with one layer). The value is the number of layers.
        ''' </summary>
        Public Enum StockLayer
            Layers1 = 1
        End Enum

        ''' <summary>
        ''' StockLocation 1 matches StocktakeType.StockLocation 1, but HandlingUnit is 7 here and 6
        ''' there. StockLayer 4 here is a member, not the separate StockLayer enum, whose only value
        ''' is Layers1 = 1.
        ''' </summary>
        Public Enum StockLocationType
            StockLocation = 1
            DeliveryPallet = 2
            StockCage = 3
            StockLayer = 4
            DeliveryArea = 5
            Conveyor = 6
            HandlingUnit = 7
            DispatchPallet = 8
            DispatchLayer = 9
        End Enum

        ''' <summary>
        ''' Values run 1 to 19 with no gap. Names starting Expected are 1, 7, 9, 15 and 17; names
        ''' starting Missing are 3, 10, 11, 16 and 18; names starting Pending are 6, 8, 12, 13 and
        ''' 19; names starting Unexpected are 2 and 14. A test against Expected, Missing or Pending
        ''' alone matches only the first of each set. Missing is 3 here, 5 in AssetStatus and 4 in
        ''' PickListItemStatus.
        ''' </summary>
        Public Enum StocktakeItemStatus
            Expected = 1
            Unexpected = 2
            Missing = 3
            Unrecognised = 4
            Duplicate = 5
            Pending = 6
            ExpectedInDifferentHU = 7
            PendingInUnexpectedHU = 8
            ExpectedInUnexpectedHU = 9
            MissingFromUnexpectedHU = 10
            MissingInMissingHU = 11
            PendingInPendingHU = 12
            PendingInAssetAudit = 13
            UnexpectedInAssetAudit = 14
            ExpectedInAssetAudit = 15
            MissingInAssetAudit = 16
            ExpectedInvalidAsset = 17
            MissingInvalidAsset = 18
            PendingInvalidAsset = 19
        End Enum

        ''' <summary>
        ''' Open 1, Complete 2 and Cancelled 3 match DispatchOrderStatus exactly by name and number.
        ''' PickListStatus puts its Complete at 4 and Cancelled at 5.
        ''' </summary>
        Public Enum StocktakeStatus
            Open = 1
            Complete = 2
            Cancelled = 3
        End Enum

        ''' <summary>
        ''' StockCageAssetWithResort and StockCageAssetWithoutResort write Resort with a small s,
        ''' while DispatchPalletAssetsWithReSort writes ReSort. ToString returns each spelling, so a
        ''' case-sensitive text search for Resort misses 5.
        ''' </summary>
        Public Enum StocktakeType
            StockLocation = 1
            StockCageAssetWithResort = 2
            StockCageAssetWithoutResort = 3
            AssetAudit = 4
            DispatchPalletAssetsWithReSort = 5
            HandlingUnit = 6
        End Enum

        ''' <summary>
        ''' TrafficLight is the one enum in this module with a member at 0, so a TrafficLight that
        ''' is never assigned already equals None, and Enum.IsDefined returns True for it. The
        ''' colours run 1 to 31 with no gap and in no colour order: Green 1, Amber 2, Red 3, then
        ''' Blue 4.
        ''' </summary>
        Public Enum TrafficLight
            ''' <summary>No traffic light: TrafficLightHelper finds no row and falls back to its neutral colours.</summary>
            None = 0
            Green = 1
            Amber = 2
            Red = 3
            Blue = 4
            Yellow = 5
            White = 6
            Grey = 7
            DarkGrey = 8
            Purple = 9
            Brown = 10
            Black = 11
            GreyedOut = 12
            Cyan = 13
            LightPurple = 14
            DarkBlue = 15
            Teal = 16
            DarkGreen = 17
            Magenta = 18
            Salmon = 19
            Pink = 20
            Orange = 21
            RoyalBlue = 22
            DarkBrown = 23
            LightGreen = 24
            DarkPurple = 25
            PaleBlue = 26
            Turquoise = 27
            LightCyan = 28
            LightTurquoise = 29
            LightBrown = 30
            LightBlue = 31
        End Enum

        ''' <summary>
        ''' Email is the same number here as in ApprovalMethod, 1. DBProcData has
        ''' usp_Permissions_GetTwoFactorType (21771), and DBUserStatus has TwoFactorEmailPending at
        ''' 4.
        ''' </summary>
        Public Enum TwoFactorType
            Email = 1
            AuthenticatorApp = 2
        End Enum

        ''' <summary>
        ''' RepatAsset 2 and ForeignAsset 3 are 20 and 27 in AssetStatus, and DispatchPallet 5 is 8
        ''' in StockLocationType. A workflow type is never one of those values by cast.
        ''' </summary>
        Public Enum WorkflowType
            ConsignmentAsset = 1
            RepatAsset = 2
            ForeignAsset = 3
            Internal = 4
            DispatchPallet = 5
        End Enum

        ''' <summary>
        ''' Standard (1) is the only member. DBUserRoleType also has a Standard, declared equal to
        ''' its Internal; the two are unrelated types.
        ''' </summary>
        Public Enum VATType
            Standard = 1
        End Enum

        ''' <summary>
        ''' Pass, Fail and FailCritical take 1 to 3 and Yes and No take 4 and 5 in one numbering, so
        ''' a stored 4 can never be read as a pass result. DBProcData has usp_GetYNAnswer_PassFail
        ''' and usp_GetYNAnswer_YesNo, whose names match these two halves.
        ''' </summary>
        Public Enum YNAnswer
            Pass = 1
            Fail = 2
            FailCritical = 3
            ''' <summary>
            ''' AssetServiceItemStatus.Pass is also 1, but its PassAfterRepair 2 is the number of
            ''' Fail here, so values cannot be cast between the two enums. DBProcData has
            ''' usp_ProcessAssetInstance_UpdateReverseRepairYNAnswerID (21949), whose name carries a
            ''' YNAnswer id.
            ''' </summary>
            Yes = 4
            No = 5
        End Enum

        '========================================================
        'SECURITY-ENUMS
        '========================================================
        Public Enum DBAppInstance
            ''' <summary>
            ''' In DBScheduleJob, the client invoice refresh jobs with suffixes drgserverGALROREN,
            ''' DRGTEST, DRGQA and drgtestserverDRGTEST sit under a GALROREN heading. Those with
            ''' drgthnserverDRGTHN, DRGTHNTEST and DRGTHNQA sit under a TELTANIA heading. All
            ''' DBDatabase names still start with GALROREN_, including the DRGTHN databases 217 to
            ''' 224.
            ''' </summary>
            GALROREN = 1
            ''' <summary>
            ''' TELTANIA, THN and Secondary all hold 2. Enum.ToString and Enum.GetName return one
            ''' name for a value, and .NET does not promise which of several, so text produced from
            ''' 2 may read THN or Secondary. Compare and store the number, not the name;
            ''' Enum.GetNames still lists all three.
            ''' </summary>
            TELTANIA = 2
            ''' <summary>
            ''' The DRGTHN instance is the one under the TELTANIA heading, so THN names the same
            ''' value.
            ''' </summary>
            THN = TELTANIA
            ''' <summary>
            ''' Instances the menus hide items on (MenuManager's deny lists).
            ''' </summary>
            Demo = 3
            ''' <summary>
            ''' Live is declared equal to Production, so 4 has two names and the same ToString
            ''' caveat applies: a stored Live may print as Production.
            ''' </summary>
            Production = 4
            ''' <summary>
            ''' Screens name the second instance (TELTANIA/THN) Secondary. Prirolor and the names below
            ''' it (except Live) are client instances of their own that the screens check for.
            ''' </summary>
            Secondary = TELTANIA
            ''' <summary>
            ''' Counting each alias once, the values run 1 to 33 with no gap, so 34 is the first
            ''' unused number. THN, Secondary and Live add names but no numbers.
            ''' </summary>
            Prirolor = 5
            SynevanIC = 6
            VictorianRTO = 7
            ''' <summary>The live instance is the production one.</summary>
            Live = Production
            GALRORENWarehouse = 8
            BRIDGE = 9
            EXC = 10
            TordaLor = 11
            CA = 12
            SalesOrderTransfer = 13
            DRGUSystem = 14
            Hampshire = 15
            DorvoRo = 16
            PC = 17
            HAR = 18
            UKLive = 19
            HiddenDatabase = 20
            Consignment = 21
            TalreVia = 22
            VELDEVIK = 23
            QualaNex = 24
            SG = 25
            UK_DRMS = 26
            US_DRMS = 27
            LegacyWebApp = 28
            PortalWebApp = 29
            FURNITURE_STORAGE = 30
            Archive = 31
            Lite = 32
            ''' <summary>A client's own (custom) instance; DispatchOrderStockLocation_StockCageFull.List makes a filter read-only on it.</summary>
            Custom = 33
        End Enum

        ''' <summary>
        ''' Names join three parts with underscores, and the second and third parts, run together,
        ''' form the DBScheduleJob suffixes. For example, drgserver and GALROREN in
        ''' GALROREN_drgserver_GALROREN = 168 give FileCheckerdrgserverGALROREN. Values are not
        ''' contiguous: 159 to 164, 168 to 170, 190, and 217 to 224.
        ''' </summary>
        Public Enum DBDatabase
            GALROREN_SERVER4SQL2019_DRGDEV = 159
            GALROREN_SERVER4SQL2019_DRGTEST = 160
            GALROREN_SERVER4SQL2019_DRGQA = 161
            ''' <summary>
            ''' DRGTEST is the third part of both 160 and 162. Job names keep them apart because the
            ''' 162 jobs carry drgtestserverDRGTEST, while the DBScheduleJob headings marked
            ''' SERVER4SQL2019 hold jobs ending in DRGTEST alone.
            ''' </summary>
            GALROREN_drgtestserver_DRGTEST = 162
            ''' <summary>
            ''' No DBScheduleJob name ends in any RESTORE or LIVEBACKUP suffix, so 163, 164, 169,
            ''' 170, 219, 220, 223 and 224 have no schedule job member.
            ''' </summary>
            GALROREN_drgtestserver_DRGTESTRESTORE = 163
            GALROREN_SERVER4LIVEBACKUP1529_DRGTESTLIVEBACKUP = 164
            GALROREN_drgserver_GALROREN = 168
            GALROREN_drgserver_DRGRESTORE = 169
            GALROREN_SERVER4LIVEBACKUP1529_DRGLIVEBACKUP = 170
            GALROREN_SERVER4SQL2019_DRGPRERELEASE29072021 = 190
            GALROREN_drgthnserver_DRGTHN = 217
            GALROREN_drgthntestserver_DRGTHNTEST = 218
            GALROREN_drgthnserver_DRGTHNRESTORE = 219
            GALROREN_drgthntestserver_DRGTHNTESTRESTORE = 220
            GALROREN_SERVER4SQL2019_DRGTHNTEST = 221
            GALROREN_SERVER4SQL2019_DRGTHNQA = 222
            ''' <summary>
            ''' Here the second part is SERVER4LIVEBACKUP, while 164 and 170 use
            ''' SERVER4LIVEBACKUP1529. A match on the second part has to allow both spellings.
            ''' </summary>
            GALROREN_SERVER4LIVEBACKUP_DRGTHNLIVEBACKUP = 223
            GALROREN_SERVER4LIVEBACKUP_DRGTHNTESTLIVEBACKUP = 224
        End Enum

        ''' <summary>
        ''' Values run from 118 to 166 with gaps; 122 has no member, and the jumps to 147, 149, 151
        ''' and 161 to 166 leave wider ones. DBProcData has usp_Permissions_GetDBMenuSection
        ''' (16051).
        ''' </summary>
        Public Enum DBMenuSection
            Security = 118
            Tools = 119
            DataAdmin = 120
            Help = 121
            AssetsStockCages = 123
            WebMenu = 147
            OrdersForeignAssets = 149
            Reporting = 151
            DestructionDispatch = 161
            PDAMenu = 164
            WebAccount = 165
            Invoicing = 166
        End Enum

        'NOTE THAT SUBTYPES SHARE THE SAME NUMERICAL REFERENCE AS TYPES - i.e. They don't want to have a complicated system
        Public Enum DBOperationType
            ''' <summary>
            ''' 4 has no member. No DBOperationSubType value is below 18, so none equals one of
            ''' these four. Custom is 2 here, 27 as a subtype and 33 in DBAppInstance.
            ''' </summary>
            StoredProc = 1
            Custom = 2
            Deployment = 3
            Application = 5
        End Enum

        'NOTE THAT SUBTYPES SHARE THE SAME NUMERICAL REFERENCE AS TYPES - i.e. They don't want to have a complicated system
        Public Enum DBOperationSubType
            ''' <summary>
            ''' Values run from 18 to 58, with gaps at 20, 22 to 26, 28, 29, 32, 34, 35, 38 and 44.
            ''' </summary>
            BACPACBackup = 18
            BACPACRestore = 19
            SynchroniseAllData = 21
            Custom = 27
            BackupDatabase = 30 'NEW
            DataDeploySchedule = 31 'NEW
            ''' <summary>
            ''' Names touching backups are scattered: BACPACBackup 18, BACPACRestore 19,
            ''' BackupDatabase 30, ManageBackups 33, BackupToBlob 46, BlobToBackup 47, BAKRestore 48
            ''' and ManageBlobBackups 49. A range from 46 to 49 does not take in the first four.
            ''' </summary>
            ManageBackups = 33
            ExecuteGenericProcedure = 36
            BCPCopy = 37
            FileImport = 39
            AccessImport = 40
            ExcelImport = 41
            ErrorLogSummary = 42
            ''' <summary>
            ''' The same jobs carry other numbers in the schedule enums. FileChecker is 43 here and
            ''' 88 in DBScheduleJobDef, SecurityRefresh 45 and 596, and SQLTimeoutAlert 57 and 703.
            ''' FileRef_DeleteOrphans 52 has the definition DeleteOrphanFileRefs 595, with the words
            ''' in another order, so a lookup between these enums has to allow for both the number
            ''' and the word order.
            ''' </summary>
            FileChecker = 43
            SecurityRefresh = 45
            BackupToBlob = 46
            BlobToBackup = 47
            BAKRestore = 48
            ManageBlobBackups = 49
            SchemaDeployPreview = 50
            DataDeployPreview = 51
            FileRef_DeleteOrphans = 52
            WebsiteActionNotification = 53
            ExecProc = 54
            AzureLevelRestore = 55
            ''' <summary>
            ''' DBProcData has usp_System_ProcessConfig_AzureLevelElevatedDateTime (21956), whose
            ''' name carries the word of AzureLevelElevate 56. AzureLevelRestore 55 has no such
            ''' procedure name.
            ''' </summary>
            AzureLevelElevate = 56
            SQLTimeoutAlert = 57
            CopyAzureDatabase = 58
        End Enum

        Public Enum DBPermissionType
            ''' <summary>
            ''' DBSecurityGroup.UniversalFullAccess is 523, and DBProcData has
            ''' usp_Permissions_GetDBUserRoleSecurity_IsFullAccess (18026). FullAccess 1 is a
            ''' permission type, not a group id.
            ''' </summary>
            FullAccess = 1
            ''' <summary>
            ''' ReadOnly is a VB keyword, hence the brackets. DBPermissionType.ReadOnly needs none
            ''' after the dot, and ToString gives "ReadOnly".
            ''' </summary>
            [ReadOnly] = 2
            AccessDenied = 3
        End Enum

        ''' <summary>
        ''' Each member name is spelled as a stored procedure name, and ToString returns that
        ''' spelling, so renaming a member changes the text while the number stays the same. Values
        ''' rise strictly from the first member (16046) to the last (22593), and none repeats; the
        ''' comment lines with question marks record numbers that have no member here. VB accepts
        ''' two members with the same value without warning, and ToString on a shared value may
        ''' return either name, so a new member needs a number not yet used. With the ascending
        ''' order kept, any number above the last one cannot clash within this enum.
        ''' </summary>
        Public Enum DBProcData
            'MISCELLANEOUS-SYSTEM PROCS
            usp_Admin_ProcessDatabaseBackup = 16046
            ''' <summary>
            ''' Section headings are comments only. usp_Permissions_SaveDBUser_Options (16568) and
            ''' usp_Permissions_GetDBUser_List (17107) sit under the GALROREN heading, and
            ''' usp_Admin_ProcessDropAllFunctions (17293) sits far from the other Admin procedures.
            ''' The text after usp_ tells a procedure's group; its position and number do not.
            ''' </summary>
            usp_Admin_ProcessRefreshIndexes = 16047
            usp_Admin_ProcessRefreshViews = 16048

            'PERMISSIONS
            usp_Permissions_DeleteDBUser = 16049
            usp_Permissions_DeleteDBUserRole = 16050
            usp_Permissions_GetDBMenuSection = 16051
            usp_Permissions_GetDBSecurityGroup = 16052
            usp_Permissions_GetDBUser = 16053
            ''' <summary>
            ''' Not every gap has a marker comment. 16054, 16060 to 16063, 16065 to 16071, 16073,
            ''' 16076 and 16077 have no member and no marker.
            ''' </summary>
            usp_Permissions_GetDBUserPermission = 16055
            usp_Permissions_GetDBUserRole = 16056
            usp_Permissions_GetDBUserRoleSecurity = 16057
            usp_Permissions_GetPermissions = 16058
            usp_Permissions_GetPermissionType = 16059
            usp_Permissions_ProcessConfig_ClearSecurityRefresh = 16064
            usp_Permissions_ProcessRevokeAndGrant = 16072
            usp_Permissions_ProcessSQLRoleMember_AddAll = 16074
            usp_Permissions_ProcessSQLRoleMember_DropAll = 16075
            usp_Permissions_SaveDBUser = 16078
            usp_Permissions_SaveDBUserRole = 16079
            usp_Permissions_SaveDBUserRoleSecurity = 16080

            'USP_SYSTEM
            usp_System_DeleteRemoteServer = 16083
            ''' <summary>
            ''' Config procedures do not all start usp_System_. usp_System_GetConfig has variants
            ''' such as _Deployment 19720 and _MainStatus 22456, but usp_GetConfig_ConveyorMode
            ''' (21921), usp_ProcessConfig_IsSecurityRefresh (21278) and
            ''' usp_ProcessConfig_ConveyorModeID (21920) lack the System_ part. A search on
            ''' usp_System_ alone misses them.
            ''' </summary>
            usp_System_GetConfig = 16085
            usp_System_GetCurrentVersion = 16087
            usp_System_GetDayOfWeek = 16088
            usp_System_GetDBSchedule = 16089
            usp_System_GetDBScheduleJob = 16090
            usp_System_GetDBScheduleJob_TaskList = 16091
            usp_System_GetDBScheduleJobTable = 16092
            usp_System_GetDBScheduler = 16093
            usp_System_GetDBScheduler_List = 16094
            usp_System_GetErrorLog = 16095
            usp_System_GetErrorLog_Summary = 16096
            usp_System_GetErrorType = 16097
            usp_System_GetEventLog = 16098
            usp_System_GetEventLog_List = 16099
            usp_System_GetEventStatus = 16100
            usp_System_GetHourOfDay = 16101
            usp_System_GetRemoteServer = 16102
            usp_System_GetRemoteServerType = 16103
            usp_System_GetServerEdition = 16104
            usp_System_GetSysDate = 16105
            usp_System_GetSysDateTime = 16106
            usp_System_GetTrafficLight = 16107
            usp_System_ProcessConfig_ReSetIsDeploymentInProgress = 16108
            usp_System_ProcessConfig_SetIsDeploymentInProgress = 16109
            usp_System_ProcessDBSchedule_Cancel = 16110
            usp_System_ProcessDBSchedule_Immediate = 16111
            usp_System_ProcessDBScheduleJob_Reset = 16112
            usp_System_ProcessErrorLog_Retry = 16113
            usp_System_ProcessEventLog_AutoComplete = 16114
            usp_System_ProcessEventLog_Complete = 16115
            usp_System_SaveConfig = 16116
            usp_System_SaveCurrentVersion = 16117
            usp_System_SaveErrorLog = 16118
            usp_System_SaveEventLog = 16119
            usp_System_SaveEventLog_Notes = 16120
            usp_System_SaveRemoteServer = 16121

            'GALROREN STORED PROCS
            usp_GetAssetMatchType = 16134
            ''' <summary>
            ''' usp_GetAssetMatchType to usp_GetServiceType (16134 to 16144) end in the names of
            ''' enums in this module: AssetMatchType, AssetStatus, AssetType, ClientType,
            ''' FailureType, Location, ServiceItemType and ServiceType. The enums do not refer to
            ''' these procedures, and 16139 to 16141 have no member and no marker.
            ''' </summary>
            usp_GetAssetStatus = 16135
            usp_GetAssetType = 16136
            usp_GetClientType = 16137
            usp_GetFailureType = 16138
            usp_GetLocation = 16142
            usp_GetServiceItemType = 16143
            usp_GetServiceType = 16144
            usp_GetAddress = 16146
            usp_GetClient = 16147
            usp_GetContact = 16148
            ''' <summary>
            ''' Client read procedures are spread widely. usp_GetClient_SimpleList is 16193,
            ''' _OwnerList 16394, _Simple 20347, _OwnerInclIndustryList 20393,
            ''' _DispatchToClientByDispatchLoadID 20742 and _ImportCount 22163. Finding every
            ''' variant needs a search on the usp_GetClient_ prefix.
            ''' </summary>
            usp_GetClient_List = 16149
            usp_DeleteAddress = 16151
            usp_DeleteAsset = 16152
            usp_DeleteClient = 16153
            usp_DeleteContact = 16154
            usp_GetAsset = 16155
            usp_GetContact_List = 16156
            usp_SaveAddress = 16157
            usp_SaveAsset = 16158
            usp_SaveClient = 16159
            usp_SaveContact = 16160
            usp_GetAsset_List = 16161
            usp_GetTitle = 16162
            usp_GetAssetServiceItem_List = 16163
            usp_GetSalesOrder = 16164
            usp_GetSalesOrder_List = 16165
            usp_GetSalesOrderLine_List = 16166
            usp_GetServiceContract = 16167
            usp_GetServiceContract_List = 16168
            usp_GetServiceItem = 16169
            usp_GetServiceItem_List = 16170
            usp_DeleteAssetModel = 16172
            usp_DeleteManufacturer = 16173
            usp_DeleteServiceContract = 16175
            usp_DeleteServiceItem = 16176
            usp_DeleteStockLocation = 16177
            usp_GetAssetModel = 16178
            usp_GetAssetServiceItem = 16179
            usp_GetManufacturer = 16180
            usp_SaveAssetModel = 16183
            usp_SaveAssetServiceItem = 16184
            usp_SaveManufacturer = 16185
            usp_SaveSalesOrder = 16186
            usp_SaveServiceContract = 16187
            usp_SaveServiceItem = 16188
            usp_DeleteSalesOrderLine = 16190
            ''' <summary>
            ''' The Get, Save and Delete procedures for one name need not sit together:
            ''' usp_DeleteSalesOrderLine is 16190 and usp_GetSalesOrderLine 16191, but
            ''' usp_SaveSalesOrderLine is 19523.
            ''' </summary>
            usp_GetSalesOrderLine = 16191
            '16192?
            usp_GetClient_SimpleList = 16193
            usp_GetStockLocation_SimpleList = 16194
            usp_GetAssetModel_SimpleList = 16195
            '16196?
            usp_GetServiceContract_SimpleList = 16197
            '16198-16207?
            usp_DeleteAssetServiceFile = 16208
            usp_GetAssetServiceFile = 16209
            usp_SaveAssetServiceFile = 16210
            '16211-16216?
            usp_GetSalesOrder_Search = 16217
            '16218-16221?
            usp_GetServiceContractAssignment_List = 16222
            usp_SaveServiceContractAssignment = 16223
            '16224-16240
            usp_SaveTitle = 16241
            '16242-16257
            usp_GetAsset_Search = 16258
            '16259-16277?
            usp_ProcessServiceItem_Copy = 16278
            '16279-16300?
            usp_ProcessSalesOrder_Delivery = 16301
            '16302?
            usp_ProcessServiceItem_SortOrder = 16303
            '16304-16317?
            usp_ProcessSalesOrder_CalcTotals = 16318
            '16319?
            usp_ProcessSalesOrder_Confirm = 16320
            '16321-16322?
            usp_ProcessSalesOrder_Cancel = 16323
            '16324?
            usp_ProcessSalesOrder_CheckIn = 16325
            '16326-16334?
            usp_GetSalesOrderLine_CheckedInList = 16335
            usp_ProcessSalesOrderLine_CalcTotals = 16336
            usp_ProcessSalesOrderLine_CheckIn = 16337
            '16338-16349?
            usp_GetSalesOrderStatus = 16350
            '16351-16392
            usp_ProcessSalesOrderLine_ApproveDispatch = 16393
            usp_GetClient_OwnerList = 16394
            '16396?
            usp_GetDispatchOrder_SimpleList = 16398
            usp_GetDispatchOrder_List = 16399
            usp_GetDispatchOrderType = 16400
            usp_GetDispatchOrderStatus = 16401
            usp_GetDispatchOrder = 16402
            usp_SaveDispatchOrder = 16403
            '16404-16409?
            usp_GetDispatchOrderAssetType = 16410
            '16411?
            usp_GetSalesOrderLine_ByDispatchOrderID = 16412
            '16413-16418?
            usp_GetSalesOrderLine_DestructionApprovalList = 16419
            usp_GetSalesOrderLine_DispatchApprovalList = 16420
            '16421?
            usp_SaveConfig_ReportText = 16422
            usp_GetSalesOrderLine_DestructionList = 16423
            '16424?
            usp_ProcessSalesOrderLine_Destroy = 16425
            '16426-16435?
            usp_GetAsset_MissingStockLocationID = 16436
            '16437-16438?
            usp_ProcessDispatchOrder_CalcTotals = 16439
            '16440?
            usp_ProcessServiceContract_Confirm = 16441
            '16442-16443?
            usp_GetSalesOrderLine_ByAssetID = 16444
            '16445?
            usp_GetSalesOrderLine_AuditTrail = 16446
            usp_GetSalesOrderLine_SimpleList = 16447
            '16448-16463?
            usp_ProcessSalesOrderLineImport_Delete = 16464
            '16465?
            usp_GetSalesOrderLine_InvalidImport = 16466
            usp_GetSalesOrderLine_ValidImport = 16467
            '16468-16565?
            usp_GetManufactureYear = 16566
            '16567?
            usp_Permissions_SaveDBUser_Options = 16568
            '16569-16647?
            usp_GetSalesOrder_Report = 16648
            '16649-16653?
            usp_ProcessSalesOrder_DisposalReportSent = 16654
            usp_ProcessSalesOrder_RepatriationReportSent = 16655
            usp_ProcessSalesOrder_TriageConsignmentReportSent = 16656
            usp_ProcessSalesOrder_TriageOriginatorReportSent = 16657
            usp_GetSalesOrder_ConsignmentRecipientList = 16658
            usp_GetSalesOrder_OriginatorRecipientList = 16659
            '16660-16671?
            usp_GetAssetStatus_CurrentList = 16672
            '16673?
            usp_ProcessSalesOrderMode_Update = 16674
            '16675-16706?
            usp_GetDBUserRole_SimpleList = 16707
            '16708-16727?
            usp_ProcessDispatchOrder_Cancel = 16728
            '16729-17074?
            usp_DeleteFailureCategory = 17075
            usp_DeleteServiceItemFailureCategory = 17076
            usp_GetFailureCategory = 17077
            usp_GetFailureCategory_List = 17078
            usp_GetServiceItemFailureCategory = 17079
            usp_GetServiceItemFailureCategory_List = 17080
            usp_SaveFailureCategory = 17081
            usp_SaveServiceItemFailureCategory = 17082
            '17083-17106?
            usp_Permissions_GetDBUser_List = 17107
            usp_Permissions_GetDBUser_ByUserName = 17108
            '17109-17116?
            usp_GetFailureCategory_ByServiceItem = 17117
            usp_GetYNAnswer_PassFail = 17118
            '17119-17122?
            usp_DeleteAssetStorage = 17123
            usp_GetAssetStorage = 17124
            usp_SaveAssetStorage = 17125
            usp_ProcessAssetStorage_Add = 17126
            usp_ProcessAssetStorage_End = 17127
            ''' <summary>
            ''' Add 17126, End 17127 and Auto 17128 are the AssetStorage process calls here.
            ''' usp_ProcessAssetStorage_Overnight is 20651 and
            ''' usp_ProcessClientInvoiceLine_CalcAssetStorageRefresh 22503, far away.
            ''' </summary>
            usp_ProcessAssetStorage_Auto = 17128
            '17129-17130?
            usp_GetDispatchOrder_DispatchList = 17131
            usp_GetSalesOrderLine_ReportList = 17132
            '17133-17141?
            usp_GetSalesOrderLine_ProcessingDestructionList = 17142
            usp_GetSalesOrderLine_ProcessingList = 17143
            usp_GetSalesOrderLine_ProcessingSummaryList = 17144
            '17145?
            usp_GetSalesOrderLine_ProcessingCheckedInList = 17146
            '17147-17292?
            usp_Admin_ProcessDropAllFunctions = 17293
            '17294-17436?
            usp_Permissions_GetDBUserRoleSecurity_List = 17437

            'NEW DEV
            '17438-17659?
            usp_DeleteAssetType = 17660
            usp_SaveAssetType = 17661
            '17662-17699?
            usp_GetAssetStorage_ReportList = 17700
            usp_GetAssetStorage_Summary_ReportList = 17701
            usp_GetSalesOrderLine_AdditionalAsset_ReportList = 17702
            usp_GetSalesOrderLine_Destroyed_ReportList = 17703
            usp_GetSalesOrderLine_DestructionApproved_ReportList = 17704
            usp_GetSalesOrderLine_DispatchApproved_ReportList = 17705
            usp_GetSalesOrderLine_Dispatched_ReportList = 17706
            usp_GetSalesOrderLine_ExpectedAsset_ReportList = 17707
            usp_GetSalesOrderLine_FailedInWarranty_ReportList = 17708
            usp_GetSalesOrderLine_FailedOutWarranty_ReportList = 17709
            usp_GetSalesOrderLine_FailedUnknownWarranty_ReportList = 17710
            ''' <summary>
            ''' 17711 and 17712 have neither a member nor a marker, so the report list procedures
            ''' from 17700 to 17718 are not contiguous.
            ''' </summary>
            usp_GetSalesOrderLine_ProcessingComplete_ReportList = 17713
            usp_GetSalesOrderLine_ReceivedAsset_ReportList = 17714
            usp_GetSalesOrderLine_Repatriated_ReportList = 17715
            usp_GetSalesOrderLine_Stored_ReportList = 17716
            usp_GetSalesOrderLine_Summary_ReportList = 17717
            usp_GetSalesOrderLine_TriageAsset_ReportList = 17718
            '17719-17723?
            usp_GetAddress_ByDispatchOrderID = 17724
            usp_GetServiceContract_BySalesOrderID = 17725
            usp_ProcessSalesOrderLineImport_DeleteInvalid = 17726
            usp_ProcessAddress_DeleteOrphans = 17727
            '17728-17729?
            usp_GetStockLocation_StockCageList = 17730
            '17731-17732?
            usp_GetStockLocation_StockLocationList = 17733
            '17734-17736?
            usp_ProcessSalesOrderLineImport_Validate = 17737
            '17738?(admin)
            usp_GetStockLocation_StockCageCount = 17835
            usp_SaveServiceContract_CheckIn = 17836
            '17837-17839
            usp_DeleteClientAssetModel = 17840
            usp_GetClientAssetModel = 17841
            usp_SaveClientAssetModel = 17842
            '17843-17874
            usp_GetAsset_Query = 17875
            '17876-17879
            usp_ProcessSalesOrderLine_StockLayerStockLocationID = 17880
            usp_ProcessStockLocation_CompleteStockLayer = 17881
            '17882-86
            usp_GetStockLocation_StockCage = 17887
            '17888-17889
            usp_GetStockLocation_DeliveryPalletCheckIn = 17890
            usp_GetStockLocation_DeliveryPalletList = 17891
            '17892
            usp_GetStockLocation_StockLayerList = 17893
            usp_ProcessStockLocation_DeliveryPalletCheckIn = 17894
            usp_SaveStockLocation_StockCage = 17895
            usp_SaveStockLocation_StockLocation = 17896
            '17897-17898
            usp_GetAsset_StockCageList = 17899
            '17900-17964
            usp_ProcessSalesOrderLine_Overnight = 17965
            '17966-17980
            usp_ProcessSalesOrderLine_ApproveAllForDispatch = 17981
            '17982-18025
            usp_Permissions_GetDBUserRoleSecurity_IsFullAccess = 18026
            '18027-18046
            usp_ProcessSalesOrderLine_OperativeProcessingCalc = 18047
            usp_GetSalesOrderLine_OperativeProcessingList = 18048
            usp_GetSalesOrderLine_OperativeSummarySubTotalList = 18049
            usp_GetSalesOrderLine_OperativeSummaryTotalList = 18050

            'User Authentication
            '18051-18241
            usp_Permissions_GetDBUser_ForcedLogOut = 18242
            '18243-18245
            usp_Permissions_ProcessDBUser_CheckPassword = 18246
            usp_Permissions_ProcessDBUser_ForcedLogOutDateTime = 18247       'NEW
            '18248-18249
            usp_Permissions_ProcessDBUser_PasswordResetEmailSent = 18250
            '18251-18252
            usp_Permissions_ProcessDBUser_SqlLoginAgentPassword = 18253
            '18254-18255
            usp_Permissions_ProcessDBUserRoleSecurity_Refresh = 18256
            usp_Permissions_SaveDBUserPassword = 18257
            '18258-18380
            usp_Permissions_GetPermissions_Web = 18381
            usp_GetAsset_WebList = 18388
            '18389
            usp_GetAsset_Web = 18390
            '18391
            usp_GetFileRef_OrphanList = 18392
            '18393-18394
            usp_SaveFileRef = 18395
            usp_GetFileRef = 18396
            usp_DeleteFileRef = 18397
            '18398
            usp_GetAsset_AssetSerialNoSearch = 18399
            usp_GetReportFile = 18400
            '18401
            usp_ProcessReportFile_Refresh = 18402
            '18403
            usp_SaveReportFile_FileRefID = 18404
            usp_SaveReportFile_IsActive = 18405
            '18406
            usp_GetReportType = 18407
            usp_GetAsset_Editor = 18410
            ''' <summary>
            ''' 18411 to 18417 have no member and no marker, and neither do 18408 and 18409 before
            ''' usp_GetAsset_Editor. Nothing in the enum records why.
            ''' </summary>
            usp_GetReportFile_Pending = 18418
            usp_GetServiceType_All = 18419
            '18420-18484
            usp_GetAsset_Export = 18485
            '18486-18520
            usp_System_GetDBProcData = 18521
            '18522-18615
            usp_System_DeleteDBWebCacheExpiry = 18616
            usp_System_GetDBWebCacheExpiry = 18617
            usp_System_SaveDBWebCacheExpiry = 18618
            '18619-18651
            usp_GetSalesOrderLine_AssetServiceItem = 18652
            '18653-18690
            usp_GetStockLocation_StockLayerSimpleList = 18691
            '18692-18701
            usp_Permissions_GetUnauthorisedSession = 18702
            '18703-18716
            usp_ProcessAssetServiceItem_Refresh = 18718
            usp_SaveServiceItem_SortOrder = 18720
            usp_DeleteSalesOrderTransferLine = 18722
            '18723-18725
            usp_SaveSalesOrderTransferLine = 18726
            '18727-18736
            usp_GetSalesOrderTransferLine_List = 18737
            '18738-18741
            usp_GetSalesOrderTransferLine_InvalidImport = 18742
            usp_GetSalesOrderTransferLine_ValidImport = 18743
            usp_ProcessSalesOrderTransferLineImport_Delete = 18744
            '18745
            usp_ProcessSalesOrderTransferLineImport_Validate = 18746
            usp_ProcessSalesOrderTransferLine_ServiceContractID = 18747
            '18748-18749
            usp_ProcessSalesOrderTransferLineImport_DeleteInvalid = 18750
            usp_ProcessSalesOrderTransferLine_Delete = 18751
            usp_ProcessSalesOrderTransferLine_Add = 18752
            '18753-18859
            usp_GetStockLocation_StockCageMixedAssetList = 18860
            '18861-18955
            usp_GetSalesOrderType = 18956
            '18957-18989
            usp_System_GetLocalDateTime = 18990
            '18991-19043
            usp_GetSalesOrderLine_ServiceContractTransferList = 19044
            '19045-19054
            usp_GetDBUser_SimpleList = 19055
            '19056-19060
            usp_GetAsset_OverviewList = 19061
            '19062-19073
            usp_GetSalesOrderLine_RepatriationTransferList = 19074
            usp_ProcessSalesOrderTransferLine_AddAllRepatriation = 19075
            usp_ProcessSalesOrderTransferLine_AddAllServiceContract = 19076
            '19077-19100
            usp_GetDestructionCertificate = 19101
            usp_GetDestructionCertificate_AssetList = 19102
            usp_GetDestructionCertificate_List = 19103
            usp_ProcessDestructionCertificate_Generate = 19104
            '19105
            usp_SaveDestructionCertificate = 19106
            '19107-19119
            usp_SaveDestructionCertificate_FileRef = 19120
            '19121
            usp_GetSalesOrderLine_MissingFileRefID = 19122
            usp_ProcessSalesOrderLine_CheckInPhoto = 19123
            '19124-19131
            usp_GetDestructionCertificate_WebList = 19132
            '19133-19234
            usp_GetSalesOrderLine_ProcessingCheckInPhotoList = 19235
            '19236-19243
            usp_GetDestructionCertificateStatus = 19244
            usp_ProcessDestructionCertificate_Sign = 19245
            '19246-19248
            usp_GetSalesOrderLine_CheckInEditor = 19249
            '19250-19273
            usp_ProcessSalesOrderLine_OperativeProcessingRefresh = 19274
            usp_ProcessAsset_Refresh = 19275
            usp_ProcessSalesOrder_Refresh = 19276
            usp_ProcessSalesOrderLine_CheckedInRefresh = 19277
            usp_ProcessSalesOrderLine_ProcessingRefresh = 19278
            '19279-19307
            usp_GetAssetServiceItemStatus = 19308
            usp_DeleteTemplateFile = 19309
            usp_GetTemplateFile = 19310
            usp_SaveTemplateFile = 19311
            '19312-19315
            usp_Permissions_GetLoginSession = 19316
            '19317-19332
            usp_ProcessAsset_MergeDuplicate = 19333
            usp_ProcessAssetModel_MergeDuplicate = 19334
            usp_ProcessClient_MergeDuplicate = 19335
            usp_DeleteDispatchOrderFile = 19336
            usp_DeleteSalesOrderFile = 19337
            usp_GetDispatchOrderFile = 19338
            usp_GetSalesOrderFile = 19339
            usp_SaveDispatchOrderFile = 19340
            usp_SaveSalesOrderFile = 19341
            '19342-19350
            usp_ProcessAsset_FindAndReplace = 19351
            '19352-19356
            usp_ProcessAsset_MergeDuplicateAll = 19357
            usp_ProcessAsset_ChangeFailureCategory = 19358
            usp_ProcessAsset_Destroy = 19359
            usp_ProcessAsset_DestroyAll = 19360
            '19361-19459
            usp_GetSalesOrderLine_FailedNonWarranty_ReportList = 19460
            '19461-19483
            usp_GetDestructionPermit = 19484
            '19485-19488
            usp_GetAssetStorage_List = 19489
            usp_GetAssetStorage_SummaryList = 19490
            '19491-19522
            usp_SaveSalesOrderLine = 19523
            '19524-19525
            usp_GetSalesOrderLine_ServiceContractID = 19526
            '19527
            usp_ProcessSalesOrderLine_ServiceContractID = 19528
            '19529-19544
            usp_GetServiceContractItem_InvalidImport = 19545
            usp_GetServiceContractItem_ValidImport = 19546
            '19547
            usp_ProcessServiceContractItemImport_Delete = 19548
            usp_ProcessServiceContractItemImport_DeleteInvalid = 19549
            usp_ProcessServiceContractItemImport_Validate = 19550
            '19551
            usp_GetServiceContractItem_List = 19552
            '19553-19557
            usp_DeleteServiceContractFile = 19558
            usp_GetServiceContractFile = 19559
            usp_SaveServiceContractFile = 19560
            usp_GetSalesOrderLine_CheckInChangeList = 19561
            '19562-19568
            usp_GetSalesOrderLine_IsCheckedInServiceContractReq = 19569
            usp_GetSalesOrderLine_IsCheckedInServiceContractReqSummary = 19570
            '19571-19575
            usp_GetSalesOrderLine_QuarantineList = 19576
            '19577-19584
            usp_GetSalesOrderLine_AssetSerialNoList = 19585
            '19586-19589
            usp_GetSalesOrderLine_OriginalServiceContractList = 19590
            usp_ProcessSalesOrderLine_OriginalServiceContractID = 19591
            '19592-19600
            usp_ProcessSalesOrderLine_ApproveAllForDestruction = 19601
            '19602-19604
            usp_ProcessSalesOrderLine_DestroyAll = 19605
            '19606-19623
            usp_GetClientAsset = 19624
            usp_GetSalesOrderLine_OperativeDestructionList = 19625
            '19626-19679
            usp_GetMovement_AssetList = 19680
            '19681-19719
            usp_System_GetConfig_Deployment = 19720
            '19721-19788
            usp_ProcessConfig_IsWebsiteActionNotification = 19789
            '19790-19806
            usp_GetSalesOrderLine_Validate = 19807
            '19808-19814
            usp_GetAssetCheckIn = 19815
            '19816
            usp_SaveAssetCheckIn = 19817
            '19818
            usp_SaveAssetCheckInFile = 19819
            usp_GetAssetCheckIn_ByUniqueIdentifier = 19820
            usp_ProcessSalesOrderLineFile_Import = 19821
            '19822-19829
            usp_GetSalesOrderLineFile = 19830
            usp_GetAssetCheckIn_List = 19831
            '19832-19834
            usp_GetSalesOrderLine_StockLayerStockLocationEditor = 19835
            '19836-19848
            usp_GetSalesOrderLine_ProcessingSearch = 19849
            usp_GetSalesOrderLine_ConveyorList = 19850
            '19851-19922
            usp_GetAssetServiceItem_CodeAndFailureExport = 19923
            usp_GetAssetServiceItem_CodeAndFailureList = 19924
            '19925
            usp_ProcessAssetServiceItem_CodeAndFailureRefresh = 19926
            '19927-19941
            usp_ProcessAssetCheckIn_Complete = 19942
            '19943-19950
            usp_ProcessSalesOrderLine_AssetReportStatusID = 19951
            '19952-20009
            usp_DeleteManufacturerModel = 20010
            usp_DeleteServiceContractModel = 20011
            '20012-20013
            usp_GetManufacturerModel = 20014
            usp_GetServiceContractModel = 20015
            '20016-20017
            usp_SaveManufacturerModel = 20018
            usp_SaveServiceContractModel = 20019
            usp_DeleteServiceContractAssignment = 20027
            '20028-20039
            usp_GetAssetModel_ByServiceContract = 20040
            '20041-20043
            usp_GetServiceContractAssignment = 20044
            '20045-20048
            usp_GetManufacturer_ByModelGroupOrAssetModel = 20049
            ''' <summary>
            ''' After usp_GetManufacturer_ByModelGroupOrAssetModel (20049) the numbers jump to 20097
            ''' with no marker for 20050 to 20096. The three Overnight procedures 20097 to 20099 run
            ''' consecutively.
            ''' </summary>
            usp_System_ProcessErrorLog_Overnight = 20097
            usp_System_ProcessEventLog_Overnight = 20098
            usp_System_ProcessLoginSession_Overnight = 20099
            usp_GetAssetModel_InclUnknown = 20100
            usp_GetManufacturer_InclUnknown = 20101
            '20102-20119
            usp_ProcessSalesOrderLine_UpdateServiceContract = 20120
            usp_System_GetEventLog_DeploymentList = 20121
            '20122-20131
            usp_ProcessServiceContract_UpdateAssetType = 20132
            '20133-20156?
            usp_GetClientAssetType_List = 20157
            usp_GetSalesOrderAssetType_List = 20158
            usp_ProcessClientAssetType = 20159
            usp_ProcessSalesOrderAssetType = 20160
            '20161-20187?
            usp_GetMovement_StockCageAssetList = 20188
            '20189-20193?
            usp_GetStockLocation_Validate = 20194
            '20195-20198?
            usp_GetSalesOrderLine_UndoDispatchApprovalList = 20199
            usp_ProcessSalesOrderLine_UndoApproveAllForDispatch = 20200
            '20201-214?
            usp_System_ProcessOvernight = 20215
            '20216-224?
            usp_GetStockLocation_HandlingUnitList = 20225
            '20226?
            usp_GetStockLocation_HandlingUnit = 20227
            '20228?
            usp_ProcessStockLocation_BatchAddHandlingUnit = 20229
            '20230-20233?
            usp_SaveStockLocation_HandlingUnit = 20234
            usp_GetStockLocation_StockCageByHandlingUnitList = 20235
            usp_GetStockLocation_StockCageSimpleList = 20236
            '20237-20238?
            usp_ProcessStockLocation_DeliveryPalletParentStockLocationID = 20239
            usp_ProcessStockLocation_HandlingUnitParentStockLocationID = 20240
            usp_ProcessStockLocation_StockCageParentStockLocationID = 20241
            '20242-20257?
            usp_GetManufacturer_ByAssetModel = 20258
            usp_ProcessAddress_Copy = 20259
            '20260-20261?
            usp_GetAddress_BySalesOrderID = 20262
            '20263-20271?
            usp_ProcessSalesOrderLine_CalcSuggestedServiceContractID = 20272
            '20273-20281?
            usp_GetSalesOrderLine_InvalidServiceContractList = 20282
            usp_ProcessSalesOrderLine_UndoDestructionApproval = 20284
            '20285-20287?
            usp_GetSalesOrderLine_ForeignAssetPendingList = 20288
            usp_ProcessForeignAssetActionImport_Validate = 20289
            '20290?
            usp_GetClientAsset_ValbeTro_ImportCount = 20291
            usp_ProcessClientAssetImport_TorviNo_Validate = 20293
            usp_ProcessClientAssetImport_ValbeTro_Commit = 20294
            usp_ProcessClientAssetImport_ValbeTro_Validate = 20295
            '20296-20299
            usp_ProcessSalesOrderLine_ForeignAssetConsignmentClientEmailSent = 20300
            usp_ProcessSalesOrderLine_ForeignAssetOriginatorClientEmailSent = 20301
            usp_GetForeignAssetAction_InvalidImport = 20302
            usp_GetForeignAssetAction_ValidImport = 20303
            usp_ProcessForeignAssetActionImport_DeleteInvalid = 20304
            usp_ProcessClientAssetImport_TorviNo_Delete = 20305
            '20306?
            usp_ProcessForeignAssetActionImport_Delete = 20307
            '20308?
            usp_GetClientAssetImport_TorviNo_InvalidImport = 20309
            usp_GetClientAssetImport_TorviNo_ValidImport = 20310
            usp_ProcessClientAssetImport_TorviNo_DeleteInvalid = 20311
            usp_GetSalesOrderLine_ForeignAssetPendingSummaryList = 20312
            '20313?
            usp_GetSalesOrderLine_ForeignAssetConfirmedSummaryList = 20314
            usp_GetSalesOrderLine_ForeignAssetConfirmedList = 20315
            '20316-20319
            usp_GetClientAsset_TorviNo_ImportCount = 20320
            usp_GetForeignAssetStatus = 20321
            '20322-20326
            usp_GetSalesOrderLine_ForeignAssetActionText = 20327
            usp_DeleteClientBadgeLabel = 20328
            usp_GetClientBadgeLabel = 20329
            usp_SaveClientBadgeLabel = 20330
            '20331-20333
            usp_GetClientAsset_SummaryList = 20334
            usp_ProcessClientAssetImport_TorviNo_Commit = 20335
            usp_ProcessForeignAssetAction_Commit = 20336
            usp_ProcessSalesOrderLine_Commit = 20337
            usp_ProcessSalesOrderTransferLine_Commit = 20338
            usp_ProcessServiceContractItem_Commit = 20339
            '20340?
            usp_ProcessClientAssetImport_ValbeTro_Delete = 20341
            '20342-20345?
            usp_GetSalesOrderLine_AssetMatchTypeID = 20346
            usp_GetClient_Simple = 20347
            '20348?
            usp_GetSalesOrderLine_ForeignAssetDispatchDestructionList = 20349
            usp_GetRepatAssetAction_InvalidImport = 20352
            usp_GetRepatAssetAction_ValidImport = 20353
            '20354-20355?
            usp_ProcessRepatAssetAction_Commit = 20356
            usp_ProcessRepatAssetActionImport_Delete = 20357
            usp_ProcessRepatAssetActionImport_DeleteInvalid = 20358
            usp_ProcessRepatAssetActionImport_Validate = 20359
            '20360-20368?
            usp_ProcessSalesOrderLine_RepatAllOwnerEmailSent = 20369
            '20370?
            usp_ProcessSalesOrderLine_RepatSuggestedOwnerEmailSent = 20371
            usp_GetRepatAssetAction = 20372
            usp_SaveRepatAssetAction = 20373
            usp_GetRepatAssetStatus = 20374
            '20375-20376?
            usp_GetRepatAssetAllOwner_RecipientList = 20377
            '20378-20380?
            usp_GetSalesOrderLine_RepatAssetActionText = 20381
            '20382?
            usp_GetSalesOrderLine_RepatSummaryList = 20383
            usp_GetSalesOrderLine_RepatList = 20384
            '20385?
            usp_GetClient_OwnerInclIndustryList = 20393
            usp_GetSalesOrderLine_RepatAssetDispatchDestructionList = 20394 'NEW - to process the repat-dispatch/destruction
            usp_ProcessSalesOrderLine_ClearLastForeignAssetDecisionByUID = 20399
            usp_ProcessSalesOrderLine_ClearLastRepatAssetDecisionByUID = 20400
            '20401-20402?
            usp_GetForeignAssetDecision = 20403
            usp_GetRepatAssetDecision = 20404
            '20405-20406?
            usp_ProcessSalesOrderLine_ForeignAssetDecision = 20407
            usp_ProcessSalesOrderLine_RepatAssetDecision = 20408
            usp_DeleteRepatAssetActionFile = 20409
            usp_GetRepatAssetActionFile = 20410
            usp_SaveRepatAssetActionFile = 20411
            usp_GetRepatAssetAction_List = 20412
            usp_GetSalesOrderLine_RepatAssetActionList = 20413
            '20414-20419
            usp_DeleteRepatAssetAction = 20420
            usp_GetAssetModel_ForeignAssetDecisionInProgress = 20422
            usp_GetAssetModel_RepatAssetDecisionInProgress = 20423
            usp_GetAssetType_ForeignAssetDecisionInProgress = 20424
            usp_GetAssetType_RepatAssetDecisionInProgress = 20425
            usp_GetSalesOrderLine_ForeignAssetDecisionInProgressList = 20426
            usp_GetSalesOrderLine_RepatAssetDecisionInProgressList = 20427
            usp_GetSalesOrderLine_ForeignAssetDecisionReviewList = 20428
            usp_GetSalesOrderLine_RepatAssetDecisionReviewList = 20429
            '20430-20430?
            usp_GetForeignAsset_ConsignmentRecipientList = 20431
            usp_GetForeignAsset_OriginatorRecipientList = 20432
            usp_GetRepatAsset_SuggestedOwnerRecipientList = 20433
            usp_GetImportStatus = 20434
            usp_GetContact_RepatAssetAllOwnerRecipientList = 20435
            usp_SavePickList = 20437
            usp_GetPickList_List = 20438
            usp_GetPickList = 20439
            usp_GetPickListItem = 20440
            '20441-20441?
            usp_SavePickListItem = 20442
            '20443-20444?
            usp_ProcessPickList_Confirm = 20445
            '20446-20453?
            usp_GetLoadType = 20454
            usp_GetHaulierType = 20455
            usp_DeleteHaulier = 20456
            usp_GetHaulier = 20457
            usp_SaveHaulier = 20458
            '20459-20459?
            usp_GetSalesOrderLoad = 20460
            usp_SaveSalesOrderLoad = 20461
            usp_GetSalesOrderLoad_List = 20462
            usp_GetPickListStatus = 20463
            usp_ProcessPickList_Cancel = 20464
            '20465-20466?
            usp_ProcessStockLocation_AddStockCage = 20467
            '20468-20470?
            usp_GetStockLocationMovement_HandlingUnitStockCageList = 20471
            '20472-20472?
            usp_ProcessStockLocation_GenerateStockCage = 20473
            '20474-20475?
            usp_GetSalesOrderLoadStatus = 20476
            '20477-20477?
            usp_GetSalesOrderLoad_Search = 20478
            '20479-20479?
            usp_GetSalesOrderLine_RepatAllOwnerEmailList = 20480
            usp_ProcessSalesOrderLoad_Cancel = 20481
            usp_ProcessStockLocation_CompleteStockCage = 20482
            usp_ProcessStockLocation_CloseStockCage = 20483
            '20484-20485?
            usp_GetSalesOrderLine_ProcessingForeignAssetDecisionList = 20486
            usp_SaveSalesOrder_SalesOrderLoadID = 20487
            '20488-20488?
            usp_GetSalesOrder_SalesOrderLoadList = 20489
            '20490-20491?
            usp_ProcessPickListItem_Missing = 20492
            '20493-20494?
            usp_GetPickListItem_List = 20495
            usp_ProcessPickList_Complete = 20496
            usp_ProcessPickList_Abort = 20497
            usp_ProcessPickListItem_Abort = 20498
            '20499-20499?
            usp_ProcessPickListItem_Received = 20500
            usp_GetPickListItemStatus = 20501
            '20502-20586?
            usp_GetDispatchOrder_InvalidImport = 20587
            usp_GetDispatchOrder_ValidImport = 20588
            usp_ProcessDispatchOrderImport_Delete = 20589
            usp_ProcessDispatchOrderImport_DeleteInvalid = 20590
            usp_SaveDispatchOrderAssetType = 20591
            usp_ProcessDispatchOrderImport_Validate = 20592
            usp_ProcessDispatchOrderImport_Commit = 20593
            '20594-20595?
            usp_DeleteDispatchOrderAssetType = 20596
            usp_GetDispatchOrderAssetType_List = 20597
            '20598-20603?
            usp_GetAssetModel_InclAllModels = 20604
            '20605-20609?
            usp_GetDispatchLoad = 20610
            usp_SaveDispatchLoad = 20611
            '20612-20615?
            usp_GetHaulier_ByDispatchLoadTypeID = 20616
            usp_GetHaulier_BySalesOrderLoadTypeID = 20617
            '20618?
            usp_GetStockLocation_DispatchPallet = 20619
            usp_GetStockLocation_DispatchPalletList = 20620
            usp_ProcessStockLocation_AddDispatchPallet = 20621
            usp_ProcessStockLocation_CloseDispatchPallet = 20622
            usp_ProcessStockLocation_CompleteDispatchLayer = 20623
            usp_ProcessStockLocation_CompleteDispatchPallet = 20624
            usp_SaveStockLocation_DispatchPallet = 20625
            usp_GetStockLocation_DispatchLayerList = 20626
            usp_ProcessStockLocation_DispatchPalletParentStockLocationID = 20627
            usp_GetAsset_DispatchPalletList = 20628
            '20629-20629?
            usp_ProcessDispatchLoad_Cancel = 20630
            '20631-20631?
            usp_GetStockLocation_DispatchLayerSimpleList = 20632
            usp_ProcessDispatchLoad_Dispatch = 20633
            '20634-20638?
            usp_GetDispatchLoad_SimpleList = 20639
            usp_GetDispatchLoad_List = 20640
            usp_GetDispatchLoadStatus = 20641
            usp_ProcessSalesOrderLine_DispatchLayerStockLocationID = 20642
            '20643-20650?
            usp_ProcessAssetStorage_Overnight = 20651
            '20652-20660?
            usp_GetDispatchOrderPriority = 20661
            usp_ProcessDispatchOrder_AvailableToProcess = 20662
            '20663-20664?
            usp_GetDispatchOrder_StockCageValidate = 20665
            '20666-20667?
            usp_ProcessSalesOrderLine_DispatchPalletStockLocationID = 20668
            '20669-20675?
            usp_GetStockLocation_DispatchPalletIsCompleteOrClosedList = 20676
            '20677-20678?
            usp_ProcessStockLocation_AssignDispatchPalletDispatchLoadID = 20679
            usp_GetMovement_DispatchOrderProcessedList = 20680 'Only used for report...
            usp_ProcessStockLocation_AssignAllDispatchPalletDispatchLoadID = 20681
            '20682-20694?
            usp_ProcessStockLocation_EmptyStockCage = 20695
            usp_GetMovement_List = 20696
            '20697-20697?
            usp_GetMovementType_SimpleList = 20698
            '20699-20716
            usp_GetMovement_DispatchPalletList = 20717
            '20718-20719?
            usp_GetStockLocation_SuggestedDispatchPallet = 20720
            usp_GetStockLocation_SuggestedStockCageByAssetID = 20721
            usp_GetStockLocation_SuggestedStockCageCheckIn = 20722
            usp_GetDispatchOrderStockLocation_StockCageList = 20723
            usp_GetDispatchOrderStockLocation_LayerList = 20724
            '20725-20739?
            usp_GetDispatchApprovedStatus = 20740
            usp_GetSalesOrderLine_ByDispatchLoadID = 20741
            usp_GetClient_DispatchToClientByDispatchLoadID = 20742
            '20743?
            usp_GetStockLocation_Summary = 20744
            usp_GetStockLocationType_SimpleList = 20745
            usp_GetStockLocation_ItemList = 20746
            '20747-20762?
            usp_GetStockLocationStatus = 20763
            '20764-20766?
            usp_GetMovement_ReportList = 20767
            usp_GetStockLocation_ItemReportList = 20768
            '20769-20770?
            usp_DeleteStocktakeStockLocation = 20771
            ''' <summary>
            ''' Casing is not uniform. usp_GetStockTake (20772), usp_SaveStockTake (20776),
            ''' usp_GetStockTake_Simple (20805) and the StockTakeSearch pair capitalise Take, while
            ''' usp_GetStocktakeItem (20773), usp_GetStocktake_List (20781) and most others do not.
            ''' ToString gives each exact spelling, so text matching needs a case-insensitive
            ''' comparison.
            ''' </summary>
            usp_GetStockTake = 20772
            usp_GetStocktakeItem = 20773
            '20774?
            usp_ProcessStocktake_Complete = 20775
            usp_SaveStockTake = 20776
            usp_SaveStocktakeItem = 20777
            '20778?
            usp_ProcessStocktakeStockLocation_Complete = 20779
            '20780?
            usp_GetStocktake_List = 20781
            '20782?
            usp_GetStocktakeItemStatus = 20783
            usp_GetStocktakeType = 20784
            '20785-20786?
            usp_GetStocktakeItem_FullList = 20787
            usp_SaveStocktakeStockLocation_StockCage = 20788
            usp_SaveStocktakeAsset = 20789
            '20790?
            usp_GetStocktakeAsset_FullList = 20791
            '20792?
            usp_GetAsset_StockTakeSearch = 20793
            usp_GetStocktakeStockLocation_StocktakeItemCount = 20794
            '20795?
            usp_GetStocktakeStockLocation_StocktakeAssetCount = 20796
            usp_GetPickListItem_DispatchOrderStockLocation = 20797
            usp_GetStockLocation_StockTakeSearch = 20798
            '20799?
            usp_SaveStocktakeStockLocation_StockLocation = 20800
            usp_ProcessStocktake_Cancel = 20801
            usp_GetStocktakeStatus = 20802
            usp_GetStocktakeStockLocation_SimpleList = 20803
            usp_GetStockLocationMovement_List = 20804
            usp_GetStockTake_Simple = 20805
            usp_GetMovement_StocktakeList = 20806 'Only used for report
            usp_GetStocktakeAsset = 20807
            usp_GetStockLocationMovement_StocktakeList = 20808
            '20809-20810?
            usp_DeleteStocktakeItem = 20811
            '20812-20812?
            usp_GetStocktake_SimpleList = 20813
            '20814-20817?
            usp_GetStocktakeStockLocation_StockCageList = 20818
            usp_GetStocktakeStockLocation_StockLocationList = 20819
            '20820-20841?
            usp_GetDispatchOrderStockLocation_StockCageFullList = 20842  'NEW - made to fix bug
            '20843-20844?
            usp_ProcessSalesOrderLine_UndoIncorrectlyDestroyedAsset = 20845
            usp_GetDispatchOrderStockLocation_List = 20846
            '20847-20847?
            usp_GetSalesOrderLine_ProcessingStocktakeAssetList = 20848
            '20849-20865?
            usp_System_GetConfig_WebStatus = 20866
            '20867-20879?
            usp_System_ProcessDBScheduleJob_ClearBlockedUntilDateTime = 20880
            '20881-20905?
            usp_ProcessSalesOrderLine_UndoRepatAssetDecision = 20906
            '20907-20921?
            usp_ProcessSalesOrderLine_DeleteIncorrectCheckIn = 20922
            '20923-21022?
            usp_Permissions_GetSQLUser_Invalid = 21023
            usp_Permissions_GetSQLUser_Missing = 21024
            '21025-21055?
            usp_Permissions_GetDBUser_SQLServerList = 21056
            '21057-21263
            usp_Permissions_GetDBUser_IsAllPasswordResetEmailPending = 21264
            '21265
            usp_Permissions_GetDBUser_IsVerifyEmailPending = 21266
            usp_Permissions_ProcessDBUser_DeleteIsNotVerified = 21267
            usp_Permissions_ProcessDBUser_PasswordResetRequest = 21268
            usp_Permissions_ProcessDBUser_PasswordResetRequestAll = 21269
            '21270-21271?
            usp_Permissions_ProcessDBUser_Unauthorised = 21272
            usp_Permissions_ProcessDBUser_ValidateCode = 21273
            usp_Permissions_ProcessDBUser_Verified = 21274
            usp_Permissions_ProcessDBUser_VerifyEmailSent = 21275
            usp_Permissions_ProcessDBUser_VerifyRequest = 21276
            usp_Permissions_ProcessLogin = 21277
            usp_ProcessConfig_IsSecurityRefresh = 21278
            usp_System_ProcessDBUser_ClearPasswordReset = 21279
            '21280-21286?
            usp_Permissions_GetRowSecurity = 21287
            '21288-21303?
            usp_ProcessStocktake_CalcTotals = 21304
            '21305-21305?
            usp_GetStocktakeStockLocation_TempStockCageStockLocationID = 21306
            '21307-21323?
            usp_System_GetWebsiteAction = 21324
            '21325-21326?
            usp_ProcessSalesOrderLine_UndoForeignAssetDecision = 21337
            usp_GetStocktakeAssetAudit_InvalidImport = 21338       'V2 NEW
            usp_GetStocktakeAssetAudit_ValidImport = 21339         'V2 NEW
            usp_ProcessStocktakeAssetAudit_Commit = 21340          'V2 NEW
            usp_ProcessStocktakeAssetAuditImport_Delete = 21341    'V2 NEW
            usp_ProcessStocktakeAssetAuditImport_DeleteInvalid = 21342 'V2 NEW
            usp_ProcessStocktakeAssetAuditImport_Validate = 21343  'V2 NEW
            '21344?
            usp_GetStocktakeAssetAudit = 21345          'V2 NEW
            '21346?
            usp_GetStocktakeStockLocation = 21347    'V2 NEW
            usp_GetYNAnswer_YesNo = 21348  'V2 NEW
            '21349-21357?
            usp_Permissions_ProcessDBUserPassword_IsCurrent = 21358
            '21359-21374?
            usp_ProcessAsset_UpdateAssetType = 21375
            '21376-21390?
            usp_System_ProcessConfig_ReSetIsFullValbeTroClientAssetImport = 21391
            usp_System_ProcessConfig_SetIsFullValbeTroClientAssetImport = 21392
            '21393-21410?
            usp_ProcessSalesOrderLine_UpdateOwnerClient = 21411
            '21412-?
            usp_DeleteModelGroup = 21462
            usp_DeleteModelGroupItem = 21463
            usp_GetModelGroup = 21464
            usp_GetModelGroupItem = 21465
            usp_SaveModelGroup = 21466
            usp_SaveModelGroupItem = 21467
            '21468-21507?
            usp_System_GetConfig_SMSAlertRecipientList = 21508
            usp_System_GetErrorLog_SQLTimeoutAlertText = 21509
            usp_System_GetErrorLog_SQLTimeoutList = 21510
            '21511-21523?
            usp_GetCalcStockLocation_StockAnalysis = 21524
            usp_ProcessCalcStockLocation_StockAnalysisRefresh = 21525
            '21526-21528?
            usp_DeleteClientPrice = 21529
            usp_DeleteDispatchLoadOrder = 21530
            usp_DeleteVATRate = 21531
            usp_GetClientPrice = 21532
            usp_GetDispatchLoadOrder = 21533
            usp_GetHazardGroup = 21534
            usp_GetInvoiceLineType = 21535
            usp_GetSmartMeterGroup = 21536
            usp_GetVATRate = 21537
            usp_GetVATType = 21538
            usp_SaveClientPrice = 21539
            usp_SaveDispatchLoadOrder = 21540
            usp_SaveVATRate = 21541
            usp_GetClientPrice_List = 21542
            usp_GetInvoiceLineType_List = 21543
            usp_GetClientPriceItem = 21544
            '21545?
            usp_SaveClientPriceItem = 21546
            '21547-21548?
            usp_ProcessStocktakeStockLocation_HandlingUnit = 21549
            '21550-21553?
            usp_System_GetConfig_UpdateScript = 21554
            usp_System_GetRemoteServer_UpdateScript = 21555
            '21556-21571?
            usp_DeleteClientPriceItem = 21572
            usp_GetInvoiceLineType_SimpleList = 21573
            '21574-21584?
            usp_GetNominalCode = 21585
            usp_SaveNominalCode = 21586
            usp_DeleteNominalCode = 21587
            '21588?
            usp_System_GetDBScheduleJob_IsBlackOutTime = 21589
            '21590-21607?
            usp_GetClientInvoiceLineType_GridList = 21608
            usp_ProcessClientInvoiceLineType_IsSelected = 21609
            '21610?
            usp_GetClientPrice_SimpleList = 21611
            usp_GetClientSIMIMEI_InvalidImport = 21612
            usp_ProcessClientSIMIMEIImport_Delete = 21613
            usp_ProcessClientSIMIMEIImport_DeleteInvalid = 21614
            '21615?
            usp_ProcessClientSIMIMEIImport_Validate = 21616
            usp_GetClientSIMIMEI = 21617
            usp_ProcessClientSIMIMEI_Commit = 21618
            usp_GetClientSIMIMEI_ValidImport = 21619
            '21620-21624?
            usp_Permissions_GetDBUserRole_InvalidSQLRole = 21625
            usp_Permissions_GetDBUserRole_MissingSQLRole = 21626
            '21627-21648?
            usp_GetInvoiceFrequency = 21649
            usp_GetClientPriceItem_FuturePriceCount = 21650
            usp_ProcessClientPriceItem_Increment = 21651
            '21652-21655?
            usp_DeleteClientPriceReview = 21656
            usp_GetClientPriceReview = 21657
            usp_SaveClientPriceReview = 21658
            usp_GetClientPriceReview_List = 21659
            usp_GetClientPriceReviewStatus = 21660
            '21661-21664?
            usp_DeleteClientSIMIMEI = 21665
            usp_GetClientInvoiceLine = 21666
            usp_GetClientInvoiceLine_Summary = 21667
            usp_ProcessClientInvoiceLine_ClientPriceRefresh = 21668
            usp_ProcessClientInvoiceLine_Refresh = 21669
            '21670-21680?
            usp_DeleteClientInvoiceGroup = 21681
            usp_GetClientInvoiceGroup = 21682
            usp_GetClientInvoiceGroupType = 21683
            usp_SaveClientInvoiceGroup = 21684
            usp_GetClientPriceReview_FullList = 21686
            usp_ProcessClientInvoice_Refresh = 21688
            '21689-21695?
            usp_GetClientInvoice = 21696
            usp_GetClientInvoice_List = 21697
            usp_SaveClientInvoice = 21698
            usp_GetInvoiceType = 21699
            usp_GetClientInvoiceStatus = 21700
            '21701-21701?
            usp_GetClientInvoice_Search = 21702
            '21703-21724?
            usp_ProcessClientInvoice_AddSeparate = 21725
            '21726-21735?
            usp_Permissions_GetDBUser_IsTwoFactorAuthenticatorEmailPending = 21736
            usp_Permissions_GetTwoFactorDevice = 21737
            usp_Permissions_ProcessDBUser_TwoFactorAccessCode = 21738
            usp_Permissions_ProcessDBUser_TwoFactorAccessCodeRequest = 21739
            usp_Permissions_ProcessDBUser_TwoFactorAuthenticatorEmailSent = 21740
            usp_Permissions_ProcessDBUser_TwoFactorAuthenticatorRequest = 21741
            usp_System_ProcessTwoFactorDevice_Overnight = 21742
            '21743-21770?
            usp_Permissions_GetTwoFactorType = 21771
            '21772-21835?
            usp_ProcessClientInvoice_AddInvoiceGroup = 21836
            usp_ProcessClientInvoice_CalcTotals = 21837
            '21838-21847?
            usp_GetClientTypeItem_GridList = 21848
            usp_ProcessClientTypeItem_IsSelected = 21849
            usp_ProcessSalesOrder_Overnight = 21850
            usp_ProcessSalesOrderMode_Overnight = 21851
            usp_ProcessStockLocation_Overnight = 21852
            '21853-21864?
            usp_DeleteReturnReason = 21865
            usp_GetReturnReason = 21866
            usp_SaveReturnReason = 21867
            '21868-21884?
            usp_ProcessStockLocation_StockCageMixedAsset = 21885 'NEW
            '21886-21889?
            usp_GetConveyorLane = 21890
            '21891-21892?
            usp_ProcessConveyorOutput_Refresh = 21893
            '21894-21899?
            usp_SaveConveyorLaneOwnerClient = 21900
            '21901-21905?
            usp_ProcessConveyorLane_ByAssetSerialNo = 21906
            '21907-21911?
            usp_GetConveyorLaneOwnerClient = 21912
            usp_DeleteConveyorLaneOwnerClient = 21913
            '21914-21914?
            usp_GetConveyorOutput = 21915
            usp_SaveConveyorOutput = 21916
            '21917-21918?
            usp_GetConveyorMode = 21919
            usp_ProcessConfig_ConveyorModeID = 21920
            usp_GetConfig_ConveyorMode = 21921
            usp_GetConveyorOutput_StockCageStockLocationName = 21922
            '21923-21924?
            usp_GetConveyorAsset = 21925
            usp_GetConveyorAsset_List = 21926
            usp_GetConveyorStatus = 21927
            usp_SaveConveyorLane = 21928
            usp_GetConveyorLane_List = 21929
            usp_GetAsset_SimpleSearch = 21930
            usp_DeleteAssetInstance = 21932
            '21933-21939?
            usp_ProcessSalesOrderLine_AssetServiceItemCalcTotals = 21940
            usp_ProcessSalesOrderLine_AssetSerialNo = 21941
            '21942-21943?
            usp_GetAsset_DispatchOrderProcessing = 21944
            '21945-21947?
            usp_GetAssetInstance = 21948
            usp_ProcessAssetInstance_UpdateReverseRepairYNAnswerID = 21949
            '21950-21955?
            usp_System_ProcessConfig_AzureLevelElevatedDateTime = 21956
            '21957-21970?
            usp_GetAsset_StocktakeSimpleSearch = 21971
            '21972-21977?
            usp_DeleteAssetPreCheckIn = 21978
            usp_DeleteAssetPreCheckInItem = 21979
            usp_GetAssetPreCheckIn = 21980
            usp_GetAssetPreCheckInItem = 21981
            usp_SaveAssetPreCheckIn = 21982
            usp_SaveAssetPreCheckInItem = 21983
            '21984-21984?
            usp_GetAssetPreCheckIn_List = 21985
            usp_GetAssetPreCheckInItem_List = 21986
            ''' <summary>
            ''' After usp_GetAssetPreCheckInItem_List (21986) the numbers jump to 22010 with no
            ''' marker for 21987 to 22009.
            ''' </summary>
            usp_GetCalcInStockAsset = 22010
            usp_ProcessCalcInStockAsset_Refresh = 22011
            usp_System_GetEventLog_InProgressList = 22012
            usp_GetClientInvoiceLine_ReportList = 22013
            '22014-22064?
            usp_GetMovement_CheckInMovedFromConveyorList = 22065
            '22066-22067?
            usp_Permissions_ProcessDBUser_AdminPasswordResetRequest = 22068
            '22069-22080?
            usp_GetConveyorOutput_ByStockCageStockLocationID = 22081
            '22082-22083?
            usp_GetStocktakeStockLocation_DispatchPalletList = 22084
            usp_SaveStocktakeStockLocation_DispatchPallet = 22085
            usp_GetMovement_CheckInMovedFromConveyorWebList = 22090
            '22091-22092?
            usp_GetUndoRepatAssetAction_InvalidImport = 22093
            usp_GetUndoRepatAssetAction_ValidImport = 22094
            usp_ProcessUndoRepatAssetAction_Commit = 22095
            usp_ProcessUndoRepatAssetActionImport_Delete = 22096
            usp_ProcessUndoRepatAssetActionImport_DeleteInvalid = 22097
            usp_ProcessUndoRepatAssetActionImport_Validate = 22098
            '22099-22100?
            usp_GetStockLocation_CheckInArea = 22101
            usp_GetStocktakeAsset_WebList = 22102
            usp_GetConfig_ConveyorWebDetails = 22103
            usp_GetMovement_DispatchOrderProcessedWebList = 22104
            '22105?
            usp_GetSalesOrderLine_MoreWorkReq = 22106
            '22107-22108?
            usp_ProcessSalesOrderLine_ClearConveyor = 22109
            usp_GetStockLocationMovement_ReportList = 22110
            usp_GetStockLocationMovement_ItemStockLocationList = 22111
            usp_GetStockLocationMovement_PickListList = 22112
            '22113-22153?
            usp_GetStockLocation_DispatchPalletLabel = 22154
            usp_GetStockLocation_DeliveryPalletLabel = 22155
            usp_GetStockLocation_StockCageLabel = 22156
            usp_GetStockLocation_HandlingUnitLabel = 22157
            '22158-22162?
            usp_GetClient_ImportCount = 22163
            usp_DeleteClientInvoiceCreditLine = 22164
            usp_DeleteClientInvoiceDebitLine = 22165
            usp_DeleteDebitCreditInvoiceLineType = 22166
            usp_GetClientInvoiceCreditLine = 22167
            usp_GetClientInvoiceDebitLine = 22168
            usp_GetDebitCreditInvoiceLineType = 22169
            usp_SaveClientInvoiceCreditLine = 22170
            usp_SaveClientInvoiceDebitLine = 22171
            usp_SaveDebitCreditInvoiceLineType = 22172
            usp_SaveDebitCreditInvoiceLineType_SortOrder = 22173
            usp_GetUndoDispatchApproval_InvalidImport = 22174
            usp_GetUndoDispatchApproval_ValidImport = 22175
            usp_ProcessUndoDispatchApproval_Commit = 22176
            usp_ProcessUndoDispatchApprovalImport_Delete = 22177
            usp_ProcessUndoDispatchApprovalImport_DeleteInvalid = 22178
            usp_ProcessUndoDispatchApprovalImport_Validate = 22179
            '22180?
            usp_DeleteClientInvoiceQuery = 22181
            '22182?
            usp_GetClientInvoiceQuery = 22183
            usp_GetClientInvoiceQuery_List = 22184
            '22185-22186?
            usp_SaveClientInvoiceFile = 22187
            usp_SaveClientInvoiceQuery = 22188
            usp_GetDebitCreditInvoiceLineType_List = 22189
            '22190?
            usp_GetClientInvoiceDebitLine_List = 22191
            '22192?
            usp_GetClientInvoiceCreditLine_List = 22193
            usp_GetDebitCreditInvoiceLineType_SimpleList = 22194
            '22195-22207?
            usp_GetClientInvoiceSummaryLine = 22208
            '22209?
            usp_ProcessClientInvoice_AddManual = 22210
            '22211-22218?
            usp_ProcessClientInvoice_InvoiceSent = 22219
            usp_ProcessClientInvoice_StatementApproved = 22220
            '22221?
            usp_ProcessClientInvoice_StatementConfirmed = 22222
            '22223-22248?
            usp_GetClientInvoiceEmail = 22249
            usp_GetContact_StatementApprovalContactList = 22250
            '22251?
            usp_SaveClientInvoiceEmail = 22252
            '22253-22261?
            usp_GetSIMIMEI_RecoveryList = 22262
            '22263?
            usp_GetClientInvoiceLine_AssetActivity = 22264
            usp_GetClientInvoiceLine_AssetStorage = 22265
            usp_GetClientInvoiceLine_CostPlusTransport = 22266
            '22267?
            usp_GetClientInvoiceLine_MonthlyFee = 22268
            usp_GetClientInvoiceLine_PalletStorage = 22269
            '22270-22273?
            usp_GetClientInvoiceSummaryLine_FullList = 22274
            '22275-22292?
            usp_ProcessClientInvoiceNominalBreakdown_Refresh = 22293 'NEW
            usp_GetClientInvoiceNominalBreakdown = 22294 'NEW
            '22295-22296?
            usp_GetClientInvoiceSummaryLine_SimpleList = 22297
            usp_GetClientInvoice_EmailList = 22298
            usp_ProcessAssetStatusHistory_Refresh = 22299
            usp_GetClientInvoiceSummaryLine_PendingList = 22300
            '22301-22312?
            usp_GetClientInvoice_InvoiceWebList = 22313
            usp_GetClientInvoice_StatementWebList = 22314
            '22315-22316?
            usp_ProcessSalesOrderLine_SalesOrderLineInvoiceStatusID = 22317
            '22318-22325?
            usp_GetContact_InvoiceRecipientList = 22326
            '22327-22352?
            usp_GetClientInvoiceJournal = 22353
            '22354-22375?
            usp_GetSalesOrderLine_LastCheckedIn = 22376
            '22377-22407?
            usp_GetApprovalMethod = 22408
            '22409-22411?
            usp_GetContact_SimpleList = 22412
            usp_DeleteClientInvoiceFile = 22413
            usp_DeleteClientInvoiceQueryFile = 22414
            usp_GetClientInvoiceQueryFile = 22415
            usp_SaveClientInvoiceQueryFile = 22416
            '22417?
            usp_GetClientInvoiceFile = 22418
            '22419?
            usp_GetClientInvoiceFile_WebList = 22420
            '22421-22422?
            usp_Permissions_GetDBUser_Options = 22423
            '22424-22434?
            usp_GetClientInvoiceLine_TonneDestroyed = 22435
            '22436-22454?
            usp_Permissions_GetDBUser_DALSecurity = 22455
            usp_System_GetConfig_MainStatus = 22456
            '22457-22475?
            usp_ProcessAssetType_MergeDuplicate = 22476
            '22477-22482?
            usp_GetClientInvoiceLine_ExportList = 22483
            '22484?
            usp_GetStockLocation_StockCageSearch = 22485
            '22486?
            usp_ProcessDispatchOrder_IsUpdated = 22487
            '22488-22502?
            usp_ProcessClientInvoiceLine_CalcAssetStorageRefresh = 22503
            '22504-22510?
            usp_GetAssetPreCheckInItem_FullList = 22511
            usp_GetAssetPreCheckInItem_SummaryList = 22512
            usp_GetAssetPreCheckInStatus = 22513
            usp_GetAssetPreCheckInItem_ExportList = 22514
            '22515-22522?
            usp_GetSalesOrder_Add = 22523
            '22524?
            usp_GetConsignmentClient_RepatAssetDecisionInProgress = 22525
            usp_GetSalesOrderLine_CheckedInWebList = 22526
            '22527-22527?
            usp_GetAssetPreCheckInItem_Search = 22528
            '22529-22540?
            usp_GetModelGroup_SimpleList = 22541
            '22542-22547?
            usp_GetFileRef_FileStorageList = 22548
            '22549-22550?
            usp_ProcessClientInvoice_StatementCancelled = 22551
            '22552-22553?
            usp_GetAssetType_SimpleList = 22554
            usp_GetWorkflowType = 22555
            '22556-22562?
            usp_ProcessAssetEvent_Refresh = 22563
            usp_GetAssetEvent = 22564
            '22565?
            usp_GetDestructionApproval_InvalidImport = 22566
            usp_GetDestructionApproval_ValidImport = 22567
            usp_ProcessDestructionApproval_Commit = 22568
            usp_ProcessDestructionApprovalImport_Delete = 22569
            usp_ProcessDestructionApprovalImport_DeleteInvalid = 22570
            usp_ProcessDestructionApprovalImport_Validate = 22571
            '22572-22579?
            usp_DeleteClientInvoice = 22580
            usp_GetSalesOrderLine_WebAuditTrail = 22581
            usp_GetClientInvoice_Web = 22582
            usp_GetDispatchOrder_ByDispatchLoadID = 22583
            usp_ProcessDispatchOrder_Complete = 22584
            '22585-22591
            usp_System_ProcessConfig_AssetEventFromDateTime = 22592
            ''' <summary>
            ''' The last pair, AssetEventFromDateTime 22592 and AssetEventToDateTime 22593, shares
            ''' the AssetEvent word with usp_ProcessAssetEvent_Refresh (22563) and usp_GetAssetEvent
            ''' (22564), and with the job definitions ExecProcAssetEventRefresh 788 and
            ''' CustomAssetEventReportGenerator 789.
            ''' </summary>
            usp_System_ProcessConfig_AssetEventToDateTime = 22593
        End Enum

        ''' <summary>
        ''' Each name is a DBScheduleJobDef name followed by a suffix that runs together the middle
        ''' and last parts of a DBDatabase name: FileCheckerdrgserverGALROREN pairs with
        ''' GALROREN_drgserver_GALROREN = 168. The numbers have no arithmetic link to the definition
        ''' numbers. FileChecker is 88 in DBScheduleJobDef, while its jobs here run from
        ''' FileCheckerDRGTEST = 1022 to FileCheckerdrgthntestserverDRGTHNTEST = 2746. Values rise
        ''' strictly from top to bottom, ending at 2977, and none repeats; VB would accept a repeat
        ''' silently. The blocks from ClientInvoiceCalcTotals (2804) onward give each definition
        ''' eight consecutive numbers in one suffix order: drgserverGALROREN, DRGTEST, DRGQA,
        ''' drgtestserverDRGTEST, DRGTHNTEST, DRGTHNQA, drgthnserverDRGTHN,
        ''' drgthntestserverDRGTHNTEST. For example, AssetEventRefresh takes 2961 to 2968.
        ''' </summary>
        Public Enum DBScheduleJob
            'DRGTEST - SERVER4SQL2019

            'SECURITY REFRESH - SERVER4SQL2019
            SecurityRefreshDRGTEST = 1020

            'FILE CHECKER - SERVER4SQL2019
            FileCheckerDRGTEST = 1022
            ''' <summary>
            ''' FileCheckerDRGTEST 1022 and FileCheckerDRGQA 1033 are 11 apart with no member
            ''' between, while SecurityRefreshDRGTEST 1020 and SecurityRefreshDRGQA 1034 are 14
            ''' apart. No fixed step leads from one suffix to another in these early blocks.
            ''' </summary>
            FileCheckerDRGQA = 1033

            'SECURITY REFRESH - SERVER4SQL2019
            SecurityRefreshDRGQA = 1034

            'DRGTESTSERVER DRGTEST 
            'EXEC PROC REFRESH INDEXES
            ExecProcRefreshIndexesdrgtestserverDRGTEST = 1036

            'EXEC PROC ERROR LOG RETRY
            ExecProcErrorLogRetrydrgtestserverDRGTEST = 1038

            'SECURITY REFRESH - drgtestserver
            SecurityRefreshdrgtestserverDRGTEST = 1039

            'FILE CHECKER - drgtestserver
            FileCheckerdrgtestserverDRGTEST = 1043

            'DRGSERVER GALROREN
            'EXEC PROC REFRESH INDEXES
            ExecProcRefreshIndexesdrgserverGALROREN = 1125

            'EXEC PROC ERROR LOG RETRY
            ExecProcErrorLogRetrydrgserverGALROREN = 1127

            'SECURITY REFRESH - drgserver
            SecurityRefreshdrgserverGALROREN = 1128

            'FILE CHECKER - drgserver
            FileCheckerdrgserverGALROREN = 1130

            'EXEC SalesOrderLine OVERNIGHT - drgserver
            ExecProcSalesOrderLineOvernightdrgserverGALROREN = 1227

            'EXEC SalesOrderLine OVERNIGHT - drgtestserver
            ExecProcSalesOrderLineOvernightdrgtestserverDRGTEST = 1228

            'DELETE ORPHAN FILE REFS - drgserver
            DeleteOrphanFileRefsdrgserverGALROREN = 1246

            'DELETE ORPHAN FILE REFS - drgtestserver
            DeleteOrphanFileRefsdrgtestserverDRGTEST = 1247

            'DELETE ORPHAN FILE REFS - SERVER4SQL2019
            DeleteOrphanFileRefsDRGTEST = 1248
            ''' <summary>
            ''' This block runs drgserverGALROREN 1246, drgtestserverDRGTEST 1247, DRGTEST 1248 and
            ''' DRGQA 1249. That suffix order differs from the later four- and eight-member blocks,
            ''' so the position in a block does not tell the suffix.
            ''' </summary>
            DeleteOrphanFileRefsDRGQA = 1249

            'CUSTOM CLIENT REPORTS - SERVER4SQL
            CustomClientReportGeneratorDRGTEST = 1250

            'CUSTOM CLIENT REPORTS - SERVER3SQL - drgserver
            CustomClientReportGeneratordrgserverGALROREN = 1251

            'CUSTOM CLIENT REPORTS - SERVER3SQL - drgtestserver
            CustomClientReportGeneratordrgtestserverDRGTEST = 1252

            'EXEC PROC DESTRUCTION CERTIFICATE GENERATE - drgserver/drgtestserver
            ExecProcDestructionCertificateGeneratedrgserverGALROREN = 1281
            ExecProcDestructionCertificateGeneratedrgtestserverDRGTEST = 1282

            'CUSTOM DESTRUCTION CERT FILE GENERATE - SERVER4SQL2019 - drgserver
            CustomDestructionCertificateFileGeneratedrgserverGALROREN = 1291

            'CUSTOM DESTRUCTION CERT FILE GENERATE - SERVER4SQL2019
            CustomDestructionCertificateFileGenerateDRGTEST = 1292

            'CUSTOM DESTRUCTION CERT FILE GENERATE - SERVER3SQL - drgtestserver
            CustomDestructionCertificateFileGeneratedrgtestserverDRGTEST = 1293

            'Exec Proc Refresh - DRGSERVER GALROREN
            ExecProcAssetRefreshdrgserverGALROREN = 1295
            ExecProcSalesOrderRefreshdrgserverGALROREN = 1296
            ExecProcSalesOrderLineCheckedInRefreshdrgserverGALROREN = 1297
            ExecProcSalesOrderLineOperativeProcessingRefreshdrgserverGALROREN = 1298
            ExecProcSalesOrderLineProcessingRefreshdrgserverGALROREN = 1299

            'Exec Proc Refresh - SERVER4SQL2019
            ExecProcAssetRefreshDRGTEST = 1300
            ExecProcSalesOrderRefreshDRGTEST = 1301
            ExecProcSalesOrderLineCheckedInRefreshDRGTEST = 1302
            ExecProcSalesOrderLineOperativeProcessingRefreshDRGTEST = 1303
            ExecProcSalesOrderLineProcessingRefreshDRGTEST = 1304

            'Asset Service Item - SERVER4SQL2019
            ExecProcAssetServiceItemCodeAndFailureRefreshDRGTEST = 1335

            'Asset Service Item - DRGSERVER
            ExecProcAssetServiceItemCodeAndFailureRefreshdrgserverGALROREN = 1336

            ' Import Custom Client Asset - SERVER4SQL2019
            CustomClientAssetImportValidateDRGTEST = 1338

            'Exec Proc Refresh - SERVER3SQL - drgtestserver
            ExecProcAssetRefreshdrgtestserverDRGTEST = 1340
            ExecProcSalesOrderRefreshdrgtestserverDRGTEST = 1341
            ExecProcSalesOrderLineCheckedInRefreshdrgtestserverDRGTEST = 1342
            ''' <summary>
            ''' Here ProcessingRefresh (1343) comes before OperativeProcessingRefresh (1344). The
            ''' drgserverGALROREN block (1298, 1299) and the DRGTEST block (1303, 1304) have the
            ''' reverse order. ExecProcAssetRefresh + 3 is therefore OperativeProcessing in those
            ''' two blocks (1298, 1303) but Processing here (1343).
            ''' </summary>
            ExecProcSalesOrderLineProcessingRefreshdrgtestserverDRGTEST = 1343
            ExecProcSalesOrderLineOperativeProcessingRefreshdrgtestserverDRGTEST = 1344

            'Asset Service Item - SERVER3SQL - drgtestserver
            ExecProcAssetServiceItemCodeAndFailureRefreshdrgtestserverDRGTEST = 1345

            ' Import Custom Client Asset - DRGSERVER
            CustomClientAssetImportValidatedrgserverGALROREN = 1346

            ' Import Custom Client Asset - SERVER3SQL - drgtestserver
            CustomClientAssetImportValidatedrgtestserverDRGTEST = 1347

            ' Import Custom Sales Order Line - SERVER4SQL2019 - GALROREN TEST
            CustomSalesOrderLineValidateDRGTEST = 1372

            ' Import Custom Sales Order Line - SERVER3SQL
            CustomSalesOrderLineValidatedrgserverGALROREN = 1373
            CustomSalesOrderLineValidatedrgtestserverDRGTEST = 1374

            ' Import Custom Sales Order Line File - SERVER4SQL2019 - GALROREN TEST
            CustomAssetCheckInFileImportDRGTEST = 1380

            ' Import Custom Sales Order Line File - SERVER3SQL - drgserver
            CustomAssetCheckInFileImportdrgserverGALROREN = 1381

            ' Import Custom Sales Order Line File - SERVER3SQL - drgtestserver
            CustomAssetCheckInFileImportdrgtestserverDRGTEST = 1382

            '*********************************** All overnight stored procs...

            '***Error Log
            ExecProcErrorLogOvernightdrgtestserverDRGTEST = 1538
            ''' <summary>
            ''' The overnight jobs from 1538 to 1567 come as pairs starting every fourth number:
            ''' drgtestserverDRGTEST first, then drgserverGALROREN one higher (1538 and 1539, 1542
            ''' and 1543, up to 1566 and 1567). The two numbers after each pair are unused. 1570 and
            ''' 1574 have only the drgtestserver job.
            ''' </summary>
            ExecProcErrorLogOvernightdrgserverGALROREN = 1539

            '***Event Log
            ExecProcEventLogOvernightdrgtestserverDRGTEST = 1542
            ExecProcEventLogOvernightdrgserverGALROREN = 1543

            '***LoginSession
            ExecProcLoginSessionOvernightdrgtestserverDRGTEST = 1546
            ExecProcLoginSessionOvernightdrgserverGALROREN = 1547

            '***SalesOrderLine
            'CalcTotals
            ExecProcSalesOrderLineCalcTotalsdrgtestserverDRGTEST = 1550
            ExecProcSalesOrderLineCalcTotalsdrgserverGALROREN = 1551
            'AssetReportStatusID
            ExecProcSalesOrderLineAssetReportStatusIDdrgtestserverDRGTEST = 1554
            ExecProcSalesOrderLineAssetReportStatusIDdrgserverGALROREN = 1555

            '***Asset Storage
            ExecProcAssetStorageAutodrgtestserverDRGTEST = 1558
            ExecProcAssetStorageAutodrgserverGALROREN = 1559

            '***Address Delete Orphans
            ExecProcAddressDeleteOrphansdrgtestserverDRGTEST = 1562
            ExecProcAddressDeleteOrphansdrgserverGALROREN = 1563

            '***SalesOrderLine
            'OperativeProcessingCalc
            ExecProcSalesOrderLineOperativeProcessingCalcdrgtestserverDRGTEST = 1566
            ExecProcSalesOrderLineOperativeProcessingCalcdrgserverGALROREN = 1567

            '***SalesOrderMode
            'Overnight
            ExecProcSalesOrderModeOvernightdrgtestserverDRGTEST = 1570
            '***SalesOrder
            'Overnight
            ExecProcSalesOrderOvernightdrgtestserverDRGTEST = 1574

            'DRGQA - SERVER4SQL2019
            'CUSTOM CLIENT REPORTS
            CustomClientReportGeneratorDRGQA = 1701

            'Custom destruction certificate generate
            CustomDestructionCertificateFileGenerateDRGQA = 1704

            'Import Custom Client Asset
            CustomClientAssetImportValidateDRGQA = 1705

            ' Import Custom Sales Order Line QA
            CustomSalesOrderLineValidateDRGQA = 1706

            ' Import Custom Sales Order Line File - QA
            CustomAssetCheckInFileImportDRGQA = 1707

            'Refresh Indexes
            ExecProcRefreshIndexesDRGTEST = 1724
            ''' <summary>
            ''' From 1724 the DRGTEST and DRGQA jobs come as consecutive pairs with DRGTEST first:
            ''' 1724 to 1727, 1734 to 1742 and 1785 to 1804. Adding 1 to a DRGTEST job in these runs
            ''' gives its DRGQA job; for example, ExecProcAssetStorageAutoDRGTEST 1795 + 1 =
            ''' ExecProcAssetStorageAutoDRGQA 1796.
            ''' </summary>
            ExecProcRefreshIndexesDRGQA = 1725

            ' Exec Proc Error Log Retry - SERVER4SQL
            ExecProcErrorLogRetryDRGTEST = 1726
            ExecProcErrorLogRetryDRGQA = 1727

            ' SalesOrderLine Overnight
            ExecProcSalesOrderLineOvernightDRGTEST = 1734
            ExecProcSalesOrderLineOvernightDRGQA = 1735

            'DESTRUCTION CERTIFICATE GENERATE
            ExecProcDestructionCertificateGenerateDRGTEST = 1736
            ExecProcDestructionCertificateGenerateDRGQA = 1737

            'Exec Proc Refresh
            ExecProcAssetRefreshDRGQA = 1738
            ExecProcSalesOrderRefreshDRGQA = 1739
            ExecProcSalesOrderLineCheckedInRefreshDRGQA = 1740
            ExecProcSalesOrderLineOperativeProcessingRefreshDRGQA = 1741
            ExecProcSalesOrderLineProcessingRefreshDRGQA = 1742

            'Asset Service Item
            ExecProcAssetServiceItemCodeAndFailureRefreshDRGQA = 1745

            '***New Overnights
            'Error Log
            ExecProcErrorLogOvernightDRGTEST = 1785
            ExecProcErrorLogOvernightDRGQA = 1786

            'EventLog
            ExecProcEventLogOvernightDRGTEST = 1787
            ExecProcEventLogOvernightDRGQA = 1788

            'LoginSession
            ExecProcLoginSessionOvernightDRGTEST = 1789
            ExecProcLoginSessionOvernightDRGQA = 1790

            'SalesOrderLineCalcTotals
            '  DRGTEST
            ExecProcSalesOrderLineCalcTotalsDRGTEST = 1791
            '  DRGQA
            ExecProcSalesOrderLineCalcTotalsDRGQA = 1792

            'SalesOrderLineAssetReportStatusID
            '  DRGTEST
            ExecProcSalesOrderLineAssetReportStatusIDDRGTEST = 1793
            '  DRGQA
            ExecProcSalesOrderLineAssetReportStatusIDDRGQA = 1794

            'Asset Storage
            '  DRGTEST
            ExecProcAssetStorageAutoDRGTEST = 1795
            '  DRGQA
            ExecProcAssetStorageAutoDRGQA = 1796

            'Address Delete Orphans
            '  DRGTEST
            ExecProcAddressDeleteOrphansDRGTEST = 1797
            '  DRGQA
            ExecProcAddressDeleteOrphansDRGQA = 1798

            'SalesOrderLine
            'OperativeProcessingCalc
            '  DRGTEST
            ExecProcSalesOrderLineOperativeProcessingCalcDRGTEST = 1799
            '  DRGQA
            ExecProcSalesOrderLineOperativeProcessingCalcDRGQA = 1800

            'SalesOrderMode
            'Overnight
            '  DRGTEST
            ExecProcSalesOrderModeOvernightDRGTEST = 1801
            '  DRGQA
            ExecProcSalesOrderModeOvernightDRGQA = 1802

            'SalesOrder Overnight
            '  DRGTEST
            ExecProcSalesOrderOvernightDRGTEST = 1803
            '  DRGQA
            ExecProcSalesOrderOvernightDRGQA = 1804

            'Import Custom Stock Location - DRGSERVER
            CustomStockLocationValidatedrgserverGALROREN = 1908

            'Import Custom Stock Location
            CustomStockLocationValidateDRGTEST = 1909
            CustomStockLocationValidateDRGQA = 1910

            'Import Custom Stock Location - drgtestserver
            CustomStockLocationValidatedrgtestserverDRGTEST = 1911

            'Overnight - drgserver
            ExecProcOvernightdrgserverGALROREN = 1923

            'Overnight - DRGTEST
            ExecProcOvernightDRGTEST = 1924

            'Overnight - DRGQA
            ExecProcOvernightDRGQA = 1925

            'Overnight - drgtestserver
            ExecProcOvernightdrgtestserverDRGTEST = 1926

            'SalesOrderLineCalcSuggestedServiceContractID - Custom
            ExecProcSalesOrderLineCalcSuggestedServiceContractIDdrgserverGALROREN = 2039
            ''' <summary>
            ''' From 1908 most four-member blocks run drgserverGALROREN, DRGTEST, DRGQA,
            ''' drgtestserverDRGTEST: 1908 to 1911, 1923 to 1926, 2039 to 2042, 2051 to 2054, 2191
            ''' to 2194 and 2382 to 2389 among them. StockLocationOvernight at 2111 to 2113 lacks
            ''' the first; its drgserverGALROREN job is at 2536.
            ''' </summary>
            ExecProcSalesOrderLineCalcSuggestedServiceContractIDDRGTEST = 2040
            ExecProcSalesOrderLineCalcSuggestedServiceContractIDDRGQA = 2041
            ExecProcSalesOrderLineCalcSuggestedServiceContractIDdrgtestserverDRGTEST = 2042

            'ClientAssetImportValbeTroCommit
            ExecProcClientAssetImportValbeTroCommitdrgserverGALROREN = 2051
            ExecProcClientAssetImportValbeTroCommitDRGTEST = 2052
            ExecProcClientAssetImportValbeTroCommitDRGQA = 2053
            ExecProcClientAssetImportValbeTroCommitdrgtestserverDRGTEST = 2054

            'Custom Foreign Asset Consignment Client Emailer
            CustomForeignAssetConsignmentClientEmailerdrgserverGALROREN = 2055
            'Custom Foreign Asset Originator Client Emailer
            CustomForeignAssetOriginatorClientEmailerdrgserverGALROREN = 2059


            'Custom Foreign Asset Consignment Client Emailer
            CustomForeignAssetConsignmentClientEmailerDRGTEST = 2063
            ''' <summary>
            ''' The foreign asset emailers break the four-member pattern. drgserverGALROREN has
            ''' Consignment at 2055 and Originator at 2059, with 2056 to 2058 and 2060 to 2062
            ''' unused. The other three suffixes take 2063 to 2065 for Consignment and 2066 to 2068
            ''' for Originator.
            ''' </summary>
            CustomForeignAssetConsignmentClientEmailerDRGQA = 2064
            CustomForeignAssetConsignmentClientEmailerdrgtestserverDRGTEST = 2065
            'Custom Foreign Asset Originator Client Emailer
            CustomForeignAssetOriginatorClientEmailerDRGTEST = 2066
            CustomForeignAssetOriginatorClientEmailerDRGQA = 2067
            CustomForeignAssetOriginatorClientEmailerdrgtestserverDRGTEST = 2068

            'ClientAssetImportValbeTroDelete
            ExecProcClientAssetImportValbeTroDeletedrgserverGALROREN = 2069
            ExecProcClientAssetImportValbeTroDeleteDRGTEST = 2070
            ExecProcClientAssetImportValbeTroDeleteDRGQA = 2071
            ExecProcClientAssetImportValbeTroDeletedrgtestserverDRGTEST = 2072

            'RepatAssetSuggestedOwnerEmailer
            CustomRepatAssetSuggestedOwnerEmailerdrgserverGALROREN = 2077
            CustomRepatAssetSuggestedOwnerEmailerDRGTEST = 2078
            CustomRepatAssetSuggestedOwnerEmailerDRGQA = 2079
            CustomRepatAssetSuggestedOwnerEmailerdrgtestserverDRGTEST = 2080

            'RepatAssetAllOwnersEmailer
            CustomRepatAssetAllOwnersEmailerdrgserverGALROREN = 2081
            CustomRepatAssetAllOwnersEmailerDRGTEST = 2082
            CustomRepatAssetAllOwnersEmailerDRGQA = 2083
            CustomRepatAssetAllOwnersEmailerdrgtestserverDRGTEST = 2084

            'Stocklocation Overnight
            ExecProcStockLocationOvernightDRGTEST = 2111
            ExecProcStockLocationOvernightDRGQA = 2112
            ExecProcStockLocationOvernightdrgtestserverDRGTEST = 2113

            'Asset Storage Overnight
            ExecProcAssetStorageOvernightdrgserverGALROREN = 2191
            ExecProcAssetStorageOvernightDRGTEST = 2192
            ExecProcAssetStorageOvernightDRGQA = 2193
            ExecProcAssetStorageOvernightdrgtestserverDRGTEST = 2194

            'DBUserDeleteIsNotVerified
            ExecProcDBUserDeleteIsNotVerifieddrgserverGALROREN = 2266
            ExecProcDBUserDeleteIsNotVerifiedDRGTEST = 2267
            ExecProcDBUserDeleteIsNotVerifiedDRGQA = 2268
            ExecProcDBUserDeleteIsNotVerifieddrgtestserverDRGTEST = 2269

            'Config - Set Is Full ValbeTro Client Asset Import
            ExecProcConfigSetIsFullValbeTroClientAssetImportdrgserverGALROREN = 2283
            ExecProcConfigSetIsFullValbeTroClientAssetImportDRGTEST = 2284
            ExecProcConfigSetIsFullValbeTroClientAssetImportDRGQA = 2285
            ExecProcConfigSetIsFullValbeTroClientAssetImportdrgtestserverDRGTEST = 2286

            'Config - Re Set Is Full ValbeTro Client Asset Import
            ExecProcConfigReSetIsFullValbeTroClientAssetImportdrgserverGALROREN = 2287
            ExecProcConfigReSetIsFullValbeTroClientAssetImportDRGTEST = 2288
            ExecProcConfigReSetIsFullValbeTroClientAssetImportDRGQA = 2289
            ExecProcConfigReSetIsFullValbeTroClientAssetImportdrgtestserverDRGTEST = 2290

            'SQL Timeout Alert
            SQLTimeoutAlertdrgserverGALROREN = 2303

            'CalcStockLocationStockAnalysisRefresh
            ExecProcCalcStockLocationStockAnalysisRefreshdrgserverGALROREN = 2314
            ExecProcCalcStockLocationStockAnalysisRefreshDRGTEST = 2315
            ExecProcCalcStockLocationStockAnalysisRefreshDRGQA = 2316
            ExecProcCalcStockLocationStockAnalysisRefreshdrgtestserverDRGTEST = 2317

            'Client Invoice Line Refresh
            ExecProcClientInvoiceLineRefreshdrgserverGALROREN = 2382
            ExecProcClientInvoiceLineRefreshDRGTEST = 2383
            ExecProcClientInvoiceLineRefreshDRGQA = 2384
            ExecProcClientInvoiceLineRefreshdrgtestserverDRGTEST = 2385

            'Client Invoice Line-Client-Price Refresh 
            ExecProcClientInvoiceLineClientPriceRefreshdrgserverGALROREN = 2386
            ExecProcClientInvoiceLineClientPriceRefreshDRGTEST = 2387
            ExecProcClientInvoiceLineClientPriceRefreshDRGQA = 2388
            ExecProcClientInvoiceLineClientPriceRefreshdrgtestserverDRGTEST = 2389

            '========================================================================================================================================================
            'DRGTHN NEW OBJECTS
            'Custom Jobs - KEEP ID's SAME AS GALROREN!
            CustomClientReportGeneratordrgthnserverDRGTHN = 2399
            ''' <summary>
            ''' The drgthnserverDRGTHN jobs take 2399 to 2443 in one run of 45 consecutive numbers,
            ''' grouped under the headings into custom jobs, overnight procedures, refresh
            ''' procedures, emailers, and file checker with security refresh. The DRGTHNTEST (2444
            ''' to 2488) and DRGTHNQA (2489 to 2533) runs list the same definitions in the same
            ''' order.
            ''' </summary>
            CustomDestructionCertificateFileGeneratedrgthnserverDRGTHN = 2400
            CustomClientAssetImportValidatedrgthnserverDRGTHN = 2401
            CustomSalesOrderLineValidatedrgthnserverDRGTHN = 2402
            CustomAssetCheckInFileImportdrgthnserverDRGTHN = 2403
            CustomStockLocationValidatedrgthnserverDRGTHN = 2404
            ExecProcCalcStockLocationStockAnalysisRefreshdrgthnserverDRGTHN = 2405
            ExecProcClientInvoiceLineRefreshdrgthnserverDRGTHN = 2406
            ExecProcClientInvoiceLineClientPriceRefreshdrgthnserverDRGTHN = 2407
            ExecProcClientAssetImportValbeTroDeletedrgthnserverDRGTHN = 2408
            ExecProcStockLocationOvernightdrgthnserverDRGTHN = 2409
            ExecProcAssetStorageOvernightdrgthnserverDRGTHN = 2410
            ExecProcDBUserDeleteIsNotVerifieddrgthnserverDRGTHN = 2411
            ExecProcConfigSetIsFullValbeTroClientAssetImportdrgthnserverDRGTHN = 2412
            ExecProcConfigReSetIsFullValbeTroClientAssetImportdrgthnserverDRGTHN = 2413

            'Execute Overnight Stored Procedures
            ExecProcSalesOrderLineOperativeProcessingCalcdrgthnserverDRGTHN = 2414
            ExecProcSalesOrderModeOvernightdrgthnserverDRGTHN = 2415
            ExecProcSalesOrderOvernightdrgthnserverDRGTHN = 2416
            ExecProcOvernightdrgthnserverDRGTHN = 2417
            ExecProcSalesOrderLineCalcSuggestedServiceContractIDdrgthnserverDRGTHN = 2418
            ExecProcClientAssetImportValbeTroCommitdrgthnserverDRGTHN = 2419
            ExecProcEventLogOvernightdrgthnserverDRGTHN = 2420
            ExecProcLoginSessionOvernightdrgthnserverDRGTHN = 2421
            ExecProcSalesOrderLineCalcTotalsdrgthnserverDRGTHN = 2422
            ExecProcSalesOrderLineAssetReportStatusIDdrgthnserverDRGTHN = 2423
            ExecProcAssetStorageAutodrgthnserverDRGTHN = 2424
            ExecProcAddressDeleteOrphansdrgthnserverDRGTHN = 2425

            'Refresh stored procedures
            ExecProcSalesOrderRefreshdrgthnserverDRGTHN = 2426
            ExecProcSalesOrderLineCheckedInRefreshdrgthnserverDRGTHN = 2427
            ExecProcSalesOrderLineOperativeProcessingRefreshdrgthnserverDRGTHN = 2428
            ExecProcSalesOrderLineProcessingRefreshdrgthnserverDRGTHN = 2429
            ExecProcAssetServiceItemCodeAndFailureRefreshdrgthnserverDRGTHN = 2430
            ExecProcErrorLogOvernightdrgthnserverDRGTHN = 2431
            DeleteOrphanFileRefsdrgthnserverDRGTHN = 2432
            ExecProcRefreshIndexesdrgthnserverDRGTHN = 2433
            ExecProcErrorLogRetrydrgthnserverDRGTHN = 2434
            ExecProcSalesOrderLineOvernightdrgthnserverDRGTHN = 2435
            ExecProcDestructionCertificateGeneratedrgthnserverDRGTHN = 2436
            ExecProcAssetRefreshdrgthnserverDRGTHN = 2437

            'Repat and Deteroration Asset Emailers
            CustomForeignAssetConsignmentClientEmailerdrgthnserverDRGTHN = 2438 'Client email
            CustomForeignAssetOriginatorClientEmailerdrgthnserverDRGTHN = 2439 'Originator email
            CustomRepatAssetSuggestedOwnerEmailerdrgthnserverDRGTHN = 2440 'Suggested owner
            CustomRepatAssetAllOwnersEmailerdrgthnserverDRGTHN = 2441 'All owners

            'File Checker and Security refresh
            FileCheckerdrgthnserverDRGTHN = 2442
            SecurityRefreshdrgthnserverDRGTHN = 2443

            'DRGTHNTEST - SERVER4SQLWorkspace
            '**************************************************************************************************************************************************
            'Custom Jobs - KEEP ID's SAME AS GALROREN!
            CustomClientReportGeneratorDRGTHNTEST = 2444
            ''' <summary>
            ''' Because the order repeats, adding 45 to a drgthnserverDRGTHN job gives the
            ''' DRGTHNTEST job of the same definition. For example,
            ''' CustomDestructionCertificateFileGeneratedrgthnserverDRGTHN 2400 + 45 =
            ''' CustomDestructionCertificateFileGenerateDRGTHNTEST 2445, and
            ''' FileCheckerdrgthnserverDRGTHN 2442 + 45 = FileCheckerDRGTHNTEST 2487.
            ''' </summary>
            CustomDestructionCertificateFileGenerateDRGTHNTEST = 2445
            CustomClientAssetImportValidateDRGTHNTEST = 2446
            CustomSalesOrderLineValidateDRGTHNTEST = 2447
            CustomAssetCheckInFileImportDRGTHNTEST = 2448
            CustomStockLocationValidateDRGTHNTEST = 2449
            ExecProcCalcStockLocationStockAnalysisRefreshDRGTHNTEST = 2450
            ExecProcClientInvoiceLineRefreshDRGTHNTEST = 2451
            ExecProcClientInvoiceLineClientPriceRefreshDRGTHNTEST = 2452
            ExecProcClientAssetImportValbeTroDeleteDRGTHNTEST = 2453
            ExecProcStockLocationOvernightDRGTHNTEST = 2454
            ExecProcAssetStorageOvernightDRGTHNTEST = 2455
            ExecProcDBUserDeleteIsNotVerifiedDRGTHNTEST = 2456
            ExecProcConfigSetIsFullValbeTroClientAssetImportDRGTHNTEST = 2457
            ExecProcConfigReSetIsFullValbeTroClientAssetImportDRGTHNTEST = 2458

            'Execute Overnight Stored Procedures
            ExecProcSalesOrderLineOperativeProcessingCalcDRGTHNTEST = 2459
            ExecProcSalesOrderModeOvernightDRGTHNTEST = 2460
            ExecProcSalesOrderOvernightDRGTHNTEST = 2461
            ExecProcOvernightDRGTHNTEST = 2462
            ExecProcSalesOrderLineCalcSuggestedServiceContractIDDRGTHNTEST = 2463
            ExecProcClientAssetImportValbeTroCommitDRGTHNTEST = 2464
            ExecProcEventLogOvernightDRGTHNTEST = 2465
            ExecProcLoginSessionOvernightDRGTHNTEST = 2466
            ExecProcSalesOrderLineCalcTotalsDRGTHNTEST = 2467
            ExecProcSalesOrderLineAssetReportStatusIDDRGTHNTEST = 2468
            ExecProcAssetStorageAutoDRGTHNTEST = 2469
            ExecProcAddressDeleteOrphansDRGTHNTEST = 2470

            'Refresh stored procedures
            ExecProcSalesOrderRefreshDRGTHNTEST = 2471
            ExecProcSalesOrderLineCheckedInRefreshDRGTHNTEST = 2472
            ExecProcSalesOrderLineOperativeProcessingRefreshDRGTHNTEST = 2473
            ExecProcSalesOrderLineProcessingRefreshDRGTHNTEST = 2474
            ExecProcAssetServiceItemCodeAndFailureRefreshDRGTHNTEST = 2475
            ExecProcErrorLogOvernightDRGTHNTEST = 2476
            DeleteOrphanFileRefsDRGTHNTEST = 2477
            ExecProcRefreshIndexesDRGTHNTEST = 2478
            ExecProcErrorLogRetryDRGTHNTEST = 2479
            ExecProcSalesOrderLineOvernightDRGTHNTEST = 2480
            ExecProcDestructionCertificateGenerateDRGTHNTEST = 2481
            ExecProcAssetRefreshDRGTHNTEST = 2482

            'Repat and Deteroration Asset Emailers
            CustomForeignAssetConsignmentClientEmailerDRGTHNTEST = 2483 'Client email
            CustomForeignAssetOriginatorClientEmailerDRGTHNTEST = 2484 'Originator email
            CustomRepatAssetSuggestedOwnerEmailerDRGTHNTEST = 2485 'Suggested owner
            CustomRepatAssetAllOwnersEmailerDRGTHNTEST = 2486 'All owners

            'File Checker and Security refresh
            FileCheckerDRGTHNTEST = 2487
            SecurityRefreshDRGTHNTEST = 2488
            '**************************************************************************************************************************************************

            'DRGTHNQA - SERVER4SQLWorkspace
            '**************************************************************************************************************************************************
            'Custom Jobs - KEEP ID's SAME AS GALROREN!
            CustomClientReportGeneratorDRGTHNQA = 2489
            ''' <summary>
            ''' Adding 90 to a drgthnserverDRGTHN job, or 45 to a DRGTHNTEST one, gives the DRGTHNQA
            ''' job: CustomDestructionCertificateFileGeneratedrgthnserverDRGTHN 2400 + 90 = 2490
            ''' here. The run ends at SecurityRefreshDRGTHNQA 2533, and 2534 is unused before 2535.
            ''' </summary>
            CustomDestructionCertificateFileGenerateDRGTHNQA = 2490
            CustomClientAssetImportValidateDRGTHNQA = 2491
            CustomSalesOrderLineValidateDRGTHNQA = 2492
            CustomAssetCheckInFileImportDRGTHNQA = 2493
            CustomStockLocationValidateDRGTHNQA = 2494
            ExecProcCalcStockLocationStockAnalysisRefreshDRGTHNQA = 2495
            ExecProcClientInvoiceLineRefreshDRGTHNQA = 2496
            ExecProcClientInvoiceLineClientPriceRefreshDRGTHNQA = 2497
            ExecProcClientAssetImportValbeTroDeleteDRGTHNQA = 2498
            ExecProcStockLocationOvernightDRGTHNQA = 2499
            ExecProcAssetStorageOvernightDRGTHNQA = 2500
            ExecProcDBUserDeleteIsNotVerifiedDRGTHNQA = 2501
            ExecProcConfigSetIsFullValbeTroClientAssetImportDRGTHNQA = 2502
            ExecProcConfigReSetIsFullValbeTroClientAssetImportDRGTHNQA = 2503

            'Execute Overnight Stored Procedures
            ExecProcSalesOrderLineOperativeProcessingCalcDRGTHNQA = 2504
            ExecProcSalesOrderModeOvernightDRGTHNQA = 2505
            ExecProcSalesOrderOvernightDRGTHNQA = 2506
            ExecProcOvernightDRGTHNQA = 2507
            ExecProcSalesOrderLineCalcSuggestedServiceContractIDDRGTHNQA = 2508
            ExecProcClientAssetImportValbeTroCommitDRGTHNQA = 2509
            ExecProcEventLogOvernightDRGTHNQA = 2510
            ExecProcLoginSessionOvernightDRGTHNQA = 2511
            ExecProcSalesOrderLineCalcTotalsDRGTHNQA = 2512
            ExecProcSalesOrderLineAssetReportStatusIDDRGTHNQA = 2513
            ExecProcAssetStorageAutoDRGTHNQA = 2514
            ExecProcAddressDeleteOrphansDRGTHNQA = 2515

            'Refresh stored procedures
            ExecProcSalesOrderRefreshDRGTHNQA = 2516
            ExecProcSalesOrderLineCheckedInRefreshDRGTHNQA = 2517
            ExecProcSalesOrderLineOperativeProcessingRefreshDRGTHNQA = 2518
            ExecProcSalesOrderLineProcessingRefreshDRGTHNQA = 2519
            ExecProcAssetServiceItemCodeAndFailureRefreshDRGTHNQA = 2520
            ExecProcErrorLogOvernightDRGTHNQA = 2521
            DeleteOrphanFileRefsDRGTHNQA = 2522
            ExecProcRefreshIndexesDRGTHNQA = 2523
            ExecProcErrorLogRetryDRGTHNQA = 2524
            ExecProcSalesOrderLineOvernightDRGTHNQA = 2525
            ExecProcDestructionCertificateGenerateDRGTHNQA = 2526
            ExecProcAssetRefreshDRGTHNQA = 2527

            'Repat and Deteroration Asset Emailers
            CustomForeignAssetConsignmentClientEmailerDRGTHNQA = 2528 'Client email
            CustomForeignAssetOriginatorClientEmailerDRGTHNQA = 2529 'Originator email
            CustomRepatAssetSuggestedOwnerEmailerDRGTHNQA = 2530 'Suggested owner
            CustomRepatAssetAllOwnersEmailerDRGTHNQA = 2531 'All owners

            'File Checker and Security refresh
            FileCheckerDRGTHNQA = 2532
            SecurityRefreshDRGTHNQA = 2533
            '**************************************************************************************************************************************************
            ExecProcSalesOrderModeOvernightdrgserverGALROREN = 2535
            ''' <summary>
            ''' The drgserverGALROREN members of SalesOrderModeOvernight, StockLocationOvernight and
            ''' SalesOrderOvernight sit here at 2535 to 2537. That is far from the other suffixes of
            ''' the same definitions; SalesOrderOvernight, for example, is 1803 for DRGTEST and 2416
            ''' for drgthnserverDRGTHN. A job has to be found by its full name, not by its block.
            ''' </summary>
            ExecProcStockLocationOvernightdrgserverGALROREN = 2536
            ExecProcSalesOrderOvernightdrgserverGALROREN = 2537

            ''' <summary>
            ''' StockCageMixedAsset begins a seven-member order: drgserverGALROREN, DRGTEST, DRGQA,
            ''' drgtestserverDRGTEST, drgthnserverDRGTHN, DRGTHNTEST, DRGTHNQA. The same order
            ''' recurs at 2603 to 2609, 2639 to 2645, 2653 to 2659 and 2690 to 2696, while here the
            ''' first member stands apart at 2546 and 2547 to 2556 are unused. This order differs
            ''' from the eight-member blocks from 2804, which put DRGTHNTEST and DRGTHNQA before
            ''' drgthnserverDRGTHN.
            ''' </summary>
            ExecProcStockLocationStockCageMixedAssetdrgserverGALROREN = 2546
            ExecProcStockLocationStockCageMixedAssetDRGTEST = 2557
            ExecProcStockLocationStockCageMixedAssetDRGQA = 2558
            ExecProcStockLocationStockCageMixedAssetdrgtestserverDRGTEST = 2559
            ExecProcStockLocationStockCageMixedAssetdrgthnserverDRGTHN = 2560
            ExecProcStockLocationStockCageMixedAssetDRGTHNTEST = 2561
            ExecProcStockLocationStockCageMixedAssetDRGTHNQA = 2562

            'GALROREN Client Invoice Refresh
            ExecProcClientInvoiceRefreshdrgserverGALROREN = 2570
            ''' <summary>
            ''' ClientInvoiceRefresh is split under two headings: 2570 to 2573 for the first four
            ''' suffixes and 2574 to 2576 for the DRGTHN ones. Its drgthntestserverDRGTHNTEST job is
            ''' 2790, inside the block below.
            ''' </summary>
            ExecProcClientInvoiceRefreshDRGTEST = 2571
            ExecProcClientInvoiceRefreshDRGQA = 2572
            ExecProcClientInvoiceRefreshdrgtestserverDRGTEST = 2573

            'TELTANIA Client Invoice Refresh
            ExecProcClientInvoiceRefreshdrgthnserverDRGTHN = 2574
            ExecProcClientInvoiceRefreshDRGTHNTEST = 2575
            ExecProcClientInvoiceRefreshDRGTHNQA = 2576

            'Custom Jobs - KEEP ID's SAME AS GALROREN!
            ExecProcSalesOrderLineAssetServiceItemCalcTotalsdrgserverGALROREN = 2603
            ExecProcSalesOrderLineAssetServiceItemCalcTotalsDRGTEST = 2604
            ExecProcSalesOrderLineAssetServiceItemCalcTotalsDRGQA = 2605
            ExecProcSalesOrderLineAssetServiceItemCalcTotalsdrgtestserverDRGTEST = 2606
            ExecProcSalesOrderLineAssetServiceItemCalcTotalsdrgthnserverDRGTHN = 2607
            ExecProcSalesOrderLineAssetServiceItemCalcTotalsDRGTHNTEST = 2608
            ExecProcSalesOrderLineAssetServiceItemCalcTotalsDRGTHNQA = 2609

            'CalcInStockAssetRefresh
            ExecProcCalcInStockAssetRefreshdrgserverGALROREN = 2639
            ExecProcCalcInStockAssetRefreshDRGTEST = 2640
            ExecProcCalcInStockAssetRefreshDRGQA = 2641
            ExecProcCalcInStockAssetRefreshdrgtestserverDRGTEST = 2642
            ExecProcCalcInStockAssetRefreshdrgthnserverDRGTHN = 2643
            ExecProcCalcInStockAssetRefreshDRGTHNTEST = 2644
            ExecProcCalcInStockAssetRefreshDRGTHNQA = 2645

            'Custom client reports
            CustomInStockAssetReportGeneratordrgserverGALROREN = 2653
            CustomInStockAssetReportGeneratorDRGTEST = 2654
            CustomInStockAssetReportGeneratorDRGQA = 2655
            CustomInStockAssetReportGeneratordrgtestserverDRGTEST = 2656
            CustomInStockAssetReportGeneratordrgthnserverDRGTHN = 2657
            CustomInStockAssetReportGeneratorDRGTHNTEST = 2658
            CustomInStockAssetReportGeneratorDRGTHNQA = 2659

            'ConveyorOutputRefresh
            ExecProcConveyorOutputRefreshdrgserverGALROREN = 2690
            ExecProcConveyorOutputRefreshDRGTEST = 2691
            ExecProcConveyorOutputRefreshDRGQA = 2692
            ExecProcConveyorOutputRefreshdrgtestserverDRGTEST = 2693
            ExecProcConveyorOutputRefreshdrgthnserverDRGTHN = 2694
            ExecProcConveyorOutputRefreshDRGTHNTEST = 2695
            ExecProcConveyorOutputRefreshDRGTHNQA = 2696

            'TELTANIA TEST - server thndb/thntestdb
            ExecProcRefreshIndexesdrgthntestserverDRGTHNTEST = 2743
            ''' <summary>
            ''' The drgthntestserverDRGTHNTEST block (2743 to 2795) lists definitions in its own
            ''' order, starting with RefreshIndexes, ErrorLogRetry, SecurityRefresh and FileChecker.
            ''' No offset maps it to the DRGTHN run: FileChecker is 2442 there and 2746 here, while
            ''' CustomClientReportGenerator is 2399 there and 2749 here.
            ''' </summary>
            ExecProcErrorLogRetrydrgthntestserverDRGTHNTEST = 2744
            SecurityRefreshdrgthntestserverDRGTHNTEST = 2745
            FileCheckerdrgthntestserverDRGTHNTEST = 2746
            ExecProcSalesOrderLineOvernightdrgthntestserverDRGTHNTEST = 2747
            DeleteOrphanFileRefsdrgthntestserverDRGTHNTEST = 2748
            CustomClientReportGeneratordrgthntestserverDRGTHNTEST = 2749
            ExecProcDestructionCertificateGeneratedrgthntestserverDRGTHNTEST = 2750
            CustomDestructionCertificateFileGeneratedrgthntestserverDRGTHNTEST = 2751
            ExecProcAssetRefreshdrgthntestserverDRGTHNTEST = 2752
            ExecProcSalesOrderRefreshdrgthntestserverDRGTHNTEST = 2753
            ExecProcSalesOrderLineCheckedInRefreshdrgthntestserverDRGTHNTEST = 2754
            ExecProcSalesOrderLineOperativeProcessingRefreshdrgthntestserverDRGTHNTEST = 2755
            ExecProcSalesOrderLineProcessingRefreshdrgthntestserverDRGTHNTEST = 2756
            ExecProcAssetServiceItemCodeAndFailureRefreshdrgthntestserverDRGTHNTEST = 2757
            CustomClientAssetImportValidatedrgthntestserverDRGTHNTEST = 2758
            CustomSalesOrderLineValidatedrgthntestserverDRGTHNTEST = 2759
            CustomAssetCheckInFileImportdrgthntestserverDRGTHNTEST = 2760
            ExecProcErrorLogOvernightdrgthntestserverDRGTHNTEST = 2761
            ExecProcEventLogOvernightdrgthntestserverDRGTHNTEST = 2762
            ExecProcLoginSessionOvernightdrgthntestserverDRGTHNTEST = 2763
            ExecProcSalesOrderLineCalcTotalsdrgthntestserverDRGTHNTEST = 2764
            ExecProcSalesOrderLineAssetReportStatusIDdrgthntestserverDRGTHNTEST = 2765
            ExecProcAssetStorageAutodrgthntestserverDRGTHNTEST = 2766
            ExecProcAddressDeleteOrphansdrgthntestserverDRGTHNTEST = 2767
            ExecProcSalesOrderLineOperativeProcessingCalcdrgthntestserverDRGTHNTEST = 2768
            CustomStockLocationValidatedrgthntestserverDRGTHNTEST = 2769
            ExecProcOvernightdrgthntestserverDRGTHNTEST = 2770
            ExecProcSalesOrderLineCalcSuggestedServiceContractIDdrgthntestserverDRGTHNTEST = 2771
            ExecProcClientAssetImportValbeTroCommitdrgthntestserverDRGTHNTEST = 2772
            CustomForeignAssetConsignmentClientEmailerdrgthntestserverDRGTHNTEST = 2773
            CustomForeignAssetOriginatorClientEmailerdrgthntestserverDRGTHNTEST = 2774
            ExecProcClientAssetImportValbeTroDeletedrgthntestserverDRGTHNTEST = 2775
            CustomRepatAssetSuggestedOwnerEmailerdrgthntestserverDRGTHNTEST = 2776
            CustomRepatAssetAllOwnersEmailerdrgthntestserverDRGTHNTEST = 2777
            ExecProcAssetStorageOvernightdrgthntestserverDRGTHNTEST = 2778
            ExecProcDBUserDeleteIsNotVerifieddrgthntestserverDRGTHNTEST = 2779
            ExecProcConfigSetIsFullValbeTroClientAssetImportdrgthntestserverDRGTHNTEST = 2780
            ExecProcConfigReSetIsFullValbeTroClientAssetImportdrgthntestserverDRGTHNTEST = 2781
            ExecProcCalcStockLocationStockAnalysisRefreshdrgthntestserverDRGTHNTEST = 2782
            ExecProcClientInvoiceLineRefreshdrgthntestserverDRGTHNTEST = 2783
            ExecProcClientInvoiceLineClientPriceRefreshdrgthntestserverDRGTHNTEST = 2784
            ExecProcSalesOrderModeOvernightdrgthntestserverDRGTHNTEST = 2785
            ExecProcStockLocationOvernightdrgthntestserverDRGTHNTEST = 2786
            ExecProcSalesOrderOvernightdrgthntestserverDRGTHNTEST = 2787
            ExecProcStockLocationStockCageMixedAssetdrgthntestserverDRGTHNTEST = 2788
            ''' <summary>
            ''' 2789 and 2793 have no member, so this block is not contiguous; ClientInvoiceRefresh
            ''' jumps from 2788 to 2790, and CustomInStockAssetReportGenerator from 2792 to 2794.
            ''' </summary>
            ExecProcClientInvoiceRefreshdrgthntestserverDRGTHNTEST = 2790
            ExecProcSalesOrderLineAssetServiceItemCalcTotalsdrgthntestserverDRGTHNTEST = 2791
            ExecProcCalcInStockAssetRefreshdrgthntestserverDRGTHNTEST = 2792
            CustomInStockAssetReportGeneratordrgthntestserverDRGTHNTEST = 2794
            ExecProcConveyorOutputRefreshdrgthntestserverDRGTHNTEST = 2795
            '-------------------------------------------------------------------------------------------


            'ClientInvoice - Calc Totals - All servers
            ExecProcClientInvoiceCalcTotalsdrgserverGALROREN = 2804
            ExecProcClientInvoiceCalcTotalsDRGTEST = 2805
            ExecProcClientInvoiceCalcTotalsDRGQA = 2806
            ExecProcClientInvoiceCalcTotalsdrgtestserverDRGTEST = 2807
            ExecProcClientInvoiceCalcTotalsDRGTHNTEST = 2808
            ExecProcClientInvoiceCalcTotalsDRGTHNQA = 2809
            ExecProcClientInvoiceCalcTotalsdrgthnserverDRGTHN = 2810
            ExecProcClientInvoiceCalcTotalsdrgthntestserverDRGTHNTEST = 2811

            'Custom Client Invoice File Generate
            CustomClientInvoiceFileGeneratedrgserverGALROREN = 2812
            CustomClientInvoiceFileGenerateDRGTEST = 2813
            CustomClientInvoiceFileGenerateDRGQA = 2814
            CustomClientInvoiceFileGeneratedrgtestserverDRGTEST = 2815
            CustomClientInvoiceFileGenerateDRGTHNTEST = 2816
            CustomClientInvoiceFileGenerateDRGTHNQA = 2817
            CustomClientInvoiceFileGeneratedrgthnserverDRGTHN = 2818
            CustomClientInvoiceFileGeneratedrgthntestserverDRGTHNTEST = 2819

            'Custom Client Invoice Statement Approval Warning Emailer
            CustomClientInvoiceStatementApprovalWarningEmailerdrgserverGALROREN = 2824
            ''' <summary>
            ''' The eight-member blocks are not back to back. 2820 to 2823, 2840 to 2844, 2861 to
            ''' 2940 and 2949 to 2960 have no member, so a definition's block start cannot be
            ''' computed from the previous block.
            ''' </summary>
            CustomClientInvoiceStatementApprovalWarningEmailerDRGTEST = 2825
            CustomClientInvoiceStatementApprovalWarningEmailerDRGQA = 2826
            CustomClientInvoiceStatementApprovalWarningEmailerdrgtestserverDRGTEST = 2827
            CustomClientInvoiceStatementApprovalWarningEmailerDRGTHNTEST = 2828
            CustomClientInvoiceStatementApprovalWarningEmailerDRGTHNQA = 2829
            CustomClientInvoiceStatementApprovalWarningEmailerdrgthnserverDRGTHN = 2830
            CustomClientInvoiceStatementApprovalWarningEmailerdrgthntestserverDRGTHNTEST = 2831

            'Custom Client Invoice Statement Approval Exceeded Emailer
            CustomClientInvoiceStatementApprovalExceededEmailerdrgserverGALROREN = 2832
            CustomClientInvoiceStatementApprovalExceededEmailerDRGTEST = 2833
            CustomClientInvoiceStatementApprovalExceededEmailerDRGQA = 2834
            CustomClientInvoiceStatementApprovalExceededEmailerdrgtestserverDRGTEST = 2835
            CustomClientInvoiceStatementApprovalExceededEmailerDRGTHNTEST = 2836
            CustomClientInvoiceStatementApprovalExceededEmailerDRGTHNQA = 2837
            CustomClientInvoiceStatementApprovalExceededEmailerdrgthnserverDRGTHN = 2838
            CustomClientInvoiceStatementApprovalExceededEmailerdrgthntestserverDRGTHNTEST = 2839

            'Custom Client Invoice Emailer
            CustomClientInvoiceEmailerdrgserverGALROREN = 2845
            CustomClientInvoiceEmailerDRGTEST = 2846
            CustomClientInvoiceEmailerDRGQA = 2847
            CustomClientInvoiceEmailerdrgtestserverDRGTEST = 2848
            CustomClientInvoiceEmailerDRGTHNTEST = 2849
            CustomClientInvoiceEmailerDRGTHNQA = 2850
            CustomClientInvoiceEmailerdrgthnserverDRGTHN = 2851
            CustomClientInvoiceEmailerdrgthntestserverDRGTHNTEST = 2852

            'AssetStatusHistoryRefresh
            ExecProcAssetStatusHistoryRefreshdrgserverGALROREN = 2853
            ExecProcAssetStatusHistoryRefreshDRGTEST = 2854
            ExecProcAssetStatusHistoryRefreshDRGQA = 2855
            ExecProcAssetStatusHistoryRefreshdrgtestserverDRGTEST = 2856
            ExecProcAssetStatusHistoryRefreshDRGTHNTEST = 2857
            ExecProcAssetStatusHistoryRefreshDRGTHNQA = 2858
            ExecProcAssetStatusHistoryRefreshdrgthnserverDRGTHN = 2859
            ExecProcAssetStatusHistoryRefreshdrgthntestserverDRGTHNTEST = 2860

            'Client Invoice Line Calc Asset Storage Refresh
            ExecProcClientInvoiceLineCalcAssetStorageRefreshdrgserverGALROREN = 2941
            ExecProcClientInvoiceLineCalcAssetStorageRefreshDRGTEST = 2942
            ExecProcClientInvoiceLineCalcAssetStorageRefreshDRGQA = 2943
            ExecProcClientInvoiceLineCalcAssetStorageRefreshdrgtestserverDRGTEST = 2944
            ExecProcClientInvoiceLineCalcAssetStorageRefreshDRGTHNTEST = 2945
            ExecProcClientInvoiceLineCalcAssetStorageRefreshDRGTHNQA = 2946
            ExecProcClientInvoiceLineCalcAssetStorageRefreshdrgthnserverDRGTHN = 2947
            ExecProcClientInvoiceLineCalcAssetStorageRefreshdrgthntestserverDRGTHNTEST = 2948

            'Asset Event Refresh
            ExecProcAssetEventRefreshdrgserverGALROREN = 2961
            ExecProcAssetEventRefreshDRGTEST = 2962
            ExecProcAssetEventRefreshDRGQA = 2963
            ExecProcAssetEventRefreshdrgtestserverDRGTEST = 2964
            ExecProcAssetEventRefreshDRGTHNTEST = 2965
            ExecProcAssetEventRefreshDRGTHNQA = 2966
            ExecProcAssetEventRefreshdrgthnserverDRGTHN = 2967
            ExecProcAssetEventRefreshdrgthntestserverDRGTHNTEST = 2968

            'Custom Asset Event Report Generator
            CustomAssetEventReportGeneratordrgserverGALROREN = 2969
            CustomAssetEventReportGeneratorDRGTEST = 2970
            CustomAssetEventReportGeneratorDRGQA = 2971
            CustomAssetEventReportGeneratordrgtestserverDRGTEST = 2972
            CustomAssetEventReportGeneratorDRGTHNTEST = 2973
            CustomAssetEventReportGeneratorDRGTHNQA = 2974
            CustomAssetEventReportGeneratordrgthnserverDRGTHN = 2975
            ''' <summary>
            ''' After this block comes SQLTimeoutAlertdrgthnserverDRGTHN at 2977, so SQLTimeoutAlert
            ''' job names occur at 2303 and 2977, neither inside a suffix block.
            ''' </summary>
            CustomAssetEventReportGeneratordrgthntestserverDRGTHNTEST = 2976

            'SQL Timeout Alert - drgthnserver
            SQLTimeoutAlertdrgthnserverDRGTHN = 2977

        End Enum

        ''' <summary>
        ''' These definition numbers are independent of the DBScheduleJob numbers; the only link
        ''' between a definition and its jobs is the shared name prefix. Values rise strictly from
        ''' 12 to 789. SQLTimeoutAlert has a single job member, SQLTimeoutAlertdrgserverGALROREN =
        ''' 2303, while most definitions have one job per suffix.
        ''' </summary>
        Public Enum DBScheduleJobDef
            ''' <summary>
            ''' CustomClientInvoiceEmailer has the lowest definition number, 12, though its jobs
            ''' (2845 to 2852) are among the highest job numbers, so definition order says nothing
            ''' about job order.
            ''' </summary>
            CustomClientInvoiceEmailer = 12
            FileChecker = 88
            CustomClientReportGenerator = 178
            CustomDestructionCertificateFileGenerate = 195
            CustomClientAssetImportValidate = 216
            CustomSalesOrderLineValidate = 249
            CustomAssetCheckInFileImport = 250
            ''' <summary>
            ''' The ExecProc definition names line up with DBProcData procedure names. Drop usp_,
            ''' any System_, Admin_ or Permissions_ prefix, the word Process and the underscores,
            ''' then put ExecProc in front. For example, usp_System_ProcessLoginSession_Overnight
            ''' gives ExecProcLoginSessionOvernight, and usp_ProcessAssetStorage_Auto gives
            ''' ExecProcAssetStorageAuto (552). The enums hold no reference from one to the other;
            ''' the match is textual.
            ''' </summary>
            ExecProcLoginSessionOvernight = 278
            ExecProcErrorLogRetry = 279
            ExecProcEventLogOvernight = 280
            ExecProcErrorLogOvernight = 281
            ExecProcRefreshIndexes = 282
            ExecProcAddressDeleteOrphans = 286
            ExecProcSalesOrderLineOvernight = 540
            ExecProcAssetRefresh = 541
            ExecProcSalesOrderRefresh = 542
            ExecProcSalesOrderLineCheckedInRefresh = 543
            ExecProcSalesOrderLineOperativeProcessingRefresh = 544
            ''' <summary>
            ''' The refresh definitions 541 to 545 follow the order of the drgserverGALROREN jobs
            ''' 1295 to 1299: Asset, SalesOrder, SalesOrderLineCheckedIn,
            ''' SalesOrderLineOperativeProcessing, SalesOrderLineProcessing.
            ''' </summary>
            ExecProcSalesOrderLineProcessingRefresh = 545
            ExecProcDestructionCertificateGenerate = 546
            ExecProcAssetServiceItemCodeAndFailureRefresh = 547
            ExecProcSalesOrderLineCalcTotals = 550
            ExecProcSalesOrderLineAssetReportStatusID = 551
            ExecProcAssetStorageAuto = 552
            ExecProcSalesOrderLineOperativeProcessingCalc = 554
            ExecProcSalesOrderModeOvernight = 555
            ExecProcSalesOrderOvernight = 556
            ExecProcClientInvoiceCalcTotals = 588
            DeleteOrphanFileRefs = 595
            SecurityRefresh = 596
            CustomStockLocationValidate = 605
            ExecProcOvernight = 614
            ExecProcSalesOrderLineCalcSuggestedServiceContractID = 625
            ExecProcClientAssetImportValbeTroCommit = 635
            CustomForeignAssetConsignmentClientEmailer = 638
            CustomForeignAssetOriginatorClientEmailer = 639
            ExecProcClientAssetImportValbeTroDelete = 640
            CustomRepatAssetSuggestedOwnerEmailer = 642
            CustomRepatAssetAllOwnersEmailer = 643
            ExecProcStockLocationOvernight = 645
            ExecProcAssetStorageOvernight = 670
            ExecProcDBUserDeleteIsNotVerified = 688
            ExecProcConfigSetIsFullValbeTroClientAssetImport = 695
            ExecProcConfigReSetIsFullValbeTroClientAssetImport = 696
            SQLTimeoutAlert = 703
            ExecProcCalcStockLocationStockAnalysisRefresh = 707 'NEW
            ExecProcClientInvoiceLineRefresh = 714
            ExecProcClientInvoiceLineClientPriceRefresh = 715
            ExecProcStockLocationStockCageMixedAsset = 727
            ExecProcClientInvoiceRefresh = 729 'NEW
            ExecProcSalesOrderLineAssetServiceItemCalcTotals = 735 'NEW
            ExecProcCalcInStockAssetRefresh = 752 'NEW
            CustomInStockAssetReportGenerator = 754
            ExecProcConveyorOutputRefresh = 756 'NEW
            CustomClientInvoiceFileGenerate = 766 'NEW
            CustomClientInvoiceStatementApprovalWarningEmailer = 768
            CustomClientInvoiceStatementApprovalExceededEmailer = 769
            ExecProcAssetStatusHistoryRefresh = 772 'NEW
            ExecProcClientInvoiceLineCalcAssetStorageRefresh = 784 'NEW
            ExecProcAssetEventRefresh = 788 'NEW
            ''' <summary>
            ''' CustomAssetEventReportGenerator 789 is the highest definition. Its jobs take 2969 to
            ''' 2976, right after ExecProcAssetEventRefresh's 2961 to 2968.
            ''' </summary>
            CustomAssetEventReportGenerator = 789 'NEW
        End Enum

        ''' <summary>
        ''' Values 521 to 523 are consecutive; the other three, 734, 750 and 830, stand alone. These
        ''' numbers fall outside the range of DBUserRole (1 to 28) and DBMenuSection (118 to 166),
        ''' so a security group value cast to either names nothing.
        ''' </summary>
        Public Enum DBSecurityGroup
            Admin = 521
            System = 522
            UniversalFullAccess = 523
            DestructionApprovalDuringProcessing = 734
            PowerBI = 750
            HistoricAssetDestruction = 830
        End Enum

        ''' <summary>
        ''' Admin and System are 1 and 2 here but 521 and 522 in DBSecurityGroup. Numbers 5, 7 to
        ''' 25 and 27 have no member.
        ''' </summary>
        Public Enum DBUserRole
            Admin = 1
            System = 2
            Operative = 3
            Sales = 4
            ''' <summary>
            ''' Client is 6 here, DBUserRoleType.ClientInternal is 2, and the separate Client enum
            ''' has only Unknown -1, so the three Client names carry unrelated numbers.
            ''' ClientWithInvoicing 28 is the highest role.
            ''' </summary>
            Client = 6
            SuperUser = 26
            ClientWithInvoicing = 28
        End Enum

        Public Enum DBUserRoleType
            ''' <summary>
            ''' Standard is declared as Internal, so 1 has two names, and ToString on a Standard
            ''' value may print Internal. Enum.GetNames lists both.
            ''' </summary>
            Internal = 1
            ClientInternal = 2
            ThirdParty = 3
            ''' <summary>A new role's default type (DBUserRole.List): the internal one.</summary>
            Standard = Internal
        End Enum

        ''' <summary>
        ''' Names containing PasswordResetEmailPending are 3, 5 and 9, and names starting Locked are
        ''' 8, 9 and 10. Names ending EmailPending are 1, 3, 4, 5, 9 and 13. A test for one of these
        ''' conditions needs every matching number. Valid is 7, while 5 and 6 also begin with Valid.
        ''' </summary>
        Public Enum DBUserStatus
            VerifyEmailPending = 1
            NotVerified = 2
            PasswordResetEmailPending = 3
            TwoFactorEmailPending = 4
            ValidNoPasswordAndPasswordResetEmailPending = 5
            ValidNoPassword = 6
            Valid = 7
            Locked = 8
            LockedPasswordResetEmailPending = 9
            LockedUntilPasswordReset = 10
            ''' <summary>
            ''' Unauthorised 11 shares its word with usp_Permissions_ProcessDBUser_Unauthorised
            ''' (21272) and usp_Permissions_GetUnauthorisedSession (18702). Inactive 12 here is 3 in
            ''' ServiceContractStatus.
            ''' </summary>
            Unauthorised = 11
            Inactive = 12
            SingleSignOnConfirmationEmailPending = 13
        End Enum

        Public Enum DBUserType
            ''' <summary>
            ''' DBProcData has usp_Permissions_GetDBUser_SQLServerList (21056), whose name carries
            ''' the word of SQLServer 1. WebOnly 2 has no such procedure name.
            ''' </summary>
            SQLServer = 1
            WebOnly = 2
        End Enum

        '========================================================
        'SYSTEM-ENUMS
        '========================================================
        Public Enum ErrorType
            ''' <summary>
            ''' 3 and 6 have no member. The WebService errors (32 to 36) and the
            ''' SecurityWebService errors (37 to 41) use the same suffix order: DataError,
            ''' CacheItemError, ProcResultError, ApplicationException, APIError. Each
            ''' SecurityWebService value is therefore its WebService counterpart plus 5; for
            ''' example, WebServiceAPIError is 36 and SecurityWebServiceAPIError is 41.
            ''' </summary>
            SQLException = 1
            SQLPerformance = 2
            AppCriticalError = 4
            WebMethodException = 5
            Login = 7
            JobError = 8
            SQLValidation = 9
            LoginValidation = 10
            WindowsMethodException = 11
            SQLRetrySuccess = 12
            DALError = 13
            DALValidation = 14
            ''' <summary>
            ''' SQLTimeout 15 is separate from SQLException 1 and SQLPerformance 2. DBProcData has
            ''' usp_System_GetErrorLog_SQLTimeoutList (21510) and
            ''' usp_System_GetErrorLog_SQLTimeoutAlertText (21509).
            ''' </summary>
            SQLTimeout = 15
            ''' <summary>
            ''' The +5 rule between WebService and SecurityWebService errors does not hold for
            ''' CustomMethod and Screen. CustomMethodDataError 16 and ScreenDataError 21 differ by
            ''' 5, but CustomMethodCacheItemError 18 and ScreenCacheItemError 20 differ by 2, and
            ''' ProcResultError is 23 against 22. The suffixes there come in different orders.
            ''' </summary>
            CustomMethodDataError = 16
            CustomMethodException = 17
            CustomMethodCacheItemError = 18
            ScreenCriticalError = 19
            ScreenCacheItemError = 20
            ScreenDataError = 21
            ScreenProcResultError = 22
            CustomMethodProcResultError = 23
            MissingWebUID = 24
            MalwareIdentified = 25
            SecurityIssue = 26
            WebDALInitialised = 27
            ScreenReportSubReportError = 28
            ScreenRuntimeError = 29
            FileManagementError = 30
            WebApplicationException = 31
            WebServiceDataError = 32
            WebServiceCacheItemError = 33
            WebServiceProcResultError = 34
            WebServiceApplicationException = 35
            WebServiceAPIError = 36
            SecurityWebServiceDataError = 37
            SecurityWebServiceCacheItemError = 38
            SecurityWebServiceProcResultError = 39
            SecurityWebServiceApplicationException = 40
            SecurityWebServiceAPIError = 41
            MobileError = 42
            WindowsAppWarning = 43
        End Enum

        ''' <summary>
        ''' AllPending -2 and AllNotCompleted -1 are the grouping values. CompletedWithWarnings 7
        ''' and CompletedWithErrors 8 are separate from Completed 2, so a test for = Completed
        ''' leaves them out.
        ''' </summary>
        Public Enum EventStatus
            AllPending = -2
            AllNotCompleted = -1
            InProgress = 1
            ''' <summary>
            ''' Success, declared below, shares 2 with Completed, so ToString on a stored 2 may
            ''' print either name. A test for = Completed also matches Success.
            ''' </summary>
            Completed = 2
            ''' <summary>
            ''' A run that completed cleanly (no errors or warnings).
            ''' </summary>
            Success = Completed
            AbortedWithCriticalError = 3
            Cancelled = 4
            Missing = 5
            Queued = 6
            CompletedWithWarnings = 7
            CompletedWithErrors = 8
            ''' <summary>
            ''' DBProcData has usp_System_ProcessDBScheduleJob_ClearBlockedUntilDateTime (20880) and
            ''' usp_System_GetDBScheduleJob_IsBlackOutTime (21589). The procedure writes BlackOut
            ''' with a capital O while this enum has BlackoutTime, so a case-sensitive text match
            ''' fails.
            ''' </summary>
            Blocked = 9
            BlackoutTime = 10
        End Enum

        Public Enum EventType
            ''' <summary>
            ''' Flagged is 4 here, the number of EventStatus.Cancelled, so event types and statuses
            ''' cannot be mixed by number. DBProcData has usp_System_ProcessDBSchedule_Immediate
            ''' (16111).
            ''' </summary>
            Schedule = 1
            Immediate = 2
            Local = 3
            Flagged = 4
        End Enum

        ''' <summary>
        ''' GET needs brackets because Get is a VB keyword, and keywords ignore case; the other
        ''' three names need none. The names are upper case, so ToString gives "GET", "SAVE",
        ''' "PROCESS" and "DELETE". DBProcData names use usp_Get, usp_Save, usp_Process and
        ''' usp_Delete, so matching the two as text needs a case-insensitive comparison.
        ''' </summary>
        Public Enum ProcType
            [GET] = 1
            SAVE = 2
            PROCESS = 3
            DELETE = 4
            ''' <summary>
            ''' Finalise marks failures only for PROCESS, not for this type.
            ''' </summary>
            FETCH = 5
            ''' <summary>
            ''' FETCHwithPARAM mixes cases, and ToString returns it exactly so. No DBProcData name
            ''' begins usp_Fetch, so FETCH and FETCHwithPARAM, unlike the first four, have no
            ''' matching procedure prefix.
            ''' </summary>
            FETCHwithPARAM = 6
        End Enum

    End Module

End Namespace
