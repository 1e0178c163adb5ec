' Builds the application's navigation menu tree from a fixed sequence of sections, sub-sections
' and options, then hands the same finished list to both the left-hand and the top menu controls.
' Every conditional entry passes through IsMenuItemVisible. That function checks the current
' user's permission for a named security group. For some entries it also checks whether the
' running application instance is on a per-entry deny list. A section must be added before it is
' looked up by name, and a sub-section must be added before options are attached to it. Filtering
' happens only while the tree is being built.
Imports GALROREN.Main.Screens
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Menu

Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers

Imports System.Windows.Forms
Imports System.Linq

Namespace Global.GALROREN.Main.Menu

    ''' <summary>
    ''' Has only Shared members and no fields, so no state carries over between calls; each
    ''' CreateMenus call starts from a new local MenuList.
    ''' </summary>
    Public Class MenuManager

        ''' <summary>
        ''' Fills leftMenu and topMenu from one MenuList built here. Sections, sub-sections and
        ''' options are keyed by their Name strings, and later lookups such as MenuList("Reporting")
        ''' depend on those exact strings. Renaming a Name therefore means changing every lookup
        ''' that repeats it. Both menu arguments are used at the end, so neither may be Nothing.
        ''' </summary>
        Public Shared Sub CreateMenus(leftMenu As LeftMenu, topMenu As TopMenu)

            ' One list feeds both menus. Differences between the two menus are expressed through
            ' per-entry properties such as TopCaption, LeftCaption and IsExcludeLeftMenu, not
            ' through separate lists.
            Dim MenuList As New MenuList(Of MenuSection)

#Region "AssetsStock"

            ' add Asset and Stock menu items first on left menu
            MenuList.Add(New MenuSection With {.Name = "AssetsStockCages", .TopCaption = "Assets & Stock Cages", .LeftCaption = "Assets & Stock Cages", .ShortCutKeyMapping = Keys.G, .ShortCutKeyModifier = Keys.Control})
#Region "Asset"

            ' Sub-sections are added unconditionally, before any of their options are checked, so
            ' a sub-section exists even when every option under it is denied. The option lookups
            ' below depend on it already being present. TopCaption carries the WinForms access-key
            ' ampersand, here before the t of Assets, while LeftCaption is plain text.
            MenuList("AssetsStockCages").AddSubSection(New MenuSubSection With {.Name = "Asset", .TopCaption = "Asse&ts", .LeftCaption = "Assets"})


            ' Each option follows the same shape: ask IsMenuItemVisible about a security group,
            ' and attach the option to an existing sub-section only when the answer is True. The
            ' group string is independent of the caption. Here "Asset Full List" gates an option
            ' captioned Assets, so group strings must match the permission keys, not what the menu
            ' shows.
            If IsMenuItemVisible("Asset Full List") Then
                'Assets
                MenuList("AssetsStockCages").MenuSubSections("Asset").AddMenuOption(New MenuOption With {.Name = "Asset_List", .TopCaption = "&Assets", .LeftCaption = "Assets"})
            End If

            ' Two different groups gate the first two options, so a user can be given Asset
            ' Overview without the full asset list, or the reverse.
            If IsMenuItemVisible("Asset Overview") Then
                'Assets
                MenuList("AssetsStockCages").MenuSubSections("Asset").AddMenuOption(New MenuOption With {.Name = "Asset_Overview_List", .TopCaption = "Asset Overvie&w", .LeftCaption = "Asset Overview"})
            End If

            ' The second argument is a deny list of application instances. Trace: a user's
            ' permission on "Asset Pre Check In" is anything but AccessDenied, and
            ' APSV.AppInstance equals Demo. Contains then returns True and the option is left out.
            ' On any other instance, the same user gets the option. A new array is built for each
            ' call.
            If IsMenuItemVisible("Asset Pre Check In", {Enums.DBAppInstance.Demo}) Then
                'Check IN
                MenuList("AssetsStockCages").MenuSubSections("Asset").AddMenuOption(New MenuOption With {.Name = "AssetPreCheckIn_Details", .TopCaption = "Asset Pre C&heck In", .LeftCaption = "Asset Pre Check In"})
            End If

            ' Same Demo exclusion as the option above but a different security group, so on other
            ' instances the two entries can be granted independently.
            If IsMenuItemVisible("Asset Pre Check In Summary", {Enums.DBAppInstance.Demo}) Then
                'Check IN
                MenuList("AssetsStockCages").MenuSubSections("Asset").AddMenuOption(New MenuOption With {.Name = "AssetPreCheckInItem_Summary_List", .TopCaption = "Pre Check In Summar&y", .LeftCaption = "Pre Check In Summary"})
            End If

            ' The "Check In" group is consulted again further down for the photo-request list, so
            ' this one permission decides both entries.
            If IsMenuItemVisible("Check In") Then
                'Checking in, recording size of item and location.
                MenuList("AssetsStockCages").MenuSubSections("Asset").AddMenuOption(New MenuOption With {.Name = "SalesOrderLine_CheckIn_Details", .TopCaption = "Asset Check In", .LeftCaption = "Asset Check In"})
            End If

            ' The "Dispatch" group gates Asset Movements here and Dispatch Loads in the
            ' Destruction & Dispatch section, so one permission controls entries in two different
            ' sections.
            If IsMenuItemVisible("Dispatch") Then
                'Asset Movements
                MenuList("AssetsStockCages").MenuSubSections("Asset").AddMenuOption(New MenuOption With {.Name = "Movement_List", .TopCaption = "Asset &Movements", .LeftCaption = "Asset Movements"})
            End If

            ' No instance deny list is passed, so only the user's permission decides whether this
            ' entry is added.
            If IsMenuItemVisible("Asset Query") Then
                'Asset Query
                MenuList("AssetsStockCages").MenuSubSections("Asset").AddMenuOption(New MenuOption With {.Name = "Asset_Query_Editor", .TopCaption = "Asset Query", .LeftCaption = "Asset Query"})
            End If

            ' Here the deny list names Production. The option is therefore dropped on the
            ' Production instance whatever the user's permission, while other instances still show
            ' it to permitted users.
            If IsMenuItemVisible("Delivery Pallets", {Enums.DBAppInstance.Production}) Then
                'Delivery Pallets
                MenuList("AssetsStockCages").MenuSubSections("Asset").AddMenuOption(New MenuOption With {.Name = "StockLocation_DeliveryPallet_List", .TopCaption = "D&elivery Pallets", .LeftCaption = "Delivery Pallets"})
            End If

            ' Here the group name matches the LeftCaption. That holds for many entries in this
            ' method but not all, so each group string has to be checked against the permissions
            ' on its own.
            If IsMenuItemVisible("Uncaged Assets") Then
                'Assets
                MenuList("AssetsStockCages").MenuSubSections("Asset").AddMenuOption(New MenuOption With {.Name = "Asset_MissingStockLocationID_List", .TopCaption = "Unca&ged Assets", .LeftCaption = "Uncaged Assets"})
            End If

            ' Uses its own group, separate from the "Service Contracts" group that gates the
            ' options in the Service Contracts sub-section under Orders & Foreign Assets.
            If IsMenuItemVisible("Service Contract Req") Then
                'Service Contracts
                MenuList("AssetsStockCages").MenuSubSections("Asset").AddMenuOption(New MenuOption With {.Name = "SalesOrderLine_ServiceContractReqSummary_List", .TopCaption = "Service Contract Re&q", .LeftCaption = "Service Contract Req"})
            End If

            ' Second use of the "Check In" group. A user who sees Asset Check In also sees this
            ' photo-request list, and the other way round, because both ask the same question.
            If IsMenuItemVisible("Check In") Then
                'Missing File ref IDs
                MenuList("AssetsStockCages").MenuSubSections("Asset").AddMenuOption(New MenuOption With {.Name = "SalesOrderLine_MissingFileRefID_List", .TopCaption = "Check In &Photo Req", .LeftCaption = "Check In Photo Req"})
            End If

            If IsMenuItemVisible("Quarantine Req") Then
                'Quarantine Req
                MenuList("AssetsStockCages").MenuSubSections("Asset").AddMenuOption(New MenuOption With {.Name = "SalesOrderLine_Quarantine_List", .TopCaption = "Quaran&tine Req", .LeftCaption = "Quarantine Req"})
            End If

            ' The gating group, "Consignment Asset Transfers", differs from both the Name and the
            ' captions. IsMenuItemVisible sees only the group string, so that string is the one to
            ' keep in step with the permissions.
            If IsMenuItemVisible("Consignment Asset Transfers") Then
                'Transfer Req
                MenuList("AssetsStockCages").MenuSubSections("Asset").AddMenuOption(New MenuOption With {.Name = "SalesOrderLine_ServiceContractInvalid_List", .TopCaption = "Invalid Transfer Req", .LeftCaption = "Invalid Transfer Req"})
            End If

            ' Gated on the broad "Assets" group and hidden on the Demo instance. This is a
            ' separate lookup from "Asset Full List" above, so the two entries can differ for the
            ' same user.
            If IsMenuItemVisible("Assets", {Enums.DBAppInstance.Demo}) Then
                'Needs More Work
                MenuList("AssetsStockCages").MenuSubSections("Asset").AddMenuOption(New MenuOption With {.Name = "SalesOrderLine_MoreWorkReq_List", .TopCaption = "Needs More Wor&k", .LeftCaption = "Needs More Work"})
            End If

