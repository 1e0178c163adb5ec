' Holds one cached AssetServiceFile result: the AssetServiceItemID it was loaded for, its database
' parameter, and the Framework.CacheItem state with its MasterData table. ApplyLinq turns a cached
' item into a filtered copy for a possibly different requested id, so one all-rows load can serve
' many narrower requests.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers

Imports Microsoft.Data.SqlClient

Imports S = System
Imports SDD = System.Data


Namespace Silos.AssetServiceFile
Public Class CacheItem
  Inherits Framework.CacheItem

  ''' <summary>
  ''' Nothing means the item was loaded or requested for all AssetServiceItemIDs.
  ''' </summary>
  Public Property AssetServiceItemID As Integer?

  ''' <summary>
  ''' A new one-parameter list is built on each read, with the value taken from AssetServiceItemID
  ''' at that moment.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter) From {
        ParameterHelper.CreateParameter("AssetServiceItemID", SDD.SqlDbType.Int, SDD.ParameterDirection.Input, AssetServiceItemID)
      }
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim buffer As New List(Of SqlParameter)
      buffer.AddRange(SQLParameters)
      Return buffer
    End Get
  End Property

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(AssetServiceItemID As Integer?)
    MyBase.New()
    Me.AssetServiceItemID = AssetServiceItemID
  End Sub

  ''' <summary>
  ''' Returns a new item with copied metadata and a new table filtered by the requested id, leaving
  ''' this cached item unchanged.
  ''' </summary>
  Public Function ApplyLinq(AssetServiceItemID As Integer?) As CacheItem

    Dim data As New CacheItem(Me.AssetServiceItemID)

    ' Copy non-key filtering parameters from original parameters
    data.AssetServiceItemID = AssetServiceItemID

    ' Copy remaining data
    data.CacheItemID = CacheItemID
    ' These settings are copied across so the returned item keeps this item's identity, lifetime
    ' and truncation flag.
    data.CacheExpiryMins = CacheExpiryMins
    data.ExpiryDateTime = ExpiryDateTime
    data.ProcName = ProcName
    data.RootName = RootName
    data.RootDisplayName = RootDisplayName
    data.IsMaxRows = IsMaxRows

    If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
      Dim tempData As IEnumerable(Of S.Data.DataRow)

      Try
        ' Keeps rows whose ASSETSERVICEITEMID equals the requested id, or every row when it is
        ' Nothing. For example, a cached all-rows item asked for id 5 returns only the rows with
        ' 5.
        tempData = MasterData.AsEnumerable.Where(Function(row)
                                                   Return (data.AssetServiceItemID Is Nothing OrElse row.Field(Of Integer?)(Fields.ASSETSERVICEITEMID) = data.AssetServiceItemID) AndAlso True
                                                 End Function).Select(Function(row)
                                                                        Return row
                                                                      End Function).ToList()
      Catch ex As S.Exception
        ' Wraps any failure during filtering with a message naming this table.
        Throw New S.Exception("Linq filtering exception for AssetServiceFile", ex)
      End Try

      If tempData IsNot Nothing AndAlso tempData.Count > 0 Then
        data.MasterData = tempData.CopyToDataTable
      Else
        ' CopyToDataTable throws on an empty sequence, so no matches give an empty table with the
        ' same columns instead.
        data.MasterData = MasterData.Clone
      End If
    Else
      data.MasterData = MasterData.Copy
    End If

    Return data

  End Function
  
End Class
End Namespace
