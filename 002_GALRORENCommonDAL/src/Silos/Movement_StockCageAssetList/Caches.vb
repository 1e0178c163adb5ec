Option Strict On
Option Explicit On
Option Infer On

Imports Microsoft.Data.SqlClient

Namespace Silos.Movement_StockCageAssetList

''' <summary>
''' Cache expiry
''' </summary>
Public Class CacheExpiry

End Class

''' <summary>
''' Cache item
''' </summary>
Public Class CacheItem
  Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Properties "

  ''' <summary>
  ''' This is both the stored procedure parameter and the key Get matches on. Nothing is a distinct
  ''' key value.
  ''' </summary>
  Public Property FilterStockCageStockLocationID As System.Nullable(Of Integer)

  ''' <summary>
  ''' Gets the parameters for this cache item
  ''' </summary>
  ''' <value>
  ''' Parameters
  ''' </value>
  ''' <returns>
  ''' A list of SQL parameters
  ''' </returns>
  Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
    Get
      Dim Params As New List(Of SqlParameter)
      ' Built afresh on every read, so each command gets its own parameter objects. The name must
      ' match the stored procedure's parameter.
      Params.Add(Helpers.ParameterHelper.CreateParameter("FilterStockCageStockLocationID", SqlDbType.Int, ParameterDirection.Input, Me.FilterStockCageStockLocationID))
      Return Params
    End Get
  End Property

  Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
    Get
      Dim Params As New List(Of SqlParameter)
      Params.AddRange(Me.SQLParameters)
      Return Params
    End Get
  End Property

#End Region

  ''' <summary>
  ''' Creates a new instance of the CacheItem class
  ''' </summary>
  Public Sub New()

  End Sub

 ''' <summary>
 ''' Get uses this so the filter is set before any parameters are built.
 ''' </summary>
 Public Sub New(
              ByVal FilterStockCageStockLocationID As System.Nullable(Of Integer)
            )
    Me.FilterStockCageStockLocationID = FilterStockCageStockLocationID
  End Sub

End Class

End Namespace
