' Tracks, for each area of the dispatch order details screen, the cache entries its data came
' from, and decides whether those entries can still be used. Each module holds CacheItem
' properties as process-wide shared state and has an IsValid function. IsValid returns False when
' an entry is missing, is no longer in its DataLayer cache, or has reached its expiry time, and it
' clears a stale entry as it goes. The grid modules check one entry each. The main and tab filter
' modules check several entries in a fixed order and stop at the first failure. The filter modules
' take the Fields instance so that they test only the combos whose permission is Read.
Imports System.Drawing
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.Data
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.DataAccessLayer
Imports GALROREN.Common.WebserviceInterfaces
Imports RalnoRo.WinForms.Forms
Imports RalnoRo.WinForms.Controls
' RalnoRoDevelopmentCode50UpdateStart
Imports RalnoRo.WinForms.Controls.Grids
' RalnoRoDevelopmentCode50UpdateEnd
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.DAL.Base

Namespace DispatchOrder.Details

#Region "Screen DATA"
''' <summary>
''' Because this is a Module, these properties are process-wide: every open instance of the details
''' screen reads and replaces the same cache entries.
''' </summary>
Module SCREENDATA
    ''' <summary>
    ''' Cache entry for the dispatch order record itself; unlike the combo entries below, it must be
    ''' set for IsValid to return True.
    ''' </summary>
    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' Each combo entry is optional: a value of Nothing means there is nothing to check, not a
    ''' failure.
    ''' </summary>
    Public Property ConsignmentClientIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property DispatchOrderPriorityIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property DispatchOrderTypeIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property DispatchToClientIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property OwnerClientIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property DispatchToAddressIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    ' RalnoRoDevelopmentCode45UpdateStart
    Public Function IsValid() As Boolean

        ' A missing main entry fails at once, before any combo entry is examined.
        If CacheItem Is Nothing Then Return False
        ' An entry is stale if DataLayer no longer has its ID or its expiry has been reached; the
        ' test is <=, so an entry expiring at 10:00:00 and checked at exactly 10:00:00 already
        ' fails. VB's Or evaluates both sides, which works here because CacheItem is known to be
        ' non-null at this point.
        If (Not DataLayer.DispatchOrder.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now) Then
            ' Clearing the entry makes every later call return False at the null check until a new
            ' entry is assigned.
            CacheItem = Nothing
            Return False
        End If

        ' Combo entries are checked in declaration order, and the first stale one returns False,
        ' so entries after it are neither tested nor cleared on that call.
        If ConsignmentClientIDComboBox_CACHEITEM IsNot Nothing AndAlso ( _
        (Not DataLayer.Client_SimpleList.CacheExists(ConsignmentClientIDComboBox_CACHEITEM.CacheItemID) Or ConsignmentClientIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now)) Then
            ConsignmentClientIDComboBox_CACHEITEM = Nothing
            Return False
        End If
        If DispatchOrderPriorityIDComboBox_CACHEITEM IsNot Nothing AndAlso ( _
        (Not DataLayer.DispatchOrderPriority.CacheExists(DispatchOrderPriorityIDComboBox_CACHEITEM.CacheItemID) Or DispatchOrderPriorityIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now)) Then
            DispatchOrderPriorityIDComboBox_CACHEITEM = Nothing
            Return False
        End If
        If DispatchOrderTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso ( _
        (Not DataLayer.DispatchOrderType.CacheExists(DispatchOrderTypeIDComboBox_CACHEITEM.CacheItemID) Or DispatchOrderTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now)) Then
            DispatchOrderTypeIDComboBox_CACHEITEM = Nothing
            Return False
        End If
        ' Checked against the same Client_SimpleList cache as the consignment client entry, but by
        ' its own CacheItemID, so the two entries can expire independently.
        If DispatchToClientIDComboBox_CACHEITEM IsNot Nothing AndAlso ( _
        (Not DataLayer.Client_SimpleList.CacheExists(DispatchToClientIDComboBox_CACHEITEM.CacheItemID) Or DispatchToClientIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now)) Then
            DispatchToClientIDComboBox_CACHEITEM = Nothing
            Return False
        End If
        ' The owner combo is checked against Client_OwnerList, not Client_SimpleList.
        If OwnerClientIDComboBox_CACHEITEM IsNot Nothing AndAlso ( _
        (Not DataLayer.Client_OwnerList.CacheExists(OwnerClientIDComboBox_CACHEITEM.CacheItemID) Or OwnerClientIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now)) Then
            OwnerClientIDComboBox_CACHEITEM = Nothing
            Return False
        End If
        If DispatchToAddressIDComboBox_CACHEITEM IsNot Nothing AndAlso ( _
        (Not DataLayer.Address_ByDispatchOrderID.CacheExists(DispatchToAddressIDComboBox_CACHEITEM.CacheItemID) Or DispatchToAddressIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now)) Then
            DispatchToAddressIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        ' True means the main entry exists and every combo entry that is set is still present and
        ' unexpired.
        Return True

    End Function
    ' RalnoRoDevelopmentCode45UpdateEnd

