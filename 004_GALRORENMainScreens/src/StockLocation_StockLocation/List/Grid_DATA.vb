' Holds one shared cache item for the stock location list grid query and checks whether it is
' still cached and unexpired.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Interfaces.BusinessObjects
Imports GALROREN.Common.Strings
Imports GALROREN.Main.Extensions
Imports RalnoRo.WinForms.Extensions

Namespace StockLocation_StockLocation.List
    Module Grid_DATA
        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean
            ' Determine if the query was cached and is it still in cache

            If CacheItem Is Nothing Then Return False
            ' An item whose ExpiryDateTime equals the current time counts as expired. Either
            ' failure clears the shared item, so the next call returns False straight away.
            If APSV.DataLayer.StockLocation_StockLocationList.CacheExists(CacheItem.CacheItemID) = False OrElse
               CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function


    End Module

End Namespace
