' Keeps the single cache item for the delivery pallet list grid and reports whether the data layer
' cache still holds it unexpired.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Components.Base
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.Reporting
Imports RalnoRo.WinForms.Forms
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework.TableView
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL.Framework
Namespace StockLocation_DeliveryPallet.List
Module Grid_DATA
  Private _CacheItem As CacheItem
  Public Property CacheItem As CacheItem
    Get
      Return _CacheItem
    End Get
    Set(ByVal value As CacheItem)
      _CacheItem = value
    End Set
  End Property

  Public Function IsValid() As Boolean
    Dim _Pass As Boolean = True

    ' Unlike the filter checks, this runs without any permission gate; a missing, evicted or
    ' expired item yields False, and the last two also clear the stored item so the next call sees
    ' Nothing.
    If CacheItem Is Nothing Then
      _Pass = False
    ElseIf (Not APSV.DataLayer.StockLocation_DeliveryPalletList.CacheExists(CacheItem.CacheItemID)) Or _
       CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      _Pass = False
    End If

    Return _Pass
  End Function

End Module
End Namespace
