' Holds one cached stock location result, keyed by six filter values, and derives a filtered copy
' of it. API.Get builds an item from its arguments and matches it against cached items, or fills
' MasterData from the stored procedure using SQLParameters. It then calls ApplyLinq with the
' active, name and not-unknown values, so a broader cached table can serve a narrower request.
' LocationID and the date range are applied only in SQL, so ApplyLinq keeps them from the cached
' item.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StockLocation_StockLocationList
Public Class CacheItem
    Inherits Framework.CacheItem
    Public Property IsActive As Boolean
    Public Property LocationID As Integer?
    Public Property StockLocationName As String
    Public Property IsNotUnknown As Boolean
    Public Property LastStocktakeDateFrom As Date?
    Public Property LastStocktakeDateTo As Date?
    ''' <summary>
    ''' Built afresh from the current property values on each read, so every call hands the command
    ''' a new list.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
            ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive),
            ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
            ParameterHelper.CreateParameter("StockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockLocationName),
            ParameterHelper.CreateParameter("IsNotUnknown", SqlDbType.Bit, ParameterDirection.Input, IsNotUnknown),
            ParameterHelper.CreateParameter("LastStocktakeDateFrom", SqlDbType.Date, ParameterDirection.Input, LastStocktakeDateFrom),
            ParameterHelper.CreateParameter("LastStocktakeDateTo", SqlDbType.Date, ParameterDirection.Input, LastStocktakeDateTo)}
        End Get
    End Property
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim response As New List(Of SqlParameter)
            response.AddRange(SQLParameters)
            Return response
        End Get
    End Property
    Public Sub New()
    End Sub
    Public Sub New(IsActive As Boolean, LocationID As Integer?, StockLocationName As String, IsNotUnknown As Boolean, LastStocktakeDateFrom As Date?, LastStocktakeDateTo As Date?)
        Me.IsActive = IsActive
        Me.LocationID = LocationID
        Me.StockLocationName = StockLocationName
        Me.IsNotUnknown = IsNotUnknown
        Me.LastStocktakeDateFrom = LastStocktakeDateFrom
        Me.LastStocktakeDateTo = LastStocktakeDateTo
    End Sub
    ''' <summary>
    ''' A row is kept when each requested filter is off or the row matches it, and the name test
    ''' ignores case and treats a null name cell as empty. Example: requesting "bay a" keeps a row
    ''' named "BAY A", and requesting an empty name keeps rows whose name is null.
    ''' </summary>
    Public Function ApplyLinq(IsActive As Boolean, StockLocationName As String, IsNotUnknown As Boolean) As CacheItem
        Dim response As New CacheItem(Me.IsActive, LocationID, Me.StockLocationName, Me.IsNotUnknown, LastStocktakeDateFrom, LastStocktakeDateTo)
        response.IsActive = IsActive
        response.StockLocationName = StockLocationName
        response.IsNotUnknown = IsNotUnknown
        response.CacheItemID = CacheItemID
        response.CacheExpiryMins = CacheExpiryMins
        response.ExpiryDateTime = ExpiryDateTime
        response.ProcName = ProcName
        response.RootName = RootName
        response.RootDisplayName = RootDisplayName
        response.IsMaxRows = IsMaxRows
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim tmpResponse As IEnumerable(Of DataRow)
            Try
                ' When a flag filter is on, a null ISACTIVE or ISNOTUNKNOWN cell cannot be read as
                ' Boolean, and the error is rewrapped with the silo name.
                tmpResponse = (From row As DataRow In MasterData
                              Where (Not response.IsActive OrElse (response.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) AndAlso
 (response.StockLocationName Is Nothing OrElse (response.StockLocationName IsNot Nothing AndAlso If(row.Field(Of String)(Fields.STOCKLOCATIONNAME), String.Empty).ToUpper = response.StockLocationName.ToUpper)) AndAlso
(Not response.IsNotUnknown OrElse (response.IsNotUnknown AndAlso row.Field(Of Boolean)(Fields.ISNOTUNKNOWN)))
                              Select row).ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for StockLocation_StockLocationList", ex)
            End Try
            ' An empty result falls back to Clone, a schema-only table, because CopyToDataTable
            ' fails on an empty sequence.
            If tmpResponse IsNot Nothing AndAlso tmpResponse.Count > 0 Then
                response.MasterData = tmpResponse.CopyToDataTable
            Else
                response.MasterData = MasterData.Clone()
            End If
        Else
            ' Copy duplicates schema and rows, so callers cannot alter the cached MasterData
            ' through the result.
            response.MasterData = MasterData.Copy()
        End If
        Return response
    End Function
End Class
End Namespace
