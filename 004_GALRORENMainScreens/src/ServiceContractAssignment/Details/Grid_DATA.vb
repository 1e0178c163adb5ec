' Checks whether the shared grid list cache handle is still known to the data layer and unexpired,
' and clears it when it is not.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace ServiceContractAssignment.Details

Module Grid_DATA
#Region "Properties"

    Public Property CacheItem As CacheItem
#End Region
#Region "Methods"
    Public Function IsValid() As Boolean

        'ServiceContractAssignment_List
        If CacheItem Is Nothing Then Return False
        If Not APSV.DataLayer.ServiceContractAssignment_List.CacheExists(CacheItem.CacheItemID) _
           Or DateTime.Compare(CacheItem.ExpiryDateTime, DateTime.Now) <= 0 Then
            ' Dropping the handle makes later calls return False immediately until a new one is
            ' set.
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

#End Region

End Module
End Namespace