#End Region

#Region "Stock Cages"

            ' Second sub-section of the same section. It has to be added before the "StockCages"
            ' lookups below, and those lookups use the Name, which has no space, not either
            ' caption.
            MenuList("AssetsStockCages").AddSubSection(New MenuSubSection With {.Name = "StockCages", .TopCaption = "Stock Ca&ges", .LeftCaption = "Stock Cages"})

            If IsMenuItemVisible("Handling Units") Then
                ' Handling Units
                MenuList("AssetsStockCages").MenuSubSections("StockCages").AddMenuOption(New MenuOption With {.Name = "StockLocation_HandlingUnit_List", .TopCaption = "&Handling Units", .LeftCaption = "Handling Units"})
            End If

            If IsMenuItemVisible("Stock Cages") Then
                ' WH - stock locations
                MenuList("AssetsStockCages").MenuSubSections("StockCages").AddMenuOption(New MenuOption With {.Name = "StockLocation_StockCage_List", .TopCaption = "Stoc&k Cages", .LeftCaption = "Stock Cages"})
            End If

            ' Editors, Lists and Details are added to sub-sections in exactly the same way here;
            ' only the option Name tells them apart.
            If IsMenuItemVisible("Stock Cage Layer Complete") Then
                ' Layer Complete
                MenuList("AssetsStockCages").MenuSubSections("StockCages").AddMenuOption(New MenuOption With {.Name = "StockLocation_Complete_Editor", .TopCaption = "Complete Cage La&yer", .LeftCaption = "Complete Cage Layer"})
            End If

            If IsMenuItemVisible("Transfer Lists") Then
                'Pick lists
                MenuList("AssetsStockCages").MenuSubSections("StockCages").AddMenuOption(New MenuOption With {.Name = "PickList_List", .TopCaption = "&Transfer Lists", .LeftCaption = "Transfer Lists"})
            End If

            If IsMenuItemVisible("Stock Location Move") Then
                ' Move Item
                MenuList("AssetsStockCages").MenuSubSections("StockCages").AddMenuOption(New MenuOption With {.Name = "StockLocation_Move_Editor", .TopCaption = "Mov&e Stock Item", .LeftCaption = "Move Stock Item"})
            End If

            If IsMenuItemVisible("Stock Item Movements") Then
                ' WH Movements
                MenuList("AssetsStockCages").MenuSubSections("StockCages").AddMenuOption(New MenuOption With {.Name = "StockLocationMovement_List", .TopCaption = "Stock Ite&m Movements", .LeftCaption = "Stock Item Movements"})
            End If

#End Region

#Region "Stocktake"

            'Stocktakes
            MenuList("AssetsStockCages").AddSubSection(New MenuSubSection With {.Name = "Stocktakes", .TopCaption = "Stoc&ktakes", .LeftCaption = "Stocktakes"})

            ' The Stocktakes sub-section is created before either of its options is considered. A
            ' user lacking both "Stocktake" and "Stocktake Add" still gets the sub-section, just
            ' with no options in it.
            If IsMenuItemVisible("Stocktake") Then
                'All Stocktakes
                MenuList("AssetsStockCages").MenuSubSections("Stocktakes").AddMenuOption(New MenuOption With {.Name = "Stocktake_List", .TopCaption = "S&tocktakes", .LeftCaption = "Stocktakes"})
            End If

            If IsMenuItemVisible("Stocktake Add") Then
                'Planned new Stocktakes
                MenuList("AssetsStockCages").MenuSubSections("Stocktakes").AddMenuOption(New MenuOption With {.Name = "Stocktake_StocktakeStockLocation_List", .TopCaption = "S&elect Stock Cages", .LeftCaption = "Select Stock Cages"})
            End If

