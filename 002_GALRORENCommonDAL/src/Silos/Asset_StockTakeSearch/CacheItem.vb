' Holds one cached stock take search result with its two filters, a nullable stock location ID and
' a search text. SQLParameters maps them to stored procedure inputs, and LinqParameters returns a
' separate list of the same two.
Imports System.Linq
Imports Microsoft.Data

Namespace Silos.Asset_StockTakeSearch
Public Class CacheItem
  Inherits Framework.CacheItem

  Public Property StocktakeStockLocationID As Integer?
  Public Property DBSearchText As String

  Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
    Get
      Return New List(Of SqlClient.SqlParameter) From {
        Helpers.ParameterHelper.CreateParameter("StocktakeStockLocationID", SqlDbType.Int, ParameterDirection.Input, StocktakeStockLocationID),
        Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText)
      }
    End Get
  End Property

  Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
    Get
      Dim lst As New List(Of SqlClient.SqlParameter)
      lst.AddRange(SQLParameters)
      Return lst
    End Get
  End Property

  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' The parameterless constructor leaves both filters Nothing. This one sets them, and the API's
  ''' cache lookup compares against these values.
  ''' </summary>
  Public Sub New(
    ByVal StocktakeStockLocationID As Integer?,
    ByVal DBSearchText As String
  )
    Me.StocktakeStockLocationID = StocktakeStockLocationID
    Me.DBSearchText = DBSearchText
  End Sub

End Class
End Namespace
