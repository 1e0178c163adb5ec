' On ScreenClosed, reloads the sales order line named by the editor's SalesOrderLineID. If the
' line's stored asset differs from the editor's AssetID, it queues navigation to that asset's
' details screen.
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Namespace SalesOrderLine_AssetSerialNo.Editor
Public Class CustomMethods
  Inherits RalnoRo.WinForms.Base.CustomMethods
  Private ReadOnly _cfg As Configuration
  Friend Sub New(config As Configuration)
    _cfg = config
  End Sub

  Friend Function ScreenClosed() As Common.Structures.ICustomMethodResult
    Dim CacheItem = APSV.DataLayer.SalesOrderLine.Get(_cfg.Fields.SalesOrderLineID, Nothing)
    ' A failed load, or a result that is not exactly one row, returns an error result and queues
    ' no navigation.
    If Not CacheItem.Success Then Return New CustomMethodError(CacheItem)
    If Not CacheItem.IsSingleRow Then Return New CustomMethodSingleRowDataError(CacheItem)

    If _cfg.Fields.AssetID <> CacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.SalesOrderLine.Fields.ASSETID) Then
      App.MainForm.NextScreenNavigation = New RalnoRo.WinForms.Models.NavigationItem With {.ConfigurationType = GetType(Asset.Details.Configuration),
                                                                                 .SpawnParameters = New Asset.Details.SpawnParameters With
                {.AssetID = CacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.SalesOrderLine.Fields.ASSETID)}}
    End If
    ' Success is returned whether or not navigation was queued.
    Return New CustomMethodSuccess()
  End Function
End Class
End Namespace