End Module
#End Region


' RalnoRoDevelopmentCode50UpdateStart
' TEMPLATE: GridScreen_Data.vb
#Region "Grid Screen DispatchOrderAssetType_List - Screen Data"
''' <summary>
''' Same rule as SCREENDATA.IsValid for a single entry: Nothing, absence from
''' DispatchOrderAssetType_List, or a reached expiry gives False, and the last two cases also clear
''' the entry.
''' </summary>
Module DispatchOrderAssetTypeGrid_DATA
    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False
        If (Not DataLayer.DispatchOrderAssetType_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now) Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module

#End Region

#Region "Grid Screen SalesOrderLine_ByDispatchOrderID - Screen Data"
''' <summary>
''' Same single-entry check, against the SalesOrderLine_ByDispatchOrderID cache.
''' </summary>
Module SalesOrderLineGrid_DATA
    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False
        If (Not DataLayer.SalesOrderLine_ByDispatchOrderID.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now) Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module

#End Region

#Region "Grid Screen DispatchOrderStockLocation_StockCageList - Screen Data"
''' <summary>
''' Same single-entry check, against the DispatchOrderStockLocation_StockCageList cache.
''' </summary>
Module DispatchOrderStockLocation_StockCageGrid_DATA
    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False
        If (Not DataLayer.DispatchOrderStockLocation_StockCageList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now) Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module

#End Region

#Region "Grid Screen StockLocation_DispatchPalletList - Screen Data"
''' <summary>
''' Same single-entry check, against the StockLocation_DispatchPalletList cache.
''' </summary>
Module StockLocation_DispatchPalletGrid_DATA
    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False
        If (Not DataLayer.StockLocation_DispatchPalletList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now) Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module

#End Region

#Region "Grid Screen DispatchLoadOrder - Screen Data"
''' <summary>
''' Same single-entry check, against the DispatchLoadOrder cache.
''' </summary>
Module DispatchLoadOrderGrid_DATA
    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False
        If (Not DataLayer.DispatchLoadOrder.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now) Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module

#End Region

#Region "Grid Screen DispatchOrderFile - Screen Data"
''' <summary>
''' Same single-entry check, against the DispatchOrderFile cache.
''' </summary>
Module DispatchOrderFileGrid_DATA
    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False
        If (Not DataLayer.DispatchOrderFile.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now) Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module

#End Region


' RalnoRoDevelopmentCode50UpdateEnd

