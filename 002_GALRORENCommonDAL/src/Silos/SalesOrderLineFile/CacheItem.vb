' Caches a SalesOrderLineFile result set keyed by an optional SalesOrderLineFileID and makes
' per-user copies of it. ApplyLinq builds a new item with the same cache metadata. When a web user
' is given, it keeps only the MasterData rows whose CLIENTID that user's row-security data allows;
' with no user it returns a full copy. Fields holds the column names the filter reads.
Imports GALROREN.Common.DAL.Silos.RowSecurity
Imports Microsoft.Data

Namespace Silos.SalesOrderLineFile
  Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Properties"
    Public Property SalesOrderLineFileID As Integer?
#End Region

#Region "Collections"
    ''' <summary>
    ''' A new list and parameter are built on every read, so a caller that changes the list does not
    ''' affect later reads.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim parameters As New List(Of SqlClient.SqlParameter)
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderLineFileID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineFileID))
        Return parameters
      End Get
    End Property
#End Region

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim parameters As New List(Of SqlClient.SqlParameter)
        parameters.AddRange(SQLParameters)
        Return parameters
      End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(SalesOrderLineFileID As Integer?)
      Me.SalesOrderLineFileID = SalesOrderLineFileID
    End Sub

    ''' <summary>
    ''' Returns a new item instead of filtering in place, so the cached MasterData stays whole for
    ''' other users.
    ''' </summary>
    Public Function ApplyLinq(WebUID As Integer?) As CacheItem
      Dim result As New CacheItem(Me.SalesOrderLineFileID)
      result.CacheItemID = Me.CacheItemID
      result.CacheExpiryMins = Me.CacheExpiryMins
      result.ExpiryDateTime = Me.ExpiryDateTime
      result.ProcName = Me.ProcName
      result.RootName = Me.RootName
      result.RootDisplayName = Me.RootDisplayName
      result.IsMaxRows = Me.IsMaxRows

      ' Stays empty when WebUID is Nothing; otherwise holds the distinct CLIENTID values from that
      ' user's row-security data.
      Dim securityClientIDs As New List(Of Integer?)
      If WebUID.HasValue Then
        securityClientIDs = GALROREN.Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(
          GALROREN.Common.Helpers.APSV.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data,
          DAL.Silos.RowSecurity.Fields.CLIENTID
        )
      End If

      If WebUID.HasValue Then
        Dim rowCollection As IEnumerable(Of DataRow)
        Try
          ' Rows with no CLIENTID are kept for every user. Example: with CLIENTIDs 5, Nothing and
          ' 7 and permitted IDs {5}, the first two rows are kept.
          rowCollection = (
            From row As DataRow In Me.MasterData
            Where (Not WebUID.HasValue OrElse
              Not row.Field(Of Integer?)(SalesOrderLineFile.Fields.CLIENTID).HasValue OrElse
              securityClientIDs.Contains(row.Field(Of Integer?)(SalesOrderLineFile.Fields.CLIENTID))
          )
            Select row
          ).ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for SalesOrderLineFile", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so when no row passes, Clone gives an empty
        ' table with the same columns.
        If rowCollection IsNot Nothing AndAlso rowCollection.Count > 0 Then
          result.MasterData = rowCollection.CopyToDataTable()
        Else
          result.MasterData = Me.MasterData.Clone
        End If
      Else

        result.MasterData = Me.MasterData.Copy
      End If

      Return result
    End Function
  End Class

  Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public FILEEXTENSION As String = "FILEEXTENSION"
    Public FILENAME As String = "FILENAME"
    Public ISWEBACCESSIBLE As String = "ISWEBACCESSIBLE"
    Public SALESORDERLINEFILEID As String = "SALESORDERLINEFILEID"
    Public CONTENTTYPE As String = "CONTENTTYPE"
    Public FILEFULLNAME As String = "FILEFULLNAME"
    Public FILESTORAGENAME As String = "FILESTORAGENAME"
  End Module

  Public Class CacheExpiry

  End Class

End Namespace
