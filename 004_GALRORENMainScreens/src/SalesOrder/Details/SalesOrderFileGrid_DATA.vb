Namespace SalesOrder.Details

    ''' <summary>
    ''' Cache items of the SalesOrderFile grid.
    ''' Written from its callers in this folder (DataBinder, BusinessLogic, Configuration.ShowScreen).
    ''' An item that is gone from the data layer or has expired is cleared and makes IsValid False.
    ''' </summary>
    Friend Module SalesOrderFileGrid_DATA

        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If CacheItem IsNot Nothing AndAlso (APSV.DataLayer.SalesOrderFile.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now) Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function

    End Module

End Namespace
