' Holds module-level cache handles for the editor's main data and for the lists behind five of its
' combo boxes. Because a module's members are shared, every open editor uses the same handles.
' IsValid checks the main handle and then each combo handle in turn. A handle fails if the data
' layer no longer reports it or if it has expired. The first handle that fails is set to Nothing
' and the check stops there.
Option Strict On
Option Explicit On
Imports GALROREN.Common
Imports RalnoRo.WinForms.Helpers
Namespace ServiceContractAssignment.Editor
Module SCREENDATA
    ''' <summary>
    ''' The main handle is required. If it is Nothing, IsValid returns False at once.
    ''' </summary>
    Public Property CacheItem As DAL.Framework.CacheItem
    Public Property ManufactureYearFromComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property ManufactureYearToComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property AssetModelIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property ModelGroupIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property ManufacturerIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Checks to see if the cache items are valid. If a cache is not in a valid state, removes it and returns false.
    ''' </summary>
    Function IsValid() As Boolean
        'Check Main form cache & remove data if invalid
        If CacheItem Is Nothing Then Return False
        ' Or does not short-circuit, so CacheExists runs even when the expiry test alone would
        ' fail. The test uses <=, so an expiry of exactly Date.Now counts as expired.
        If Not GALROREN.Common.Helpers.APSV.DataLayer.ServiceContractAssignment.CacheExists(CacheItem.CacheItemID) Or (CacheItem.ExpiryDateTime <= Date.Now) Then
            CacheItem = Nothing
            Return False
        End If

        ' A combo handle that is Nothing is skipped rather than treated as invalid. Only handles
        ' that were actually set get checked.
        If Not ManufactureYearFromComboBox_CACHEITEM Is Nothing Then
            If Not GALROREN.Common.Helpers.APSV.DataLayer.ManufactureYear.CacheExists(ManufactureYearFromComboBox_CACHEITEM.CacheItemID) Or (ManufactureYearFromComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ManufactureYearFromComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        If Not ManufactureYearToComboBox_CACHEITEM Is Nothing Then
            ' The From and To year combos are both checked against the same ManufactureYear data
            ' layer cache.
            If Not GALROREN.Common.Helpers.APSV.DataLayer.ManufactureYear.CacheExists(ManufactureYearToComboBox_CACHEITEM.CacheItemID) Or (ManufactureYearToComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ManufactureYearToComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        If Not AssetModelIDComboBox_CACHEITEM Is Nothing Then
            If Not GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_ByServiceContract.CacheExists(AssetModelIDComboBox_CACHEITEM.CacheItemID) Or (AssetModelIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                AssetModelIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        If Not ModelGroupIDComboBox_CACHEITEM Is Nothing Then
            If Not GALROREN.Common.Helpers.APSV.DataLayer.ModelGroup.CacheExists(ModelGroupIDComboBox_CACHEITEM.CacheItemID) Or (ModelGroupIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ModelGroupIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        If Not ManufacturerIDComboBox_CACHEITEM Is Nothing Then
            If Not GALROREN.Common.Helpers.APSV.DataLayer.Manufacturer_ByModelGroupOrAssetModel.CacheExists(ManufacturerIDComboBox_CACHEITEM.CacheItemID) Or (ManufacturerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ManufacturerIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        ' This is reached only when the main handle passes and every non-Nothing combo handle
        ' passes. For example, main valid, year handles Nothing and model handle valid returns
        ' True.
        Return True
    End Function

End Module
End Namespace
