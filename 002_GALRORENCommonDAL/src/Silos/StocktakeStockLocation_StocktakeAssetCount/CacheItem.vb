' Carries the one location key that identifies a cached asset-count query and turns it into
' stored-procedure parameters on demand.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Enums


Namespace Silos.StocktakeStockLocation_StocktakeAssetCount
Public Class CacheItem
  Inherits DAL.Framework.CacheItem

  Public Property StocktakeStockLocationID As Integer?

  ''' <summary>
  ''' CreateParameter runs on every read, so each caller gets new parameter objects; Get reads this
  ''' once for Parameters and again for the command.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter) From {
        DAL.Helpers.ParameterHelper.CreateParameter("StocktakeStockLocationID", SqlDbType.Int, ParameterDirection.Input, StocktakeStockLocationID)
      }
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim parameters = New List(Of SqlParameter)
      parameters.AddRange(SQLParameters)

      Return parameters
    End Get
  End Property

  Sub New()
  End Sub

  Sub New(StocktakeStockLocationID As Integer?)
    Me.StocktakeStockLocationID = StocktakeStockLocationID
  End Sub

End Class
End Namespace