Module TAB_SALESORDERLINE_FILTER_DATA

    ' form members
    Public Property DispatchApprovedStatusID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' Like DispatchApprovedStatusID_CACHEITEM, these entries are required only when the matching
    ''' filter combo has Read permission.
    ''' </summary>
    Public Property AssetTypeID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property AssetModelID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    ' DATA REQUIRED FOR THIS TAB VALIDATING
    Public Function IsValid(fields As GALROREN.Main.Screens.DispatchOrder.Details.Fields) As Boolean

        ' does the user have read access to this
        If fields.SalesOrderLine_DispatchApprovedStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then

            ' is the cache is still valid - if not then refresh
            If DispatchApprovedStatusID_CACHEITEM Is Nothing Then Return False
            ' Unlike the optional combo entries in SCREENDATA, a Nothing entry here fails the
            ' check once the combo has Read permission, because the line above returns False.
            If (Not DataLayer.DispatchApprovedStatus.CacheExists(DispatchApprovedStatusID_CACHEITEM.CacheItemID) Or DispatchApprovedStatusID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                DispatchApprovedStatusID_CACHEITEM = Nothing
                Return False
            End If
        End If
        ' The permission test is an equality with PermissionType.Read, so for any other permission
        ' value this entry is not checked at all, whether it is Nothing or expired.
        If fields.SalesOrderLine_AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then

            ' is the cache is still valid - if not then refresh
            If AssetTypeID_CACHEITEM Is Nothing Then Return False
            If (Not DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                AssetTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If
        ' The three filters are tested in order and the first failure returns, so a stale asset
        ' model entry is cleared only after the two earlier checks pass.
        If fields.SalesOrderLine_AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then

            ' is the cache is still valid - if not then refresh
            If AssetModelID_CACHEITEM Is Nothing Then Return False
            If (Not DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) Or AssetModelID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                AssetModelID_CACHEITEM = Nothing
                Return False
            End If
        End If

        ' Reaching here means every filter combo with Read permission has a live entry; combos
        ' with any other permission do not affect the result.
        Return True

    End Function

End Module


''' <summary>
''' Uses the same permission-gated check as the sales order line filter, with a single entry
''' validated against DataLayer.Location.
''' </summary>
Module TAB_DISPATCHORDERSTOCKLOCATION_STOCKCAGE_FILTER_DATA

    ' form members
    Public Property LocationID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    ' DATA REQUIRED FOR THIS TAB VALIDATING
    Public Function IsValid(fields As GALROREN.Main.Screens.DispatchOrder.Details.Fields) As Boolean

        ' does the user have read access to this
        If fields.DispatchOrderStockLocation_StockCage_LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then

            ' is the cache is still valid - if not then refresh
            If LocationID_CACHEITEM Is Nothing Then Return False
            ' The pallet filter module below also checks the Location cache, but each module holds
            ' and clears its own entry.
            If (Not DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) Or LocationID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                LocationID_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True

    End Function

End Module


''' <summary>
''' Two permission-gated filter entries are checked in order, location first and then dispatch load;
''' a failed location check returns before the dispatch load entry is examined.
''' </summary>
Module TAB_STOCKLOCATION_DISPATCHPALLET_FILTER_DATA

    ' form members
    Public Property LocationID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' Validated against the DispatchLoad_SimpleList cache.
    ''' </summary>
    Public Property DispatchLoadID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    ' DATA REQUIRED FOR THIS TAB VALIDATING
    Public Function IsValid(fields As GALROREN.Main.Screens.DispatchOrder.Details.Fields) As Boolean

        ' does the user have read access to this
        If fields.StockLocation_DispatchPallet_LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then

            ' is the cache is still valid - if not then refresh
            If LocationID_CACHEITEM Is Nothing Then Return False
            If (Not DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) Or LocationID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                LocationID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If fields.StockLocation_DispatchPallet_DispatchLoadIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then

            ' is the cache is still valid - if not then refresh
            If DispatchLoadID_CACHEITEM Is Nothing Then Return False
            If (Not DataLayer.DispatchLoad_SimpleList.CacheExists(DispatchLoadID_CACHEITEM.CacheItemID) Or DispatchLoadID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                DispatchLoadID_CACHEITEM = Nothing
                Return False
            End If
        End If

        ' As in the other filter modules, a combo whose permission is not Read is skipped, so this
        ' can return True even when both entries are Nothing.
        Return True

    End Function

End Module


End Namespace
