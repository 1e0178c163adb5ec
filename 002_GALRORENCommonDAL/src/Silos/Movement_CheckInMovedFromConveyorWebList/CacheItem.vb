' Cache entry for the check-in list. WebUID is both the key that API.Get matches on and the only
' stored-procedure parameter. ApplyLinq turns a cached entry into the per-user result by copying
' its metadata and filtering MasterData down to the clients that RowSecurity grants to that
' WebUID.
Imports Microsoft.Data
Imports GALROREN.Common.Helpers

Namespace Silos.Movement_CheckInMovedFromConveyorWebList
  Public Class CacheItem : Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Declarations "

    ' Fields
    Public Property [WebUID] As Integer?

    ' Properties
    Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
      Get
        ' A new list with new parameter objects is built on each read.
        Return New List(Of SqlClient.SqlParameter) From {
          Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, [WebUID])
        }
      End Get
    End Property

    ''' <summary>
    ''' Built from a fresh read of SQLParameters, so its parameter objects are distinct from any
    ''' earlier list.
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

    Sub New([WebUID] As Integer?)

      Me.[WebUID] = [WebUID]

    End Sub

#End Region

#Region " Methods "

    Public Function ApplyLinq([WebUID] As Integer?) As CacheItem

      ' The new item takes this entry's WebUID, not the argument; the argument only chooses the
      ' filter.
      Dim cacheItem As New CacheItem(Me.[WebUID])

      cacheItem.CacheItemID = Me.CacheItemID
      cacheItem.CacheExpiryMins = Me.CacheExpiryMins
      cacheItem.ExpiryDateTime = Me.ExpiryDateTime
      cacheItem.ProcName = Me.ProcName
      cacheItem.RootName = Me.RootName
      cacheItem.RootDisplayName = Me.RootDisplayName
      ' Only these fields carry over; QueryTimeout, MaxRows and Parameters are not copied.
      cacheItem.IsMaxRows = Me.IsMaxRows

      Dim securityClients As New List(Of Integer?)

      If [WebUID].HasValue Then
        ' The distinct CLIENTID values are the clients this user may see; an empty list keeps only
        ' rows whose CLIENTID is null.
        securityClients = GALROREN.Common.Helpers.APSV.DataLayer.RowSecurity.[Get](Nothing, [WebUID], False, True).Data.DistinctValues(Of Integer?)(RowSecurity.Fields.CLIENTID)
      End If

      If [WebUID].HasValue Then
        Dim filteredRows As IEnumerable(Of DataRow)
        Try
          ' A null CLIENTID is always kept. Example: clients {3,7} and rows 3, 5 and null keep 3
          ' and null. ToList runs the query here, so errors while evaluating it surface inside
          ' this Try, not at Count or CopyToDataTable.
          filteredRows = (From row In Me.MasterData Where (If([WebUID].HasValue, If(row.Field(Of Integer?)(Fields.CLIENTID).HasValue, securityClients.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True), True))
                           Select row).ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for Movement_CheckInMovedFromConveyorWebList", ex)
        End Try
        ' CopyToDataTable throws on an empty sequence, so when no rows match, an empty Clone that
        ' keeps the columns is used instead.
        If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
          cacheItem.MasterData = filteredRows.CopyToDataTable
        Else
          cacheItem.MasterData = Me.MasterData.Clone
        End If
      Else
        ' Without a WebUID no rows are filtered, but Copy still gives the caller its own table.
        cacheItem.MasterData = Me.MasterData.Copy
      End If

      Return cacheItem

    End Function

#End Region

  End Class

End Namespace
