' Carries the optional dispatch pallet stock location ID that keys a cached result, and turns it
' into the stored procedure's only parameter.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers
Namespace Silos.StockLocation_DispatchLayerList
  Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Declarations"
    Public Property DispatchPalletStockLocationID As Integer?
#End Region

#Region "New"
    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(DispatchPalletStockLocationID As Integer?)
      MyBase.New()
      Me.DispatchPalletStockLocationID = DispatchPalletStockLocationID
    End Sub
#End Region

#Region "SQL Parameters"
    ''' <summary>
    ''' Builds a new list and a new SqlParameter on every read, so each command can receive its own
    ''' parameter objects.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
          ParameterHelper.CreateParameter("DispatchPalletStockLocationID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, DispatchPalletStockLocationID)
        }
      End Get
    End Property
#End Region

#Region "Linq Paremeters"
    ''' <summary>
    ''' Returns a separate list holding the same parameter as SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
      Get
        Dim l As New List(Of SqlParameter)
        l.AddRange(SQLParameters)
        Return l
      End Get
    End Property
#End Region

  End Class
End Namespace
