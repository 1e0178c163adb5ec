' Keeps one module-wide cache item for the grid's data and tells whether it can still be used.
' IsValid returns True only when the item is set, its ID is still held by the
' StockLocation_DispatchPalletIsCompleteOrClosedList cache and its expiry time lies in the future.
Imports GALROREN.Common
Imports GALROREN.Common.DataHelpers
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI
Imports APSV = GALROREN.Common.Helpers.APSV
Namespace StockLocation_AssignDispatchLoad.Details

    Module Grid_DATA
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
                If Not APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                    ' Dropping the stale item makes later calls return False at the Nothing test
                    ' until a new one is assigned.
                    CacheItem = Nothing
                    Return False
                End If
            End If

            Return True
        End Function
    End Module


End Namespace
