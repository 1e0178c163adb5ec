' Holds one cached result of the stock location list query together with the two filter values
' that produced it. Those values feed SQLParameters, which API.Get sends to the stored procedure.
' ApplyLinq produces a filtered copy of the cached rows for a requested location name, using the
' column name from Fields.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports System.Data
Imports Microsoft.Data.SqlClient

Namespace Silos.StocktakeStockLocation_DispatchPalletList
    Public Class CacheItem
        Inherits Framework.CacheItem

        Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Base construction is implicit; only the two filter values are set.
        ''' </summary>
        Sub New(StockLocationName As String, StocktakeID As System.Nullable(Of Integer))

            Me.StockLocationName = StockLocationName
            Me.StocktakeID = StocktakeID
        End Sub

        Public Property StockLocationName As String
        Public Property StocktakeID As System.Nullable(Of Integer)

        ''' <summary>
        ''' Built fresh on every read, so each call gives new SqlParameter objects that can be added
        ''' to a new command.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)
                params.Add(ParameterHelper.CreateParameter("StockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockLocationName))
                params.Add(ParameterHelper.CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, StocktakeID))
                Return params
            End Get
        End Property

        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property

        ''' <summary>
        ''' Shadows the base ApplyLinq, so this version runs only when called through this type, as
        ''' API.Get does.
        ''' </summary>
        Public Shadows Function ApplyLinq(StockLocationName As String) As CacheItem

            'only return the row if all fields in the sqlcommand match the object property
            Dim newCacheItem As New CacheItem(Me.StockLocationName, StocktakeID)
            'set the output parameters, put in same order as you want them to end up
            newCacheItem.StockLocationName = StockLocationName
            newCacheItem.CacheItemID = CacheItemID
            newCacheItem.CacheExpiryMins = CacheExpiryMins
            newCacheItem.ExpiryDateTime = ExpiryDateTime
            newCacheItem.ProcName = ProcName
            newCacheItem.RootName = RootName
            newCacheItem.RootDisplayName = RootDisplayName
            newCacheItem.IsMaxRows = IsMaxRows

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim results As IEnumerable(Of DataRow)
                Try
                    ' Case-insensitive name match; a null cell compares as an empty string, and
                    ' when no name is requested every row passes. Example: requesting "bay1" keeps
                    ' rows named "BAY1".
                    results = (From row In MasterData
                              Where If(newCacheItem.StockLocationName IsNot Nothing, newCacheItem.StockLocationName IsNot Nothing AndAlso If(row.Field(Of String)(Fields.STOCKLOCATIONNAME), "").ToUpper = newCacheItem.StockLocationName.ToUpper, True)
                              Select row).ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for StocktakeStockLocation_DispatchPalletList", ex)
                End Try
                If results IsNot Nothing AndAlso results.Count > 0 Then
                    newCacheItem.MasterData = results.CopyToDataTable
                Else
                    ' Clone copies only the columns, so a no-match result is an empty table with
                    ' the same schema; CopyToDataTable cannot take an empty sequence.
                    newCacheItem.MasterData = MasterData.Clone   'empty dt
                End If

            Else
                ' Copy duplicates the rows, so changes by callers do not reach the cached table.
                newCacheItem.MasterData = MasterData.Copy
            End If
            Return newCacheItem

        End Function

    End Class
End Namespace
