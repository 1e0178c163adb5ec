' Checks that the cached client list behind the client filter combo box is still present and
' unexpired, but only when that control is read-write; otherwise it passes unchecked.
Imports RalnoRo.WinForms.Security

Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV.DataLayer

Namespace AssetPreCheckIn.Details

Module FILTER_PANEL_DATA

    Public Property ConsignmentClientID_CACHEITEM As CacheItem

    Public Function IsValid(fields As Fields) As Boolean

        If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
            If ConsignmentClientID_CACHEITEM Is Nothing Then Return False
            ' Clearing a stale item makes later calls return False at the Nothing check.
            If Not Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) Or ConsignmentClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ConsignmentClientID_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True

    End Function

End Module

End Namespace
