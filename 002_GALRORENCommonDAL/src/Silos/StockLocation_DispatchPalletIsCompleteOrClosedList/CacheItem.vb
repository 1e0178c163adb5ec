Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.StockLocation_DispatchPalletIsCompleteOrClosedList
  ''' <summary>
  ''' One cached result set together with the filter values it was loaded with.
  ''' </summary>
  Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Cache Item - user definied "

#Region " Parameter properties "

    ''' <summary>
    ''' Nothing means the field was not filtered when loading.
    ''' </summary>
    Public Property DispatchOrderID As Nullable(Of Integer)
    Public Property DispatchPalletStockLocationName As String
    Public Property LocationID As Nullable(Of Integer)
    Public Property StockLocationStockLocationID As Nullable(Of Integer)

#End Region

#Region " SQLParameters "

    ''' <summary>
    ''' Builds new SqlParameter objects on every read. A SqlParameter can belong to only one
    ''' command's collection, so each command needs its own list.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
      Get
        Dim oSQLParameters As New List(Of SqlParameter)

        'Add each parameter to the List(Of SqlParameter) here
        oSQLParameters.Add(ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID))
        oSQLParameters.Add(ParameterHelper.CreateParameter("DispatchPalletStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, DispatchPalletStockLocationName))
        oSQLParameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
        oSQLParameters.Add(ParameterHelper.CreateParameter("StockLocationStockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationStockLocationID))

        Return oSQLParameters 'Return the collection to be used by the dataadapter in the business tier

      End Get
    End Property

#End Region

#Region " LinqParameters "

    ''' <summary>
    ''' Always holds the same four parameters as SQLParameters, so the Count check in ApplyLinq
    ''' always passes.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
      Get
        Dim oLinqParameters As New List(Of SqlParameter)

        'Add each column that should be linq'd here
        oLinqParameters.AddRange(Me.SQLParameters)
        Return oLinqParameters
      End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ByVal DispatchOrderID As Nullable(Of Integer), ByVal DispatchPalletStockLocationName As String, ByVal LocationID As Nullable(Of Integer), ByVal StockLocationStockLocationID As Nullable(Of Integer))

      'Add each parameter to the constructor here
      Me.DispatchOrderID = DispatchOrderID
      Me.DispatchPalletStockLocationName = DispatchPalletStockLocationName
      Me.LocationID = LocationID
      Me.StockLocationStockLocationID = StockLocationStockLocationID

    End Sub
#End Region

#Region " Apply Linq "

    ''' <summary>
    ''' Returns a new item whose MasterData is a copy, so callers can change the result without
    ''' touching the cached table.
    ''' </summary>
    Public Function ApplyLinq(ByVal DispatchOrderID As Nullable(Of Integer), ByVal DispatchPalletStockLocationName As String, ByVal LocationID As Nullable(Of Integer), ByVal StockLocationStockLocationID As Nullable(Of Integer)) As CacheItem
      Dim dr As IEnumerable(Of DataRow)

      'Create a new instance of the class (Deep clone)  
      Dim ciLinq As New CacheItem(Me.DispatchOrderID, Me.DispatchPalletStockLocationName, Me.LocationID, Me.StockLocationStockLocationID) With {
        .DispatchOrderID = DispatchOrderID,
        .DispatchPalletStockLocationName = DispatchPalletStockLocationName,
        .LocationID = LocationID,
        .StockLocationStockLocationID = StockLocationStockLocationID,
        .CacheItemID = Me.CacheItemID,
        .CacheExpiryMins = Me.CacheExpiryMins,
        .ExpiryDateTime = Me.ExpiryDateTime,
        .ProcName = Me.ProcName,
        .RootName = Me.RootName,
        .RootDisplayName = Me.RootDisplayName,
        .IsMaxRows = Me.IsMaxRows
        }

      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
        'If we have master data and some parameters to linq on, then lets linq

        Try
          'Do the linq....  Man! this IS a vile line of code, and yes, it does work & I love it!
          dr = Me.MasterData.AsEnumerable.Where(Function(row) (ciLinq.DispatchOrderID Is Nothing OrElse row.Field(Of Integer?)(Fields.DISPATCHORDERID) = ciLinq.DispatchOrderID) AndAlso (ciLinq.DispatchPalletStockLocationName Is Nothing OrElse (If(row.Field(Of String)(Fields.DISPATCHPALLETSTOCKLOCATIONNAME), "").ToUpper = ciLinq.DispatchPalletStockLocationName.ToUpper)) AndAlso (ciLinq.LocationID Is Nothing OrElse row.Field(Of Integer?)(Fields.LOCATIONID) = ciLinq.LocationID) AndAlso (ciLinq.StockLocationStockLocationID Is Nothing OrElse row.Field(Of Integer?)(Fields.STOCKLOCATIONSTOCKLOCATIONID) = ciLinq.StockLocationStockLocationID)).Select(Function(row) row).ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for " & "StockLocation_DispatchPalletIsCompleteOrClosedList", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, hence the Clone branch, which keeps the
        ' schema with no rows.
        If dr IsNot Nothing AndAlso dr.Count > 0 Then
          'we have some MasterData after the linq, so copy it!
          ciLinq.MasterData = dr.CopyToDataTable
        Else
          'we have no masterdata after the linq, clone the table to keep the MasterData schema
          ciLinq.MasterData = Me.MasterData.Clone
        End If

      Else
        'No Master Data or no Parameters, so there is no break criteria for the linq so copy the whole table
        ciLinq.MasterData = Me.MasterData.Copy
      End If

      Return ciLinq

    End Function

#End Region

#End Region

  End Class
End Namespace
