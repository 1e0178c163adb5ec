' Written for SalesOrderLine_Quarantine.List from its callers (Configuration), following
' FILTER_PANEL_DATA of SalesOrderLine_ForeignAssetConfirmedDispatch.List.
Namespace SalesOrderLine_Quarantine.List

    Friend Module FILTER_PANEL_DATA
        Public Property ConsignmentClientID_CACHEITEM As Global.GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Only a filter whose combo box has full control is checked; an expiry at or before now
        ''' counts as expired and drops the stale item.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean
            If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullControl Then
                If ConsignmentClientID_CACHEITEM Is Nothing Then Return False
                If Not GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) Or ConsignmentClientID_CACHEITEM.ExpiryDateTime <= Now Then
                    ConsignmentClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            Return True
        End Function

    End Module

End Namespace
