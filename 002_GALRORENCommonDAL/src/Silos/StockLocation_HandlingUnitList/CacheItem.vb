' Holds one cached result set for the stock location handling unit list, along with the filter
' values that describe it. The seven filter properties feed SQLParameters, and LinqParameters
' copies that list. ApplyLinq builds a new CacheItem that takes its filters from its arguments and
' its cache settings from this item. The new item's MasterData holds only the rows of this item's
' MasterData that pass those filters, and this item's own table is only read.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Framework
Imports System.Linq
Imports Microsoft.Data.SqlClient

Namespace Silos.StockLocation_HandlingUnitList
Public Class CacheItem
  Inherits Framework.CacheItem


  ''' <summary>
  ''' A Boolean filter applies only when it is True, and a nullable or String filter applies only
  ''' when it is not Nothing, as ApplyLinq tests them.
  ''' </summary>
  Property IsActive As Boolean
  Property LocationID As Integer?
  Property ParentStockLocationID As Integer?
  Property StockLocationName As String
  Property ConsignmentClientID As Integer?
  Property IsInternal As Boolean
  ''' <summary>
  ''' ApplyLinq carries this value over unchanged and it is sent as a parameter, but it never
  ''' filters rows.
  ''' </summary>
  Property IsLastAdded As Boolean

  ''' <summary>
  ''' Builds a fresh list of seven input parameters from the current property values on every read.
  ''' </summary>
  ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      'PURPOSE: function that will return a list of SQL parameters
      Return _
          New List(Of SqlParameter) From
          {
           ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive),
            ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
            ParameterHelper.CreateParameter("ParentStockLocationID", SqlDbType.Int, ParameterDirection.Input, ParentStockLocationID),
            ParameterHelper.CreateParameter("StockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockLocationName),
            ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
            ParameterHelper.CreateParameter("IsInternal", SqlDbType.Bit, ParameterDirection.Input, IsInternal),
            ParameterHelper.CreateParameter("IsLastAdded", SqlDbType.Bit, ParameterDirection.Input, IsLastAdded)
           }

    End Get
  End Property

  ''' <summary>
  ''' Returns a new list with the same parameter objects, so adding to it leaves SQLParameters
  ''' untouched.
  ''' </summary>
  ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim params As New List(Of SqlParameter)
      params.AddRange(SQLParameters)
      Return params
    End Get
  End Property

  Public Sub New()
    'initialise with no values
  End Sub

  Public Sub New(
      ByVal IsActive As Boolean,
      ByVal LocationID As Integer?,
      ByVal ParentStockLocationID As Integer?,
      ByVal StockLocationName As String,
      ByVal ConsignmentClientID As Integer?,
      ByVal IsInternal As Boolean,
      ByVal IsLastAdded As Boolean)

    'set the class fields

    Me.IsActive = IsActive
    Me.LocationID = LocationID
    Me.ParentStockLocationID = ParentStockLocationID
    Me.StockLocationName = StockLocationName
    Me.ConsignmentClientID = ConsignmentClientID
    Me.IsInternal = IsInternal
    Me.IsLastAdded = IsLastAdded
  End Sub

  ''' <summary>
  ''' For example, with IsActive True, LocationID 5 and every other filter Nothing or False, only
  ''' rows whose ISACTIVE is true and whose LOCATIONID is 5 are kept.
  ''' </summary>
  Function ApplyLinq(ByVal IsActive As Boolean, ByVal LocationID As Integer?, ByVal ParentStockLocationID As Integer?, ByVal StockLocationName As String, ByVal ConsignmentClientID As Integer?, ByVal IsInternal As Boolean) As CacheItem


    ' Starts from this item's values so that IsLastAdded, which has no argument, carries over; the
    ' next lines replace the filter fields.
    Dim NewCacheItem As New CacheItem(Me.IsActive, Me.LocationID, Me.ParentStockLocationID, Me.StockLocationName, Me.ConsignmentClientID, Me.IsInternal, IsLastAdded)
    'apply default values to filter fields first
    NewCacheItem.IsActive = IsActive
    NewCacheItem.LocationID = LocationID
    NewCacheItem.ParentStockLocationID = ParentStockLocationID
    NewCacheItem.StockLocationName = StockLocationName
    NewCacheItem.ConsignmentClientID = ConsignmentClientID
    NewCacheItem.IsInternal = IsInternal

    'apply other settings to new cache item
    NewCacheItem.CacheItemID = CacheItemID
    ' The filtered item keeps its source's cache identity, expiry and procedure details.
    NewCacheItem.CacheExpiryMins = CacheExpiryMins
    NewCacheItem.ExpiryDateTime = ExpiryDateTime
    NewCacheItem.ProcName = ProcName
    NewCacheItem.RootName = RootName
    NewCacheItem.RootDisplayName = RootDisplayName
    NewCacheItem.IsMaxRows = IsMaxRows

    'Select rows that match the filter
    If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

      ' Each clause lets every row through when its filter is off. StockLocationName compares
      ' upper-cased text and treats a null cell as an empty string, so "bay 1" matches "BAY 1".
      Dim drRows As IEnumerable(Of DataRow)

      Try
        ' ToList runs the query here, so rows are read inside this Try, not at Count and
        ' CopyToDataTable below.
        drRows =
          (From row In MasterData
                            Where (Not NewCacheItem.IsActive OrElse (NewCacheItem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)) = True) _
                          And (If(NewCacheItem.LocationID IsNot Nothing, If(NewCacheItem.LocationID Is Nothing, False, row.Field(Of Integer?)(Fields.LOCATIONID) = NewCacheItem.LocationID), True)) _
                          And (If(NewCacheItem.ParentStockLocationID IsNot Nothing, If(NewCacheItem.ParentStockLocationID Is Nothing, False, row.Field(Of Integer?)(Fields.PARENTSTOCKLOCATIONID) = NewCacheItem.ParentStockLocationID), True)) _
                          And (If(NewCacheItem.StockLocationName IsNot Nothing, If(NewCacheItem.StockLocationName Is Nothing, False, (If(row.Field(Of String)(Fields.STOCKLOCATIONNAME), "")).ToUpper = NewCacheItem.StockLocationName.ToUpper), True)) _
                          And (If(NewCacheItem.ConsignmentClientID IsNot Nothing, If(NewCacheItem.ConsignmentClientID Is Nothing, False, row.Field(Of Integer?)(Fields.CONSIGNMENTCLIENTID) = NewCacheItem.ConsignmentClientID), True)) _
                          And (Not NewCacheItem.IsInternal OrElse (NewCacheItem.IsInternal AndAlso row.Field(Of Boolean)(Fields.ISINTERNAL)) = True) _
                          Select row).ToList()
      Catch ex As Exception
        ' Wraps any error from reading the rows, such as a null cell read as Boolean, and keeps
        ' the original as the inner exception.
        Throw New Exception("Linq filtering exception for StockLocation_HandlingUnitList", ex)
      End Try

      'Do we have any matching rows?
      If drRows IsNot Nothing AndAlso drRows.Count > 0 Then
        ' CopyToDataTable throws on an empty sequence, so the no-match case takes the separate
        ' branch below.
        NewCacheItem.MasterData = drRows.CopyToDataTable
      Else
        NewCacheItem.MasterData = MasterData.Clone  'create empty datatable
      End If

    Else

      'no filter rows, so just add them all
      NewCacheItem.MasterData = MasterData.Copy

    End If

    Return NewCacheItem

  End Function

End Class

End Namespace
