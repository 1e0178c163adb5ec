' Keeps cached lookup-list references for five filter combo boxes and checks whether the filter
' panel can reuse them. IsValid checks only the lists whose combo the current user holds
' FullControl over. For each checked list, a missing reference fails, and so does one whose cache
' entry is gone or past its expiry; a stale reference is set to Nothing before returning, so the
' caller has to reload that list.
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Helpers

Namespace SalesOrderLine_ForeignAssetConfirmedBreakdown.List

    Friend Module FILTER_PANEL_DATA
        ''' <summary>
        ''' These module-level properties are shared by every use of this screen in the process;
        ''' Nothing means no cached list is held for that combo yet.
        ''' </summary>
        Public Property OriginatorClientID_CACHEITEM As Global.GALROREN.Common.DAL.Framework.CacheItem
        Public Property ConsignmentClientID_CACHEITEM As Global.GALROREN.Common.DAL.Framework.CacheItem
        Public Property ForeignAssetStatusID_CACHEITEM As Global.GALROREN.Common.DAL.Framework.CacheItem
        Public Property AssetTypeID_CACHEITEM As Global.GALROREN.Common.DAL.Framework.CacheItem
        Public Property LocationID_CACHEITEM As Global.GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Returns on the first failure, so later lists are neither checked nor cleared in that
        ''' call. For example, if the originator item has expired, it is cleared and False is
        ''' returned while an expired location item stays set.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean
            If fields.OriginatorClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.FullControl Then
                If OriginatorClientID_CACHEITEM Is Nothing Then Return False
                ' An expiry equal to the current instant already counts as expired, because the
                ' comparison is <=.
                If Not APSV.DataLayer.Client_SimpleList.CacheExists(OriginatorClientID_CACHEITEM.CacheItemID) Or OriginatorClientID_CACHEITEM.ExpiryDateTime <= Now Then
                    OriginatorClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.FullControl Then
                If ConsignmentClientID_CACHEITEM Is Nothing Then Return False
                ' Reads the same Client_SimpleList cache as the originator combo but through its
                ' own cache item, so the two combos can expire independently.
                If Not APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) Or ConsignmentClientID_CACHEITEM.ExpiryDateTime <= Now Then
                    ConsignmentClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ForeignAssetStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.FullControl Then
                If ForeignAssetStatusID_CACHEITEM Is Nothing Then Return False
                If Not APSV.DataLayer.ForeignAssetStatus.CacheExists(ForeignAssetStatusID_CACHEITEM.CacheItemID) Or ForeignAssetStatusID_CACHEITEM.ExpiryDateTime <= Now Then
                    ForeignAssetStatusID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.FullControl Then
                If AssetTypeID_CACHEITEM Is Nothing Then Return False
                If Not APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or AssetTypeID_CACHEITEM.ExpiryDateTime <= Now Then
                    AssetTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.FullControl Then
                If LocationID_CACHEITEM Is Nothing Then Return False
                If Not APSV.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) Or LocationID_CACHEITEM.ExpiryDateTime <= Now Then
                    LocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Reached only when every list whose combo the user fully controls is present and
            ' fresh; combos without FullControl never block reuse.
            Return True
        End Function

    End Module

End Namespace