#End Region

#Region "Conveyor"

            MenuList("AssetsStockCages").AddSubSection(New MenuSubSection With {.Name = "Conveyor", .TopCaption = "Con&veyor", .LeftCaption = "Conveyor"})

            ' Each conveyor option is gated by a different group, so the contents of this
            ' sub-section can vary from user to user option by option.
            If IsMenuItemVisible("Conveyor Movements") Then
                MenuList("AssetsStockCages").MenuSubSections("Conveyor").AddMenuOption(New MenuOption With {.Name = "Movement_CheckedIn_Details", .TopCaption = "Con&veyor CI Movements", .LeftCaption = "Conveyor CI Movements"})
            End If

            If IsMenuItemVisible("Checked In On Conveyor") Then
                'Conveyor Assets
                MenuList("AssetsStockCages").MenuSubSections("Conveyor").AddMenuOption(New MenuOption With {.Name = "SalesOrderLine_Conveyor_List", .TopCaption = "Conve&yor Assets", .LeftCaption = "Conveyor Assets"})
            End If

            If IsMenuItemVisible("Set Conveyor Mode") Then
                'Conveyor Settings
                MenuList("AssetsStockCages").MenuSubSections("Conveyor").AddMenuOption(New MenuOption With {.Name = "Config_ConveyorMode_Details", .TopCaption = "C&onveyor Settings", .LeftCaption = "Conveyor Settings"})
            End If

            ' The "System" group is reused across sections. It also gates Remote Servers and Error
            ' Log under Data Admin and Redraw Next View under Tools, so granting or denying it
            ' changes all four entries at once.
            If IsMenuItemVisible("System") Then
                'API Testing
                MenuList("AssetsStockCages").MenuSubSections("Conveyor").AddMenuOption(New MenuOption With {.Name = "ConveyorTestHarness_Details", .TopCaption = "API &Testing", .LeftCaption = "API Testing"})
            End If

#End Region


#Region "Processing"
            'Processing
            MenuList("AssetsStockCages").AddSubSection(New MenuSubSection With {.Name = "AssetProcessing", .TopCaption = "Asset &Processing", .LeftCaption = "Asset Processing"})

            ' Asset Processing holds a single gated option. When "Asset Processing" is denied, its
            ' sub-section is still added but contains nothing.
            If IsMenuItemVisible("Asset Processing") Then
                MenuList("AssetsStockCages").MenuSubSections("AssetProcessing").AddMenuOption(New MenuOption With {.Name = "AssetServiceItem_Details", .TopCaption = "Asset Processing", .LeftCaption = "Asset Processing"})
            End If


#End Region

#End Region

#Region "Destruction and Dispatch"

            ' Each section gets a distinct letter paired with Control across the nine sections: G,
            ' H, O, I, R, M, U, T and E, set through ShortCutKeyMapping and ShortCutKeyModifier.
            MenuList.Add(New MenuSection With {.Name = "DestructionDispatch", .TopCaption = "Destruction & Dispatch", .LeftCaption = "Destruction & Dispatch", .ShortCutKeyMapping = Keys.H, .ShortCutKeyModifier = Keys.Control})

#Region "Asset Destruction"

            MenuList("DestructionDispatch").AddSubSection(New MenuSubSection With {.Name = "AssetDestruction", .TopCaption = "Asset &Destruction", .LeftCaption = "Asset Destruction"})

            ' All three destruction options are denied on Production. On that instance the Asset
            ' Destruction sub-section is still added but never receives an option.
            If IsMenuItemVisible("Destruction Approval", {Enums.DBAppInstance.Production}) Then
                'Destruction Approval
                MenuList("DestructionDispatch").MenuSubSections("AssetDestruction").AddMenuOption(New MenuOption With {.Name = "SalesOrderLine_BatchDestructionApproval_Details", .TopCaption = "Destruction Approval", .LeftCaption = "Destruction Approval"})
            End If

            If IsMenuItemVisible("Destruction", {Enums.DBAppInstance.Production}) Then
                'Asset Destruction
                MenuList("DestructionDispatch").MenuSubSections("AssetDestruction").AddMenuOption(New MenuOption With {.Name = "SalesOrderLine_Destruction_List", .TopCaption = "Asset Dest&ruction", .LeftCaption = "Asset Destruction"})
            End If

            If IsMenuItemVisible("Batch Asset Destruction", {Enums.DBAppInstance.Production}) Then
                'Batch Asset Destruction
                MenuList("DestructionDispatch").MenuSubSections("AssetDestruction").AddMenuOption(New MenuOption With {.Name = "SalesOrderLine_BatchDestruction_Details", .TopCaption = "Batch Ass&et Destruction", .LeftCaption = "Batch Asset Destruction"})
            End If

#End Region

#Region "Asset Dispatch"

            MenuList("DestructionDispatch").AddSubSection(New MenuSubSection With {.Name = "AssetDispatch", .TopCaption = "Asset Dispatc&h", .LeftCaption = "Asset Dispatch"})

            ' "Dispatch Order List" gates two consecutive options, so Dispatch Orders and Dispatch
            ' Dates are always added or skipped together.
            If IsMenuItemVisible("Dispatch Order List") Then
                'Dispatch Orders
                MenuList("DestructionDispatch").MenuSubSections("AssetDispatch").AddMenuOption(New MenuOption With {.Name = "DispatchOrder_List", .TopCaption = "&Dispatch Orders", .LeftCaption = "Dispatch Orders"})
            End If

            If IsMenuItemVisible("Dispatch Order List") Then
                'Dispatch Dates
                MenuList("DestructionDispatch").MenuSubSections("AssetDispatch").AddMenuOption(New MenuOption With {.Name = "DispatchOrder_Dispatch_List", .TopCaption = "Disp&atch Dates", .LeftCaption = "Dispatch Dates"})
            End If

            If IsMenuItemVisible("Dispatch") Then
                'Dispatch Loads
                MenuList("DestructionDispatch").MenuSubSections("AssetDispatch").AddMenuOption(New MenuOption With {.Name = "DispatchLoad_List", .TopCaption = "Dispatch L&oads", .LeftCaption = "Dispatch Loads"})
            End If

            If IsMenuItemVisible("Dispatch Order Picking") Then
                'Stock Cages for Picking
                MenuList("DestructionDispatch").MenuSubSections("AssetDispatch").AddMenuOption(New MenuOption With {.Name = "DispatchOrderStockLocation_StockCageFull_List", .TopCaption = "Stock Cages fo&r Picking", .LeftCaption = "Stock Cages for Picking"})
            End If

            If IsMenuItemVisible("Dispatch Pallets") Then
                'Dispatch Pallets
                MenuList("DestructionDispatch").MenuSubSections("AssetDispatch").AddMenuOption(New MenuOption With {.Name = "StockLocation_DispatchPallet_List", .TopCaption = "Dispatc&h Pallets", .LeftCaption = "Dispatch Pallets"})
            End If

