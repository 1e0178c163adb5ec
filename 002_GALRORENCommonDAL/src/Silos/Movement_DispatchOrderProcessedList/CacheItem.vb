' Cache entry for the processed dispatch-order list. Its four properties are both the key that
' API.Get compares and, in the same order, the stored-procedure parameters built by SQLParameters.
' It has no ApplyLinq, so API.Get returns the entry itself.
Imports Microsoft.Data

Namespace Silos.Movement_DispatchOrderProcessedList
  Public Class CacheItem : Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Declarations "

    ' Fields
    Public Property IsCurrentUser As Boolean
    Public Property IsRecent As Boolean
    Public Property StockCageStockLocationName As String
    Public Property DispatchOrderID As Integer?

    ' Properties
    Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
      Get
        ' The Booleans go as Bit, the name as VarChar with no size set, and DispatchOrderID as
        ' Int; a new list is built on every read.
        Return New List(Of SqlClient.SqlParameter) From {
          Helpers.ParameterHelper.CreateParameter("IsCurrentUser", SqlDbType.Bit, ParameterDirection.Input, Me.IsCurrentUser),
          Helpers.ParameterHelper.CreateParameter("IsRecent", SqlDbType.Bit, ParameterDirection.Input, Me.IsRecent),
          Helpers.ParameterHelper.CreateParameter("StockCageStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, Me.StockCageStockLocationName),
          Helpers.ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, Me.DispatchOrderID)
        }
      End Get
    End Property

    ''' <summary>
    ''' Copies a fresh SQLParameters list, so these parameter objects are new as well.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
      Get
        Dim linqParams As New List(Of SqlClient.SqlParameter)
        linqParams.AddRange(SQLParameters)
        Return linqParams
      End Get
    End Property

#End Region

#Region " Constructor "

    Sub New()

    End Sub

    ''' <summary>
    ''' API.Get calls this with named arguments; the values become the cache key.
    ''' </summary>
    Sub New(IsCurrentUser As Boolean, IsRecent As Boolean, StockCageStockLocationName As String, DispatchOrderID As Integer?)

      Me.IsCurrentUser = IsCurrentUser
      Me.IsRecent = IsRecent
      Me.StockCageStockLocationName = StockCageStockLocationName
      Me.DispatchOrderID = DispatchOrderID

    End Sub

#End Region

  End Class

End Namespace
