' Decides whether the cached lookup data behind the destruction certificate list's three filter
' combo boxes can still be reused. The cache items are module-level properties shared by every
' caller. IsValid checks each combo in turn and returns at the first failure, clearing that stale
' item so later checks fail until a new one is assigned.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.DataLayer.Responses
Imports GALROREN.Common.Helpers

Namespace DestructionCertificate.List
Module FILTER_PANEL_DATA

    Public Property DestructionCertificateStatusID_CACHEITEM As CacheItem
    Public Property ConsignmentClientID_CACHEITEM As CacheItem
    Public Property AssetTypeID_CACHEITEM As CacheItem

    Public Function IsValid(fields As Fields) As Boolean

        ' Combos that are not both visible and enabled are skipped, so their cache state can never
        ' make the panel invalid.
        If fields.DestructionCertificateStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VisibleEnabled Then
            If DestructionCertificateStatusID_CACHEITEM Is Nothing Then Return False

            ' An entry is stale when its data layer cache no longer holds the ID or its expiry is
            ' at or before now, so an expiry equal to the current time already fails.
            If Not APSV.DataLayer.DestructionCertificateStatus.CacheExists(DestructionCertificateStatusID_CACHEITEM.CacheItemID) Or DestructionCertificateStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                DestructionCertificateStatusID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VisibleEnabled Then
            If ConsignmentClientID_CACHEITEM Is Nothing Then Return False

            If Not APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) Or ConsignmentClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ConsignmentClientID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VisibleEnabled Then
            If AssetTypeID_CACHEITEM Is Nothing Then Return False

            If Not APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                AssetTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True
    End Function

End Module
End Namespace