#End Region

#End Region

#Region "Orders and Foreign Assets"

            MenuList.Add(New MenuSection With {.Name = "OrdersForeignAssets", .TopCaption = "Orders & Foreign Assets", .LeftCaption = "Orders & Foreign Assets", .ShortCutKeyMapping = Keys.O, .ShortCutKeyModifier = Keys.Control})

#Region "Clients"

            MenuList("OrdersForeignAssets").AddSubSection(New MenuSubSection With {.Name = "Clients", .TopCaption = "Cl&ients", .LeftCaption = "Clients"})

            If IsMenuItemVisible("Clients") Then
                'Client List
                MenuList("OrdersForeignAssets").MenuSubSections("Clients").AddMenuOption(New MenuOption With {.Name = "Client_List", .TopCaption = "Cli&ents", .LeftCaption = "Clients"})
            End If

            ' Both Asset Owner entries depend on "Asset Library". The two SIM IMEI entries below
            ' share "Client SIM IMEI Numbers" and the same Production exclusion, so each pair
            ' shows or hides as a unit.
            If IsMenuItemVisible("Asset Library") Then
                'Client Asset Summary
                MenuList("OrdersForeignAssets").MenuSubSections("Clients").AddMenuOption(New MenuOption With {.Name = "ClientAsset_Summary_List", .TopCaption = "Asset Owner S&ummary", .LeftCaption = "Asset Owner Summary"})
            End If

            If IsMenuItemVisible("Asset Library") Then
                ' Clients Asset List
                MenuList("OrdersForeignAssets").MenuSubSections("Clients").AddMenuOption(New MenuOption With {.Name = "ClientAsset_List", .TopCaption = "Asset Owner Librar&y", .LeftCaption = "Asset Owner Library"})
            End If

            ' On Production both SIM IMEI entries are removed regardless of permission; elsewhere
            ' the group alone decides.
            If IsMenuItemVisible("Client SIM IMEI Numbers", {Enums.DBAppInstance.Production}) Then
                'SIM numbers
                MenuList("OrdersForeignAssets").MenuSubSections("Clients").AddMenuOption(New MenuOption With {.Name = "ClientSIMIMEINo_Details", .TopCaption = "SI&M IMEI Numbers", .LeftCaption = "SIM IMEI Numbers"})
            End If

            If IsMenuItemVisible("Client SIM IMEI Numbers", {Enums.DBAppInstance.Production}) Then
                'Assets with sim numbers
                MenuList("OrdersForeignAssets").MenuSubSections("Clients").AddMenuOption(New MenuOption With {.Name = "SIMIMEI_Recovery_List", .TopCaption = "Recovered S&IM IMEI", .LeftCaption = "Recovered SIM IMEI"})
            End If

#End Region

#Region "ServiceContracts"

            ' Service Contract
            MenuList("OrdersForeignAssets").AddSubSection(New MenuSubSection With {.Name = "ServiceContracts", .TopCaption = "Service Con&tracts", .LeftCaption = "Service Contracts"})

            ' Both service contract options hinge on the "Service Contracts" group, so a user
            ' denied it gets a Service Contracts sub-section with no options.
            If IsMenuItemVisible("Service Contracts") Then
                'Contracts
                MenuList("OrdersForeignAssets").MenuSubSections("ServiceContracts").AddMenuOption(New MenuOption With {.Name = "ServiceContract_List", .TopCaption = "Service Con&tracts", .LeftCaption = "Service Contracts"})
            End If

            If IsMenuItemVisible("Service Contracts") Then
                'Contract Assignments
                MenuList("OrdersForeignAssets").MenuSubSections("ServiceContracts").AddMenuOption(New MenuOption With {.Name = "ServiceContractAssignment_Details", .TopCaption = "Contr&act Assignments", .LeftCaption = "Contract Assignments"})
            End If

#End Region

#Region "Orders"

            'Orders - Asset Cons
            MenuList("OrdersForeignAssets").AddSubSection(New MenuSubSection With {.Name = "Orders", .TopCaption = "&Orders", .LeftCaption = "Orders"})

            ' Consignments
            If IsMenuItemVisible("Consignment Order List") Then
                'Orders - Asset Cons
                MenuList("OrdersForeignAssets").MenuSubSections("Orders").AddMenuOption(New MenuOption With {.Name = "SalesOrder_List", .TopCaption = "C&onsignment Orders", .LeftCaption = "Consignment Orders"})
            End If

            If IsMenuItemVisible("Consignment Order List") Then
                'Consignment Order Lines
                MenuList("OrdersForeignAssets").MenuSubSections("Orders").AddMenuOption(New MenuOption With {.Name = "SalesOrderLine_AssetSerialNo_List", .TopCaption = "Consi&gnment Order Lines", .LeftCaption = "Consignment Order Lines"})
            End If

            ' Gated separately from the two consignment lists above. A user may therefore see
            ' Update Service Contracts while both consignment lists are hidden.
            If IsMenuItemVisible("Update Service Contracts") Then
                'Update service contracts - assets ready for awaiting delivery
                MenuList("OrdersForeignAssets").MenuSubSections("Orders").AddMenuOption(New MenuOption With {.Name = "SalesOrderLine_OriginalServiceContract_Details", .TopCaption = "Update Ser&vice Contracts", .LeftCaption = "Update Service Contracts"})
            End If

            ' Consignment Loads is the only option in the Orders sub-section with an instance deny
            ' list, and that list names Production.
            If IsMenuItemVisible("Consignment Loads", {Enums.DBAppInstance.Production}) Then
                'Orders - Asset Cons
                MenuList("OrdersForeignAssets").MenuSubSections("Orders").AddMenuOption(New MenuOption With {.Name = "SalesOrderLoad_List", .TopCaption = "Consignment Loa&ds", .LeftCaption = "Consignment Loads"})
            End If

#End Region

