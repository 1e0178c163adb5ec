' Cache entry for the repat asset action list, holding the owner client, added date and import
' status filters, building stored procedure parameters from them, and deriving filtered copies of
' its cached table for narrower requests.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.RepatAssetAction_List
	Public Class CacheItem
		Inherits GALROREN.Common.DAL.Framework.CacheItem

    Property OwnerClientID As Integer?
    Property AddedDate As Date?
    Property ImportStatusID As Integer?
    ''' <summary>
    ''' Builds a fresh three-parameter list on each read, so changes to a returned list do not
    ''' affect the entry.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
          ParameterHelper.CreateParameter("OwnerClientID", SqlDbType.[Int], ParameterDirection.Input, OwnerClientID),
          ParameterHelper.CreateParameter("AddedDate", SqlDbType.[Date], ParameterDirection.Input, AddedDate),
          ParameterHelper.CreateParameter("ImportStatusID", SqlDbType.[Int], ParameterDirection.Input, ImportStatusID)
        }
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim result As New List(Of SqlParameter)

        result.AddRange(SQLParameters)

        Return result
      End Get
    End Property

    Sub New()

    End Sub

    Sub New(OwnerClientID As Integer?, AddedDate As Date?, ImportStatusID As Integer?)
      Me.OwnerClientID = OwnerClientID
      Me.AddedDate = AddedDate
      Me.ImportStatusID = ImportStatusID
    End Sub

    ''' <summary>
    ''' Copies this entry's metadata into a new item that takes the caller's owner and status but
    ''' keeps this entry's added date, then filters MasterData by those two values.
    ''' </summary>
    Public Function ApplyLinq(OwnerClientID As Integer?, ImportStatusID As Integer?) As CacheItem
      Dim result As New CacheItem(Me.OwnerClientID, Me.AddedDate, Me.ImportStatusID)
      result.OwnerClientID = OwnerClientID
      result.ImportStatusID = ImportStatusID
      result.CacheItemID = Me.CacheItemID
      result.CacheExpiryMins = Me.CacheExpiryMins
      result.ExpiryDateTime = Me.ExpiryDateTime
      result.ProcName = Me.ProcName
      result.RootName = Me.RootName
      result.RootDisplayName = Me.RootDisplayName
      result.IsMaxRows = Me.IsMaxRows

      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
        Dim resultData As IEnumerable(Of DataRow)
        Try
          ' A row passes when a filter is Nothing or its column equals the filter value; ToList
          ' runs the query here so column errors surface inside this Try.
          resultData = (From row In Me.MasterData Where (result.OwnerClientID Is Nothing OrElse (result.OwnerClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.OWNERCLIENTID) = result.OwnerClientID)) AndAlso (result.ImportStatusID Is Nothing OrElse (result.ImportStatusID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.IMPORTSTATUSID) = result.ImportStatusID)) Select row).ToList()
        Catch ex As Exception
          ' Wraps any filtering failure with the silo name, keeping the original as the inner
          ' exception.
          Throw New Exception("Linq filtering exception for RepatAssetAction_List", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so no matches yield a Clone of the table:
        ' same columns, no rows.
        If resultData IsNot Nothing AndAlso resultData.Count > 0 Then
          result.MasterData = resultData.CopyToDataTable
        Else
          result.MasterData = Me.MasterData.Clone
        End If
      Else
        result.MasterData = Me.MasterData.Copy
      End If

      Return result
    End Function


  End Class

End Namespace
