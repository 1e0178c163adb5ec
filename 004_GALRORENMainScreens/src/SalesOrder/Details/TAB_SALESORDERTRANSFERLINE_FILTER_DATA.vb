Namespace SalesOrder.Details

    ''' <summary>
    ''' Cache items of the SalesOrderTransferLine tab's filter combo box. Only a visible filter is checked, and it is not valid with no item.
    ''' Written from its callers in this folder (DataBinder, BusinessLogic, Configuration.ShowScreen).
    ''' An item that is gone from the data layer or has expired is cleared and makes IsValid False.
    ''' </summary>
    Friend Module TAB_SALESORDERTRANSFERLINE_FILTER_DATA

        Public Property AssetTypeID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

        Public Function IsValid(fields As Fields) As Boolean
            If fields.SalesOrderTransferLine_AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.IsVisible Then
                If AssetTypeID_CACHEITEM Is Nothing Then Return False
                If (APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) = False Or AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    AssetTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            Return True
        End Function

    End Module

End Namespace
