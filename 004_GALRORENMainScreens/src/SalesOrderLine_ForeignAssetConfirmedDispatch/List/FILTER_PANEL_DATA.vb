' Written for SalesOrderLine_ForeignAssetConfirmedDispatch.List from its callers (Configuration), following
' FILTER_PANEL_DATA of the sibling screen SalesOrderLine_ForeignAssetConfirmedBreakdown.List.
Namespace SalesOrderLine_ForeignAssetConfirmedDispatch.List

    Friend Module FILTER_PANEL_DATA
        Public Property OriginatorClientID_CACHEITEM As Global.GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Only a filter whose combo box has full control is checked; an expiry at or before now
        ''' counts as expired and drops the stale item.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean
            If fields.OriginatorClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullControl Then
                If OriginatorClientID_CACHEITEM Is Nothing Then Return False
                If Not GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(OriginatorClientID_CACHEITEM.CacheItemID) Or OriginatorClientID_CACHEITEM.ExpiryDateTime <= Now Then
                    OriginatorClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            Return True
        End Function

    End Module

End Namespace