#Region "ForeignAssets"
            ' Foreign
            MenuList("OrdersForeignAssets").AddSubSection(New MenuSubSection With {.Name = "ForeignAssets", .TopCaption = "Fo&reign Assets", .LeftCaption = "Foreign Assets"})

            ' All three foreign-asset options share one group and one Production exclusion. On
            ' Production this sub-section is therefore added with nothing in it, as happens with
            ' Asset Destruction.
            If IsMenuItemVisible("Foreign Asset Handling", {Enums.DBAppInstance.Production}) Then
                'Foreign Asset Handling - Pending
                MenuList("OrdersForeignAssets").MenuSubSections("ForeignAssets").AddMenuOption(New MenuOption With {.Name = "SalesOrderLine_ForeignAssetPendingSummary_List", .TopCaption = "Foreign Assets (&Pending)", .LeftCaption = "Foreign Assets (Pending)"})
            End If

            If IsMenuItemVisible("Foreign Asset Handling", {Enums.DBAppInstance.Production}) Then
                ' Foreign Asset Handling - Confirmed
                MenuList("OrdersForeignAssets").MenuSubSections("ForeignAssets").AddMenuOption(New MenuOption With {.Name = "SalesOrderLine_ForeignAssetConfirmedSummary_List", .TopCaption = "Forei&gn Assets (Confirmed)", .LeftCaption = "Foreign Assets (Confirmed)"})
            End If

            If IsMenuItemVisible("Foreign Asset Handling", {Enums.DBAppInstance.Production}) Then
                'Foreign Asset Handling - Decision Review
                MenuList("OrdersForeignAssets").MenuSubSections("ForeignAssets").AddMenuOption(New MenuOption With {.Name = "SalesOrderLine_ForeignAssetDecisionReview_List", .TopCaption = "Foreign Decision Review", .LeftCaption = "Foreign Decision Review"})
            End If

#End Region

#Region "Repat Assets"

            'Asset Repatriation
            MenuList("OrdersForeignAssets").AddSubSection(New MenuSubSection With {.Name = "RepatAssets", .TopCaption = "Re&pat Assets", .LeftCaption = "Repat Assets"})

            ' The first three repatriation options share "Asset Repatriation". The industry list
            ' is gated by "Client Contacts" instead, so it can appear when the other three do not.
            If IsMenuItemVisible("Asset Repatriation") Then
                ' Asset Repatriation - repat
                MenuList("OrdersForeignAssets").MenuSubSections("RepatAssets").AddMenuOption(New MenuOption With {.Name = "SalesOrderLine_RepatSummary_List", .TopCaption = "Repat Assets", .LeftCaption = "Repat Assets"})
            End If

            If IsMenuItemVisible("Asset Repatriation") Then
                ' Asset Repatriation - Decision Review
                MenuList("OrdersForeignAssets").MenuSubSections("RepatAssets").AddMenuOption(New MenuOption With {.Name = "SalesOrderLine_RepatAssetDecisionReview_List", .TopCaption = "Rep&at Decision Review", .LeftCaption = "Repat Decision Review"})
            End If

            If IsMenuItemVisible("Asset Repatriation") Then
                ' Asset Repatriation - processing
                MenuList("OrdersForeignAssets").MenuSubSections("RepatAssets").AddMenuOption(New MenuOption With {.Name = "RepatAssetAction_List", .TopCaption = "Repat Asset &Imports", .LeftCaption = "Repat Asset Imports"})
            End If

            If IsMenuItemVisible("Client Contacts") Then
                ' Asset Repatriation - industry list
                MenuList("OrdersForeignAssets").MenuSubSections("RepatAssets").AddMenuOption(New MenuOption With {.Name = "Contact_RepatAssetAllOwnerRecipient_List", .TopCaption = "Repat Asset Ind&ustry List", .LeftCaption = "Repat Asset Industry List"})
            End If

#End Region

#End Region

#Region "Invoicing"

            ' Invoicing
            MenuList.Add(New MenuSection With {.Name = "Invoicing", .TopCaption = "Invoicing", .LeftCaption = "Invoicing", .ShortCutKeyMapping = Keys.I, .ShortCutKeyModifier = Keys.Control})

            ' Invoicing
            MenuList("Invoicing").AddSubSection(New MenuSubSection With {.Name = "Invoicing", .TopCaption = "In&voicing", .LeftCaption = "Invoicing"})

            ' The same "Invoicing" string names both the section and its only sub-section. The two
            ' indexers are separate lookups: the first on MenuList, the second on that section's
            ' MenuSubSections, so the repeated name causes no ambiguity.
            If IsMenuItemVisible("Client Prices") Then
                ' Client Prices
                MenuList("Invoicing").MenuSubSections("Invoicing").AddMenuOption(New MenuOption With {.Name = "ClientPrice_List", .TopCaption = "Client &Prices", .LeftCaption = "Client Prices"})
            End If

            ' "Client Price Review" gates both the current price reviews and the history list, so
            ' they appear together.
            If IsMenuItemVisible("Client Price Review") Then
                'Price reviews - price review
                MenuList("Invoicing").MenuSubSections("Invoicing").AddMenuOption(New MenuOption With {.Name = "ClientPriceReview_FullList_List", .TopCaption = "Price Revie&ws", .LeftCaption = "Price Reviews"})
            End If

            If IsMenuItemVisible("Client Price Review") Then
                'Price reviews - price review
                MenuList("Invoicing").MenuSubSections("Invoicing").AddMenuOption(New MenuOption With {.Name = "ClientPriceReview_List", .TopCaption = "P&rice Review History", .LeftCaption = "Price Review History"})
            End If

            ' "Client Invoices" is consulted three times in this sub-section and once more under
            ' Data Admin for Debit & Credit Line Types, so that one permission controls four
            ' entries.
            If IsMenuItemVisible("Client Invoices") Then
                'Client Statements / Invocies
                MenuList("Invoicing").MenuSubSections("Invoicing").AddMenuOption(New MenuOption With {.Name = "ClientInvoice_List", .TopCaption = "Client Statements/Inv&oices", .LeftCaption = "Client Statements/Invoices"})
            End If

            If IsMenuItemVisible("Client Invoices") Then
                'Invoice Lines
                MenuList("Invoicing").MenuSubSections("Invoicing").AddMenuOption(New MenuOption With {.Name = "ClientInvoiceLine_Summary_List", .TopCaption = "Invoiceable Activity", .LeftCaption = "Invoiceable Activity"})
            End If

            If IsMenuItemVisible("Client Invoices") Then
                'Invoice Lines
                MenuList("Invoicing").MenuSubSections("Invoicing").AddMenuOption(New MenuOption With {.Name = "ClientInvoiceSummaryLine_PendingList_List", .TopCaption = "P&ending Invoice Lines", .LeftCaption = "Pending Invoice Lines"})
            End If

