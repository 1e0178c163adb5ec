' Serves the sales-order-line dispatch and destruction list for an originator client, or for all
' clients. It keeps loaded results in memory and only calls the stored procedure when no usable
' entry exists. API.Get drops expired entries, looks for a reusable one and loads from the
' database on a miss. On a successful call it returns a filtered copy built by
' CacheItem.ApplyLinq. CacheItem's OriginatorClientID drives both the SQL parameter and the
' in-memory row filter, which reads the column names held in Fields.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.GeneralHelpers


Namespace Silos.SalesOrderLine_ForeignAssetDispatchDestructionList

  Public Class API


#Region " Fields "

#Region " Private  Fields "

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_ForeignAssetDispatchDestructionList"

#End Region

#Region " Public  Fields "

    ''' <summary>
    ''' True only when exactly one entry has this ID; no match and duplicate matches both give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

#Region "Constructors"


    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#End Region


#End Region

#End Region

#Region " Methods "

#Region " Get "

    ''' <summary>
    ''' Returns rows for one originator client, or for all clients when OriginatorClientID is
    ''' Nothing.
    ''' </summary>
    Public Function [Get](Optional ByVal OriginatorClientID As Integer? = Nothing) As CacheItem

      ' This empty entry is replaced if a cached match is found, so MasterData still being Nothing
      ' afterwards means a load is needed.
      Dim cacheItem As New CacheItem(OriginatorClientID)
      cacheItem.ProcName = "usp_GetSalesOrderLine_ForeignAssetDispatchDestructionList"
      cacheItem.RootName = "SalesOrderLine_ForeignAssetDispatchDestructionList"
      cacheItem.RootDisplayName = "SalesOrderLine_ForeignAssetDispatchDestructionList"
      Dim errMessage As String = Nothing


      APSV.LastActivityDateTime = DateTime.Now()
      Try

        ' Takes each entry out once and puts back only those not yet expired, which drops expired
        ' ones; the loop bound is read once at the start.
        For i As Integer = 1 To Me.CacheItemList.Count
          Dim expiredItem As CacheItem = Nothing
          If Me.CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(expiredItem)
        Next

        For Each cachedItem As CacheItem In Me.CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

          ' A truncated load may lack rows for other clients, so it is reused only for the client
          ' it was loaded for.
          If cachedItem.IsMaxRows Then
            If Not ExactMatch(cachedItem.OriginatorClientID, OriginatorClientID) Then Continue For
            cacheItem = cachedItem
            Exit For
          End If

          ' An untruncated load made without a client holds every client's rows. For example, an
          ' entry loaded with Nothing can serve Get(7), and ApplyLinq then keeps only client 7's
          ' rows.
          If cachedItem.OriginatorClientID Is Nothing OrElse ExactMatch(cachedItem.OriginatorClientID, OriginatorClientID) Then
            cacheItem = cachedItem
            Exit For
          End If

        Next


        If cacheItem.MasterData Is Nothing Then

          cacheItem.CacheItemID = (DateTime.Now.Ticks)
          cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ForeignAssetDispatchDestructionList)
          cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ForeignAssetDispatchDestructionList)
          cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ForeignAssetDispatchDestructionList)

          Using connection As New GALROREN.Common.DAL.Framework.Connection, da As New SqlDataAdapter

            Dim dt As New DataTable
            Dim eventLogID As Long = DateTime.Now.Ticks

            ' SQLParameters builds a new list on each read, so the list recorded here and the one
            ' attached to the command are separate.
            cacheItem.Parameters = cacheItem.SQLParameters

            Try
              APSV.ShowDALHourGlass?.Invoke()
              ' OpenConn reports failure by return value, so it is raised here to reach the
              ' Finalise error path.
              If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                Throw New System.Exception(connection.ConnectionError)
              End If

              Dim cmd As New SqlCommand With {
                .Connection = connection.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = cacheItem.QueryTimeout,
                .CommandText = cacheItem.ProcName
              }
              cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
              da.SelectCommand = cmd
              dt.BeginLoadData()
              da.Fill(dt)
              dt.EndLoadData()
              Dim rowCount As Integer = dt.Rows.Count
              ' For example, MaxRows 500 with 620 rows returned keeps the first 500 and sets
              ' IsMaxRows. When MaxRows is Nothing the comparison is not True, so nothing is cut.
              If rowCount > cacheItem.MaxRows Then
                cacheItem.IsMaxRows = True
                dt = dt.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable
              End If
              cacheItem.MasterData = dt
              ' Cached before Finalise, and only when the load finished without throwing.
              Me.CacheItemList.Add(cacheItem)
              cacheItem.Finalise(errMessage, eventLogID, Nothing, Nothing, Nothing, False)

            Catch sqlEx As SqlException
              cacheItem.Finalise(errMessage, eventLogID, Nothing, Nothing, sqlEx, False)

            Catch ex As Exception
              cacheItem.Finalise(errMessage, eventLogID, Nothing, ex, Nothing, False)

            Finally
              connection?.CloseConn()
            End Try

          End Using

          ' A failed load is returned as is, without filtering or the max-rows callback.
          If Not cacheItem.Success Then Return cacheItem

        End If
        If cacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
        ' The caller receives a new entry with its own table rather than the cached entry.
        Return cacheItem.ApplyLinq(OriginatorClientID)

      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function


