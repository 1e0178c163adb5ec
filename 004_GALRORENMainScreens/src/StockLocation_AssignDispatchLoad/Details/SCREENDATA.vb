' Holds one shared cache item for the screen's main record and checks it the same way as the
' grid's: it must be present, still in the DispatchLoad cache and not past its expiry.
Imports GALROREN.Common
Imports GALROREN.Common.DataHelpers
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI

Namespace StockLocation_AssignDispatchLoad.Details
    Module SCREENDATA
        Private _CacheItem As Common.DAL.Framework.CacheItem

        Public Property CacheItem As Common.DAL.Framework.CacheItem
            Get
                Return _CacheItem
            End Get
            Set(ByVal Value As Common.DAL.Framework.CacheItem)
                _CacheItem = Value
            End Set
        End Property


        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            Else
                ' An item whose expiry equals the current time is rejected here and then cleared,
                ' so it stays invalid until it is replaced.
                If Not APSV.DataLayer.DispatchLoad.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                    CacheItem = Nothing
                    Return False
                End If
            End If

            Return True
        End Function


    End Module
End Namespace