#End Region

#Region "Reporting"

            ' Reporting
            MenuList.Add(New MenuSection With {.Name = "Reporting", .TopCaption = "Reporting", .LeftCaption = "Reporting", .ShortCutKeyMapping = Keys.R, .ShortCutKeyModifier = Keys.Control})

#Region "Client Reports"
            ' Reporting is split into four sub-sections, each added immediately before its own
            ' options.
            MenuList("Reporting").AddSubSection(New MenuSubSection With {.Name = "ClientReporting", .TopCaption = "Cli&ent Reports", .LeftCaption = "Client Reports"})

            ' Certificates of Destruction is denied on Production like the other destruction
            ' entries. The three "Client Reports" options below carry no instance restriction.
            If IsMenuItemVisible("Destruction Certificates", {Enums.DBAppInstance.Production}) Then
                'Destruction Certificate
                MenuList("Reporting").MenuSubSections("ClientReporting").AddMenuOption(New MenuOption With {.Name = "DestructionCertificate_List", .TopCaption = "Certificates of &Destruction", .LeftCaption = "Certificates of Destruction"})
            End If

            If IsMenuItemVisible("Client Reports") Then
                ' Client Reports
                MenuList("Reporting").MenuSubSections("ClientReporting").AddMenuOption(New MenuOption With {.Name = "SalesOrderLine_Report_Details", .TopCaption = "Client Summa&ry Report", .LeftCaption = "Client Summary Report"})
            End If

            If IsMenuItemVisible("Client Reports") Then
                ' Client Processing Report
                MenuList("Reporting").MenuSubSections("ClientReporting").AddMenuOption(New MenuOption With {.Name = "SalesOrderLine_ProcessingReport_Details", .TopCaption = "Client &Processing Report", .LeftCaption = "Client Processing Report"})
            End If

            If IsMenuItemVisible("Client Reports") Then
                ' Client Portal Reports - used for client specific reports
                MenuList("Reporting").MenuSubSections("ClientReporting").AddMenuOption(New MenuOption With {.Name = "ReportFile_List", .TopCaption = "Cli&ent Portal Reports", .LeftCaption = "Client Portal Reports"})
            End If

#End Region

#Region "Asset Reports"
            MenuList("Reporting").AddSubSection(New MenuSubSection With {.Name = "AssetReporting", .TopCaption = "&Asset Reports", .LeftCaption = "Asset Reports"})


            ' Asset Codes & Failures is the only entry in Asset Reports with an instance deny
            ' list, again naming Production.
            If IsMenuItemVisible("Asset Code and Failures", {Enums.DBAppInstance.Production}) Then
                'AssetCodeandFailures Report
                MenuList("Reporting").MenuSubSections("AssetReporting").AddMenuOption(New MenuOption With {.Name = "AssetServiceItem_CodeAndFailure_List", .TopCaption = "Asset Codes & Failu&res", .LeftCaption = "Asset Codes & Failures"})
            End If

            If IsMenuItemVisible("Asset Storage") Then
                'Asset Storage Report
                MenuList("Reporting").MenuSubSections("AssetReporting").AddMenuOption(New MenuOption With {.Name = "AssetStorage_Report_Details", .TopCaption = "Asset St&orage Report", .LeftCaption = "Asset Storage Report"})
            End If

            If IsMenuItemVisible("Check In Differences") Then
                'Check In Differences
                MenuList("Reporting").MenuSubSections("AssetReporting").AddMenuOption(New MenuOption With {.Name = "SalesOrderLine_CheckInChange_List", .TopCaption = "Check In &Differences", .LeftCaption = "Check In Differences"})
            End If

            If IsMenuItemVisible("Work In Progress") Then
                'Assets- current snapshot
                MenuList("Reporting").MenuSubSections("AssetReporting").AddMenuOption(New MenuOption With {.Name = "AssetStatus_Current_List", .TopCaption = "Work In Progress", .LeftCaption = "Work In Progress"})
            End If

#End Region

#Region "Operative Activity"

            MenuList("Reporting").AddSubSection(New MenuSubSection With {.Name = "OperativeActivity", .TopCaption = "Operative Activit&y", .LeftCaption = "Operative Activity"})

            ' Operative Activity is the sole option of its sub-section and is gated by a group of
            ' the same name.
            If IsMenuItemVisible("Operative Activity") Then
                'Operative Activity
                MenuList("Reporting").MenuSubSections("OperativeActivity").AddMenuOption(New MenuOption With {.Name = "SalesOrderLine_OperativeSummary_Details", .TopCaption = "Operative Activit&y", .LeftCaption = "Operative Activity"})
            End If

#End Region

#Region "Warehouse Reports"
            'Warehouse Reports
            MenuList("Reporting").AddSubSection(New MenuSubSection With {.Name = "WarehouseReporting", .TopCaption = "&Warehouse Reports", .LeftCaption = "Warehouse Reports"})

            ' Both warehouse entries depend on "Warehouse Reports", so denying that group leaves
            ' the Warehouse Reports sub-section with no options.
            If IsMenuItemVisible("Warehouse Reports") Then
                ' WH Stock Locations Summary
                MenuList("Reporting").MenuSubSections("WarehouseReporting").AddMenuOption(New MenuOption With {.Name = "StockLocation_Summary_Details", .TopCaption = "&Warehouse Stock Locations", .LeftCaption = "Warehouse Stock Locations"})
            End If

            If IsMenuItemVisible("Warehouse Reports") Then
                ' WH Stock Analysis
                MenuList("Reporting").MenuSubSections("WarehouseReporting").AddMenuOption(New MenuOption With {.Name = "StockLocation_StockAnalysis_List", .TopCaption = "Stock Anal&ysis", .LeftCaption = "Stock Analysis"})
            End If

#End Region

#End Region

