' Wraps a nullable stocktake stock location ID as a framework cache item and turns it into SQL
' parameters. The one parameter is named StocktakeStockLocationID and is typed as an input Int.
Imports GALROREN.Common.DAL.Framework
Namespace Silos.StocktakeStockLocation
Public Class CacheItem
Inherits GALROREN.Common.DAL.Framework.CacheItem
#Region "Properties"
Public Property StocktakeStockLocationID As Integer?
#End Region
#Region "Methods"
''' <summary>
''' Each read builds a new list holding a newly created parameter, so callers never share parameter
''' objects between reads.
''' </summary>
Public ReadOnly Property SQLParameters As System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
Get
Return New System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter) From {
GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StocktakeStockLocationID", SqlDbType.Int, ParameterDirection.Input, StocktakeStockLocationID)
}
End Get
End Property
''' <summary>
''' Copies the output of SQLParameters into a new list; it currently holds the same single
''' parameter.
''' </summary>
Public ReadOnly Property LinqParameters As System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
Get
Dim l As New List(Of Microsoft.Data.SqlClient.SqlParameter)
l.AddRange(SQLParameters)
Return l
End Get
End Property
Public Sub New()

End Sub
Public Sub New(ByVal StocktakeStockLocationID As Integer?)
Me.StocktakeStockLocationID = StocktakeStockLocationID
End Sub
#End Region
End Class
End Namespace
