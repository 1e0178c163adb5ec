' Holds one cached result of usp_GetSalesOrderLine_ConveyorList together with the four filter
' values it was queried with. SQLParameters turns those values into stored procedure parameters
' for the API's database call. ApplyLinq later filters the cached MasterData rows in memory
' against a caller's own filter values. It produces a new CacheItem, so the cached table is left
' as it was.
Imports SqlClient = Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_ConveyorList
  Public Class CacheItem
    Inherits DAL.Framework.CacheItem 'establish details that are unique to each entity

    Public Sub New()
    End Sub

    Public Sub New(
                  AssetModelID As Integer?,
                  AssetSerialNo As String,
                  AssetTypeID As Integer?,
                  ManufacturerID As Integer?
                 )
      ' Stores the filters the query is run with; a Nothing value means that column is not
      ' filtered.
      Me.AssetModelID = AssetModelID
      Me.AssetSerialNo = AssetSerialNo
      Me.AssetTypeID = AssetTypeID
      Me.ManufacturerID = ManufacturerID
    End Sub

    Public Property AssetModelID As Integer?
    Public Property AssetSerialNo As String
    Public Property AssetTypeID As Integer?
    Public Property ManufacturerID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        ' Builds new parameter objects on every read, which matters because a SqlParameter can
        ' belong to only one command's collection; Nothing filter values are handed to
        ' ParameterHelper as they are.
        Return New List(Of SqlClient.SqlParameter) From {
        ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
        ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo),
        ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
        ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID)
      }
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        'For linq the item filter will be automatic, but we may wish to add some additional SQL or other parameters later.
        Dim result As New List(Of SqlClient.SqlParameter)
        ' Yields a copy of the same four parameters; ApplyLinq only checks that this list is
        ' non-empty before filtering.
        result.AddRange(SQLParameters)
        Return result
      End Get
    End Property

    Public Function ApplyLinq(
                             AssetModelID As Integer?,
                             AssetSerialNo As String,
                             AssetTypeID As Integer?,
                             ManufacturerID As Integer?
                            ) As CacheItem

      ' The initializer overwrites the constructor arguments, so the result carries the requested
      ' filters rather than the cached ones; e.g. a cached AssetModelID of Nothing with a request
      ' for 12 gives 12. MasterData is set below, not here.
      Dim result As New CacheItem(Me.AssetModelID,
                                  Me.AssetSerialNo,
                                  Me.AssetTypeID,
                                  Me.ManufacturerID
                                 ) With {
        .AssetModelID = AssetModelID,
        .AssetSerialNo = AssetSerialNo,
        .AssetTypeID = AssetTypeID,
        .ManufacturerID = ManufacturerID,
        .CacheItemID = Me.CacheItemID,
        .CacheExpiryMins = Me.CacheExpiryMins,
        .ExpiryDateTime = Me.ExpiryDateTime,
        .ProcName = Me.ProcName,
        .RootName = Me.RootName,
        .RootDisplayName = Me.RootDisplayName,
        .IsMaxRows = Me.IsMaxRows
      }

      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
        'Filter the cache data using the Linq query
        Dim rows As IEnumerable(Of DataRow)

        Try
          ' A filter of Nothing lets every row through, while a set filter must equal the row's
          ' column. Serial numbers compare upper-cased with a null column read as an empty string,
          ' so "ab12" matches "AB12". ToList runs the query inside the Try so Field cast errors
          ' are wrapped.
          rows = (From row In Me.MasterData
                 Where
                    (
                      If(
                        AssetModelID IsNot Nothing,
                        (
                          If(
                            AssetModelID Is Nothing,
                            False,
                            row.Field(Of Integer?)(Fields.ASSETMODELID) = AssetModelID
                          )
                        ),
                        True
                      )
                    ) AndAlso
                    (
                      If(
                        AssetSerialNo IsNot Nothing,
                        (
                          If(
                            AssetSerialNo Is Nothing,
                            False,
                            If(row.Field(Of String)(Fields.ASSETSERIALNO), "").ToUpper = AssetSerialNo.ToUpper
                          )
                        ),
                        True
                      )
                    ) AndAlso
                    (
                      If(
                        AssetTypeID IsNot Nothing,
                        (
                          If(
                            AssetTypeID Is Nothing,
                            False,
                            row.Field(Of Integer?)(Fields.ASSETTYPEID) = AssetTypeID
                          )
                        ),
                        True
                      )
                    ) AndAlso
                    (
                      If(
                        ManufacturerID IsNot Nothing,
                        (
                          If(
                            ManufacturerID Is Nothing,
                            False,
                            row.Field(Of Integer?)(Fields.MANUFACTURERID) = ManufacturerID
                          )
                        ),
                        True
                      )
                    )
                 Select row).ToList()
        Catch ex As Exception
          ' Wraps any filtering error with the entity name and keeps the original as the inner
          ' exception.
          Throw New Exception("Linq filtering exception for SalesOrderLine_ConveyorList", ex)
        End Try

        ' The query has already run inside the Try; the rows here are counted and copied.
        If rows IsNot Nothing AndAlso rows.Count > 0 Then
          result.MasterData = rows.CopyToDataTable
        Else
          ' CopyToDataTable cannot build from an empty sequence, so no matches give an empty clone
          ' with the same columns.
          result.MasterData = MasterData.Clone
        End If
      Else
        ' Copy duplicates both schema and rows, so the result never shares the cached table.
        result.MasterData = Me.MasterData.Copy
      End If

      Return result
    End Function
  End Class
End Namespace