#Region "Data Admin"

            ' Data Admin
            MenuList.Add(New MenuSection With {.Name = "DataAdmin", .TopCaption = "Data Admin", .LeftCaption = "Data Admin", .ShortCutKeyMapping = Keys.M, .ShortCutKeyModifier = Keys.Control})

            ' Data Admin
            MenuList("DataAdmin").AddSubSection(New MenuSubSection With {.Name = "DataAdmin", .TopCaption = "&Data Admin", .LeftCaption = "Data Admin"})

            ' Eight of the seventeen options in this sub-section are gated on the shared "Data
            ' Admin" group. Seven use their own groups, and two borrow groups from other areas:
            ' "Client Invoices" and "System". "Data Admin" also gates the Event Log and the Tools
            ' options entry.
            If IsMenuItemVisible("Data Admin") Then
                'Asset Models
                MenuList("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption With {.Name = "AssetModel_List", .TopCaption = "Asset M&odels", .LeftCaption = "Asset Models"})
            End If

            If IsMenuItemVisible("Data Admin") Then
                'Asset Types
                MenuList("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption With {.Name = "AssetType_List", .TopCaption = "Ass&et Types", .LeftCaption = "Asset Types"})
            End If

            If IsMenuItemVisible("Data Admin") Then
                'Client Report Text
                MenuList("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption With {.Name = "Config_ReportText_Details", .TopCaption = "Client Report Te&xt", .LeftCaption = "Client Report Text"})
            End If

            If IsMenuItemVisible("Destruction Permits") Then
                'Destruction Permits
                MenuList("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption With {.Name = "DestructionPermit_List", .TopCaption = "&Destruction Permits", .LeftCaption = "Destruction Permits"})
            End If

            If IsMenuItemVisible("Client Invoices") Then
                'Debit/Credit Line Types
                MenuList("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption With {.Name = "DebitCreditInvoiceLineType_List", .TopCaption = "Debit & Credit Line T&ypes", .LeftCaption = "Debit & Credit Line Types"})
            End If

            ' Failure Categories is denied on Production, whereas Return Reasons further down is
            ' denied on Demo. The deny list belongs to each entry, not to the section.
            If IsMenuItemVisible("Failure Categories", {Enums.DBAppInstance.Production}) Then
                'Failure Categories
                MenuList("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption With {.Name = "FailureCategory_List", .TopCaption = "F&ailure Categories", .LeftCaption = "Failure Categories"})
            End If

            If IsMenuItemVisible("Data Admin") Then
                'Haulies
                MenuList("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption With {.Name = "Haulier_List", .TopCaption = "&Hauliers", .LeftCaption = "Hauliers"})
            End If

            If IsMenuItemVisible("Data Admin") Then
                'Manufacturer
                MenuList("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption With {.Name = "Manufacturer_List", .TopCaption = "Manufac&turers", .LeftCaption = "Manufacturers"})
            End If

            If IsMenuItemVisible("Data Admin") Then
                'Manufacturer Models
                MenuList("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption With {.Name = "ManufacturerModel_List", .TopCaption = "Man&ufacturer Models", .LeftCaption = "Manufacturer Models"})
            End If

            If IsMenuItemVisible("System") Then
                'Remote Servers
                MenuList("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption With {.Name = "RemoteServer_List", .TopCaption = "Re&mote Servers", .LeftCaption = "Remote Servers"})
            End If

            If IsMenuItemVisible("Data Admin") Then
                'Stock Locations
                MenuList("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption With {.Name = "StockLocation_StockLocation_List", .TopCaption = "Stoc&k Locations", .LeftCaption = "Stock Locations"})
            End If

            If IsMenuItemVisible("Template Files") Then
                'Template Files
                MenuList("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption With {.Name = "TemplateFile_List", .TopCaption = "Tem&plate Files", .LeftCaption = "Template Files"})
            End If

            If IsMenuItemVisible("Data Admin") Then
                'Titles
                MenuList("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption With {.Name = "Title_List", .TopCaption = "T&itles", .LeftCaption = "Titles"})
            End If

            If IsMenuItemVisible("Invoice Line Types") Then
                'Invoice Line Type
                MenuList("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption With {.Name = "InvoiceLineType_List", .TopCaption = "In&voice Line Types", .LeftCaption = "Invoice Line Types"})
            End If

            If IsMenuItemVisible("Nominal Codes") Then
                'Nominal Codes
                MenuList("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption With {.Name = "NominalCode_List", .TopCaption = "N&ominal Codes", .LeftCaption = "Nominal Codes"})
            End If

            If IsMenuItemVisible("Return Reasons", {Enums.DBAppInstance.Demo}) Then
                'Return Reasons
                MenuList("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption With {.Name = "ReturnReason_List", .TopCaption = "&Return Reasons", .LeftCaption = "Return Reasons"})
            End If

            If IsMenuItemVisible("Vat Rates") Then
                'Vat Rates
                MenuList("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption With {.Name = "VatRate_List", .TopCaption = "VAT &Rates", .LeftCaption = "VAT Rates"})
            End If

            ' Audit Trail
            MenuList("DataAdmin").AddSubSection(New MenuSubSection With {.Name = "AuditTrail", .TopCaption = "&Audit Trail", .LeftCaption = "Audit Trail"})

            ' Audit Trail mixes three groups: "Data Admin" for the Event Log, "System" for the
            ' Error Log, and "API Calls" for the two API call lists.
            If IsMenuItemVisible("Data Admin") Then
                'Event Log
                MenuList("DataAdmin").MenuSubSections("AuditTrail").AddMenuOption(New MenuOption With {.Name = "EventLog_List", .TopCaption = "&Event Log", .LeftCaption = "Event Log"})
            End If

            If IsMenuItemVisible("System") Then
                'Error Log
                MenuList("DataAdmin").MenuSubSections("AuditTrail").AddMenuOption(New MenuOption With {.Name = "ErrorLog_List", .TopCaption = "Error &Log", .LeftCaption = "Error Log"})
            End If

            If IsMenuItemVisible("API Calls") Then
                'Check In API Calls
                MenuList("DataAdmin").MenuSubSections("AuditTrail").AddMenuOption(New MenuOption With {.Name = "AssetCheckIn_List", .TopCaption = "Check In API Calls", .LeftCaption = "Check In API Calls"})
            End If

            If IsMenuItemVisible("API Calls") Then
                'Barcode re-sort API Calls
                MenuList("DataAdmin").MenuSubSections("AuditTrail").AddMenuOption(New MenuOption With {.Name = "ConveyorAsset_List", .TopCaption = "Re-Sort AP&I Calls", .LeftCaption = "Re-Sort API Calls"})
            End If

#End Region

#Region "Security"

            ' Security
            MenuList.Add(New MenuSection With {.Name = "Security", .TopCaption = "Security", .LeftCaption = "Security", .ShortCutKeyMapping = Keys.U, .ShortCutKeyModifier = Keys.Control})

            'User Permissions
            MenuList("Security").AddSubSection(New MenuSubSection With {.Name = "UserPermissions", .TopCaption = "&User Permissions", .LeftCaption = "User Permissions"})

            ' Users has its own group, while the two role entries share "User Roles". A user can
            ' therefore manage roles without seeing the user list, or the other way round.
            If IsMenuItemVisible("Users") Then
                'Users
                MenuList("Security").MenuSubSections("UserPermissions").AddMenuOption(New MenuOption With {.Name = "DBUser_List", .TopCaption = "&Users", .LeftCaption = "Users"})
            End If

            If IsMenuItemVisible("User Roles") Then
                'User Roles
                MenuList("Security").MenuSubSections("UserPermissions").AddMenuOption(New MenuOption With {.Name = "DBUserRole_List", .TopCaption = "Use&r Roles", .LeftCaption = "User Roles"})
            End If

            If IsMenuItemVisible("User Roles") Then
                'Role Permissions
                MenuList("Security").MenuSubSections("UserPermissions").AddMenuOption(New MenuOption With {.Name = "DBUserRoleSecurity_List", .TopCaption = "R&ole Permissions", .LeftCaption = "Role Permissions"})
            End If


#End Region

#Region "Tools"

            ' Tools
            MenuList.Add(New MenuSection With {.Name = "Tools", .TopCaption = "Tools", .IsExcludeLeftMenu = True, .ShortCutKeyMapping = Keys.T, .ShortCutKeyModifier = Keys.Control})

            'Change Password
            MenuList("Tools").AddMenuOption(New MenuOption With {.Name = "ChangePassword", .TopCaption = "Change &Password", .IsExcludeLeftMenu = True})

            ' Tools and its entries set IsExcludeLeftMenu, and the Tools section has no
            ' LeftCaption. Change Password, just above, is attached directly to the section with
            ' no visibility check, so it is added for every user who reaches this method. Cache,
            ' by contrast, is a sub-section.
            MenuList("Tools").AddSubSection(New MenuSubSection With {.Name = "Cache", .TopCaption = "&Cache", .LeftCaption = "Cache", .IsExcludeLeftMenu = True})

            MenuList("Tools").AddSubSection(New MenuSubSection With {.Name = "DataProcessing", .TopCaption = "&Data Processing", .LeftCaption = "Data Processing", .IsExcludeLeftMenu = True})
            ' Config_Editor and DBUser_Options_Editor are attached straight onto the Tools
            ' section, not into a sub-section. Unlike the section and Change Password, they set a
            ' LeftCaption and leave IsExcludeLeftMenu unset.
            If IsMenuItemVisible("Data Admin") Then
                'Options
                MenuList("Tools").AddMenuOption(New MenuOption With {.Name = "Config_Editor", .TopCaption = "MI Smart Tech &Options", .LeftCaption = "MI Smart Tech Options"})
            End If
            ' The "Universal Full Access" group gates User Options here and About under Help.
            If IsMenuItemVisible("Universal Full Access") Then
                'User Options
                MenuList("Tools").AddMenuOption(New MenuOption With {.Name = "DBUser_Options_Editor", .TopCaption = "Use&r Options", .LeftCaption = "User Options"})
            End If

            ' Refresh Cache is added with no permission check. It is the only option given a
            ' shortcut key, F5, and no modifier is set for it.
            MenuList("Tools").MenuSubSections("Cache").AddMenuOption(New MenuOption With {.Name = "RefreshCache", .TopCaption = "Refresh Cache", .ShortCutKeyMapping = Keys.F5, .IsExcludeLeftMenu = True})

            ' Redraw Next View is added only for users not denied "System". It shares the Cache
            ' sub-section with Refresh Cache, which is always present, so Cache never ends up
            ' empty.
            If IsMenuItemVisible("System") Then
                MenuList("Tools").MenuSubSections("Cache").AddMenuOption(New MenuOption With {.Name = "RedrawNextView", .TopCaption = "Redraw Next View", .IsExcludeLeftMenu = True})
            End If


#End Region

#Region "Help"


            ' Help
            MenuList.Add(New MenuSection With {.Name = "Help", .TopCaption = "Help", .IsExcludeLeftMenu = True, .ShortCutKeyMapping = Keys.E, .ShortCutKeyModifier = Keys.Control})

            ' About is the only option in Help. If "Universal Full Access" is denied, the Help
            ' section is still added, with no options.
            If IsMenuItemVisible("Universal Full Access") Then
                ' About
                MenuList("Help").AddMenuOption(New MenuOption With {.Name = "About_Editor", .TopCaption = "&About", .LeftCaption = "About"})
            End If


#End Region

            ' Create the menus
            leftMenu.Create(MenuList)
            ' The top menu is built from the same MenuList object the left menu has just received,
            ' so both are created from identical contents, after every section has been filled.
            topMenu.Create(MenuList)

        End Sub

        ''' <summary>
        ''' Returns False when the current user's permission for securityGroup is AccessDenied, or
        ''' when the optional deny list contains the running instance, APSV.AppInstance. Otherwise
        ''' it returns True. The permission test always runs first. Omitting the second argument
        ''' leaves it Nothing, which skips the instance test, and an empty array never matches.
        ''' Example: ("Destruction", {Production}) on Production returns False even for a fully
        ''' permitted user.
        ''' </summary>
        Private Shared Function IsMenuItemVisible(securityGroup As String, Optional accessDeniedAppInstances As IEnumerable(Of Enums.DBAppInstance) = Nothing) As Boolean

            ' Any permission type other than AccessDenied lets the item through, so the menu does not
            ' distinguish between the other permission levels. This dereferences
            ' Settings.WFSV.CurrentUser, so a current user must be set before CreateMenus runs.
            If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType(securityGroup, False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                ' Permission is looked up afresh on every call; nothing is cached across the many
                ' calls CreateMenus makes.
                Return False
            End If

            ' Contains comes from System.Linq, imported above, and accepts the array literals
            ' CreateMenus passes. AndAlso prevents the call when the list is Nothing.
            If accessDeniedAppInstances IsNot Nothing AndAlso accessDeniedAppInstances.Contains(APSV.AppInstance) Then
                Return False
            End If

            ' Reached only when the permission is not AccessDenied and the instance is either
            ' absent from the deny list or no deny list was given.
            Return True

        End Function

    End Class

End Namespace
