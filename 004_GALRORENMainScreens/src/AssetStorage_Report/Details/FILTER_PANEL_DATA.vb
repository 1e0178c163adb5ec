Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV.DataLayer

Namespace AssetStorage_Report.Details

Friend Module FILTER_PANEL_DATA

    ''' <summary>
    ''' Storage location for Asset Storage Report Filter Panel ConsignmentClientID Filter combo box list data.
    ''' </summary>
    Public Property ConsignmentClientID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Storage location for Asset Storage Report Filter Panel AssetTypeIDFilter combobox list data.
    ''' </summary>
    Public Property AssetTypeID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Storage location for Asset Storage Report Filter Panel AssetModelIDFilter combobox list data.
    ''' </summary>
    Public Property AssetModelID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Function that checks the Asset Storage Report Filter Panel cached data member CacheItem objects 
    ''' to see if they are still viable - if any are not, the function destroys those objects.
    ''' </summary>
    ''' <param name="fields">Report's Fields object, telling us from what data fields it is working.</param>
    ''' <returns><b>Boolean</b> True if all CacheItem objects are still valid to use, False if any had to be destroyed.</returns>
    Public Function IsValid(fields As Fields) As Boolean
        'ConsignmentClientID Filter Cache
        If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
            ' Only combo boxes with Full permission are checked, in the order ConsignmentClientID,
            ' AssetTypeID, AssetModelID; for the others the cache item is ignored whether set or
            ' not.
            If ConsignmentClientID_CACHEITEM Is Nothing Then Return False
            ' Or evaluates both sides, and an expiry equal to Date.Now counts as expired.
            If Not Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) Or Date.Compare(ConsignmentClientID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                ' The first failing item ends the call, so items after it are neither examined nor
                ' cleared in this call.
                ConsignmentClientID_CACHEITEM = Nothing
                Return False
            End If
        End If

        'AssetTypeID Filter Cache
        If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
            If AssetTypeID_CACHEITEM Is Nothing Then Return False
            If Not Common.Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or Date.Compare(AssetTypeID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                AssetTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If

        'AssetModelID Filter Cache
        If fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
            If AssetModelID_CACHEITEM Is Nothing Then Return False
            If Not Common.Helpers.APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) Or Date.Compare(AssetModelID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                AssetModelID_CACHEITEM = Nothing
                Return False
            End If
        End If

        ' This is also reached when no combo box has Full permission, since then nothing is
        ' checked.
        Return True
    End Function
End Module
End Namespace