#End Region

#End Region

  End Class

  Public Class CacheExpiry


  End Class

  Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Properties "
    Public Property OriginatorClientID As Integer?
    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
          ParameterHelper.CreateParameter("OriginatorClientID", SqlDbType.Int, ParameterDirection.Input, OriginatorClientID)
          }
      End Get
    End Property
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Dim result As New List(Of SqlParameter)
        result.AddRange(SQLParameters)
        Return result
      End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ByVal OriginatorClientID As Integer?)
      Me.New()
      Me.OriginatorClientID = OriginatorClientID
    End Sub

    ''' <summary>
    ''' Copies the metadata into a new entry for the requested client. MasterData becomes the
    ''' matching rows, or all rows when the requested ID is Nothing.
    ''' </summary>
    Public Function ApplyLinq(ByVal OriginatorClientID As Integer?) As CacheItem

      Dim cacheItem As New CacheItem(Me.OriginatorClientID)

      cacheItem.OriginatorClientID = OriginatorClientID


      cacheItem.CacheItemID = Me.CacheItemID
      cacheItem.CacheExpiryMins = Me.CacheExpiryMins
      cacheItem.ExpiryDateTime = Me.ExpiryDateTime
      cacheItem.ProcName = Me.ProcName
      cacheItem.RootName = Me.RootName
      cacheItem.RootDisplayName = Me.RootDisplayName
      cacheItem.IsMaxRows = Me.IsMaxRows

      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

        Dim result As IEnumerable(Of DataRow)
        Try
          ' Rows with a null ORIGINATORCLIENTID do not match a given ID, because the nullable
          ' comparison yields Nothing, which counts as False.
          result = (From row As DataRow In Me.MasterData
                   Where If(cacheItem.OriginatorClientID Is Nothing, True, row.Field(Of Integer?)(Fields.ORIGINATORCLIENTID) = cacheItem.OriginatorClientID)
                   Select row).ToList()
        Catch ex As Exception
          ' Wraps any row-access failure, such as a missing column, with the silo name.
          Throw New System.Exception($"Linq filtering exception for {NameOf(SalesOrderLine_ForeignAssetDispatchDestructionList)}", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so no matches yields Clone, an empty table
        ' with the same columns.
        If result IsNot Nothing AndAlso result.Count > 0 Then
          cacheItem.MasterData = result.CopyToDataTable
        Else
          cacheItem.MasterData = Me.MasterData.Clone
        End If

      Else
        cacheItem.MasterData = Me.MasterData.Copy
      End If

      Return cacheItem

    End Function


#End Region

  End Class

  ''' <summary>
  ''' Column names of the procedure's result set; ApplyLinq filters on ORIGINATORCLIENTID.
  ''' </summary>
  Public Module Fields
    Public APPROVEDFORDISPATCHCOUNT As String = "APPROVEDFORDISPATCHCOUNT"
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public ORIGINATORCLIENTID As String = "ORIGINATORCLIENTID"
    Public ORIGINATORCLIENTNAME As String = "ORIGINATORCLIENTNAME"
    Public ORIGINATOREMAILSENTCOUNT As String = "ORIGINATOREMAILSENTCOUNT"
    Public HASDROPDOWN As String = "HASDROPDOWN"
    Public ORIGINATORDAYSEXPIREDCOUNT As String = "ORIGINATORDAYSEXPIREDCOUNT"
  End Module

End Namespace
