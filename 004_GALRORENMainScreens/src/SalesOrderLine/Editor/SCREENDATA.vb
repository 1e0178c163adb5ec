' Holds shared cache handles for the sales order line editor: one for the main data and one for
' each combo box list. IsValid checks the main handle first and then each list handle in turn. A
' handle is stale when its entry no longer exists in its data layer cache or its expiry is at or
' before the current time; IsValid then clears that handle and returns False. Because these are
' module properties, the handles and any clearing are shared by every caller in the process.
Imports System
Imports Newtonsoft.Json
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Forms
Imports RalnoRo.WinForms.Controls
Imports GALROREN.Common.Helpers.APSV

Namespace SalesOrderLine.Editor
Friend Module SCREENDATA
    ''' <summary>
    ''' The main handle is required: while it is Nothing, IsValid always returns False.
    ''' </summary>
    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' List handles are optional: a Nothing list handle is skipped by IsValid rather than treated
    ''' as stale.
    ''' </summary>
    Public Property OriginalAssetTypeIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property OriginalManufactureYearComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property SuggestedOwnerClientIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property OriginalAssetModelIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property OriginalManufacturerIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property OriginalServiceContractIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    '/////////////////////////////////////////////////////////////////////////////////////////////////////////
    ' The IsValid function can be used to test if any cached data is still valid, i.e. to make sure that nothing
    ' has occurred such that the data is more stale than allowed.
    '/////////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Function IsValid() As Boolean

        ' A missing main handle fails at once, before any list handle is looked at.
        If CacheItem Is Nothing Then Return False

        ' Date.Compare returning 0 counts as stale, so an expiry of 10:00:00 checked at exactly
        ' 10:00:00 fails. Or evaluates both sides, but CacheItem is known to be non-null here.
        If Not DataLayer.SalesOrderLine.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
            ' Clearing the handle makes every later call fail at the Nothing check until a new
            ' handle is assigned.
            CacheItem = Nothing
            Return False
        End If

        ' AndAlso guards the null case; each list handle is checked against its own data layer
        ' cache.
        If OriginalAssetTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso _
            (Not DataLayer.AssetType_SimpleList.CacheExists(OriginalAssetTypeIDComboBox_CACHEITEM.CacheItemID) Or Date.Compare(OriginalAssetTypeIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
            ' Only the failing handle is cleared. The checks stop at the first failure, so handles
            ' later in the sequence are neither examined nor cleared on this call.
            OriginalAssetTypeIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        If OriginalManufactureYearComboBox_CACHEITEM IsNot Nothing AndAlso _
            (Not DataLayer.ManufactureYear.CacheExists(OriginalManufactureYearComboBox_CACHEITEM.CacheItemID) Or Date.Compare(OriginalManufactureYearComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
            OriginalManufactureYearComboBox_CACHEITEM = Nothing
            Return False
        End If

        If SuggestedOwnerClientIDComboBox_CACHEITEM IsNot Nothing AndAlso _
            (Not DataLayer.Client_OwnerList.CacheExists(SuggestedOwnerClientIDComboBox_CACHEITEM.CacheItemID) Or Date.Compare(SuggestedOwnerClientIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
            SuggestedOwnerClientIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        If OriginalAssetModelIDComboBox_CACHEITEM IsNot Nothing AndAlso _
            (Not DataLayer.AssetModel_SimpleList.CacheExists(OriginalAssetModelIDComboBox_CACHEITEM.CacheItemID) Or Date.Compare(OriginalAssetModelIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
            OriginalAssetModelIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        If OriginalManufacturerIDComboBox_CACHEITEM IsNot Nothing AndAlso _
            (Not DataLayer.Manufacturer_ByAssetModel.CacheExists(OriginalManufacturerIDComboBox_CACHEITEM.CacheItemID) Or Date.Compare(OriginalManufacturerIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
            OriginalManufacturerIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        If OriginalServiceContractIDComboBox_CACHEITEM IsNot Nothing AndAlso _
            (Not DataLayer.ServiceContract_BySalesOrderID.CacheExists(OriginalServiceContractIDComboBox_CACHEITEM.CacheItemID) Or Date.Compare(OriginalServiceContractIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
            OriginalServiceContractIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        ' Reached only when the main handle is live and every non-null list handle is live.
        Return True
    End Function

End Module
End Namespace
