' Holds a cached result of remote-server rows together with two optional filter keys, and turns
' those keys into stored-procedure parameters. ApplyLinq makes a new item that carries this item's
' cache metadata and this item's MasterData filtered in memory by the given keys. A Nothing key
' matches every row. If no row matches, the new item gets an empty table with the same columns.
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Helpers.ParameterHelper

Namespace Silos.RemoteServer
Public Class CacheItem
  Inherits Framework.CacheItem

  Public Property RemoteServerID As Integer?
  Public Property ServerTypeID As Integer?

  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      ' Both parameters are always built, even when a key is Nothing, so the list always has two
      ' entries.
      Dim retVal As New List(Of SqlClient.SqlParameter)({
        CreateParameter("RemoteServerID", SqlDbType.Int, ParameterDirection.Input, Me.RemoteServerID),
        CreateParameter("ServerTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ServerTypeID)
        })
      Return retVal
    End Get
  End Property

  ''' <summary>
  ''' Holds the same two entries as SQLParameters, so its count is always 2 and ApplyLinq takes the
  ''' filtering branch.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim retVal As New List(Of SqlClient.SqlParameter)
      retVal.AddRange(SQLParameters)
      Return retVal
    End Get
  End Property

  Public Sub New()
  End Sub
  Public Sub New(RemoteServerID As Integer?, ServerTypeID As Integer?)
    Me.RemoteServerID = RemoteServerID
    Me.ServerTypeID = ServerTypeID
  End Sub

  Public Function ApplyLinq(RemoteServerID As Integer?, ServerTypeID As Integer?) As CacheItem
    ' The next two lines overwrite the constructor values, so the new item is keyed by the filter
    ' arguments rather than by this item's keys.
    Dim retVal As New CacheItem(Me.RemoteServerID, Me.ServerTypeID)
    retVal.RemoteServerID = RemoteServerID
    retVal.ServerTypeID = ServerTypeID

    ' The filtered item keeps this item's ID, expiry and procedure details, so it shares this
    ' item's cache identity.
    retVal.CacheItemID = Me.CacheItemID
    retVal.CacheExpiryMins = Me.CacheExpiryMins
    retVal.ExpiryDateTime = Me.ExpiryDateTime
    retVal.ProcName = Me.ProcName
    retVal.RootName = Me.RootName
    retVal.RootDisplayName = Me.RootDisplayName
    retVal.IsMaxRows = Me.IsMaxRows

    If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
      Dim row As IEnumerable(Of DataRow)
      ' Each key either is Nothing or must equal its column. For example, RemoteServerID 5 with
      ' ServerTypeID Nothing keeps every row whose REMOTESERVERID is 5, whatever its SERVERTYPEID.
      Try
        ' ToList runs the query here, so this Try covers reading the rows, not only building it.
        row = (From row1 In Me.MasterData Where
              (RemoteServerID Is Nothing OrElse ((Not RemoteServerID Is Nothing) AndAlso row1.Field(Of Integer?)(Fields.REMOTESERVERID) = RemoteServerID)) AndAlso
              (ServerTypeID Is Nothing OrElse ((Not ServerTypeID Is Nothing) AndAlso row1.Field(Of Integer?)(Fields.SERVERTYPEID) = ServerTypeID))
        Select row1).ToList()
      Catch ex As Exception
        ' The original error is kept as the inner exception.
        Throw New Exception("Linq filtering exception for RemoteServer", ex)
      End Try
      If row IsNot Nothing AndAlso row.Count > 0 Then
        retVal.MasterData = row.CopyToDataTable
      Else
        ' Clone copies only the schema. This branch is needed because CopyToDataTable cannot build
        ' a table from zero rows.
        retVal.MasterData = Me.MasterData.Clone
      End If
    Else
      retVal.MasterData = Me.MasterData.Copy
    End If

    Return retVal
  End Function
End Class
End Namespace
