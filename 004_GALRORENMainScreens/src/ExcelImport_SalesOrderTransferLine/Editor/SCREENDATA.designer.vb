Option Strict On
Option Explicit On
Namespace ExcelImport_SalesOrderTransferLine.Editor
    Module SCREENDATA

        Public Property CacheItem As Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing OrElse (Not Common.Helpers.APSV.DataLayer.SalesOrder.CacheExists(CacheItem.CacheItemID) Or (CacheItem.ExpiryDateTime <= Date.Now)) Then
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function

    End Module
End Namespace
