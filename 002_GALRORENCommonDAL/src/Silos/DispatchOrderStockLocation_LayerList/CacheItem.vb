' Cached result item that carries the two lookup keys for the layer list query. SQLParameters
' turns the keys into DispatchOrderID (Int) and StockCageStockLocationName (VarChar) input
' parameters, rebuilt on each read. LinqParameters copies that list.
Namespace Silos.DispatchOrderStockLocation_LayerList
  Public Class CacheItem
    Inherits Framework.CacheItem
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Stores both keys so API.Get can match cached entries and build parameters; the parameterless
    ''' constructor leaves them Nothing.
    ''' </summary>
    Public Sub New(DispatchOrderID? As Integer, StockCageStockLocationName As String)
      Me.DispatchOrderID = DispatchOrderID
      Me.StockCageStockLocationName = StockCageStockLocationName
    End Sub
    Public Overloads Property DispatchOrderID As Integer?
    Public Overloads Property StockCageStockLocationName As String
    ''' <summary>
    ''' Hides the base member, and values are read at call time, so changing a key changes the next
    ''' list.
    ''' </summary>
    Public Overloads ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        SQLParameters = New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
          Helpers.ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID),
          Helpers.ParameterHelper.CreateParameter("StockCageStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockCageStockLocationName)
        }
      End Get
    End Property
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        LinqParameters = New List(Of Microsoft.Data.SqlClient.SqlParameter)
        LinqParameters.AddRange(SQLParameters)
      End Get
    End Property
  End Class
End Namespace
