' Cache entry for Stocktake_SimpleList, keyed on LocationID and StocktakeTypeID, which also become
' the two stored-procedure parameters. ApplyLinq narrows an entry's rows to one stocktake type
' without altering the entry. An entry loaded with StocktakeTypeID Nothing can therefore answer a
' request for any single type at the same location.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient


Namespace Silos.Stocktake_SimpleList
Public Class CacheItem
	Inherits Framework.CacheItem
	Public Property LocationID As Integer?
	Public Property StocktakeTypeID As Integer?


	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
												 ParameterHelper.CreateParameter("StocktakeTypeID", SqlDbType.Int, ParameterDirection.Input, StocktakeTypeID)}
		End Get
	End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            'We can be coded in one place to be applied in two places
            Dim _Params = New List(Of SqlParameter)
            _Params.AddRange(SQLParameters)

            Return _Params
        End Get
    End Property

	Public Sub New()

	End Sub

	Public Sub New(LocationID As Integer?, StocktakeTypeID As Integer?)
        Me.LocationID = LocationID
		Me.StocktakeTypeID = StocktakeTypeID

	End Sub

	''' <summary>
	''' Example: an entry cached as (5, Nothing) with rows of types 1 and 2, filtered with 2,
	''' returns a new item keyed (5, 2) that holds only type 2 rows. Filtering with Nothing returns
	''' all rows in a new table.
	''' </summary>
	Public Function ApplyLinq(StocktakeTypeID As Integer?) As CacheItem 'Send what we like - we only filter if the cacheitem paraneter has a value


        Dim _CacheItem = New CacheItem(LocationID, Me.StocktakeTypeID) With {.StocktakeTypeID = StocktakeTypeID}  'We must not change the cacheitem key columns


		_CacheItem.CacheItemID = Me.CacheItemID
		_CacheItem.CacheExpiryMins = Me.CacheExpiryMins
		_CacheItem.ExpiryDateTime = Me.ExpiryDateTime
		_CacheItem.ProcName = Me.ProcName
		_CacheItem.RootName = Me.RootName
		_CacheItem.RootDisplayName = Me.RootDisplayName
		_CacheItem.IsMaxRows = Me.IsMaxRows
		If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
			Dim results As IEnumerable(Of DataRow)
			Try
				results = (From row In Me.MasterData()
				           Where (_CacheItem.StocktakeTypeID Is Nothing OrElse (_CacheItem.StocktakeTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.STOCKTAKETYPEID) = _CacheItem.StocktakeTypeID))
				           Select row).ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for Stocktake_SimpleList", ex)
            End Try
            ' An empty match falls back to Clone, which keeps the columns with no rows, because
            ' CopyToDataTable throws when there are no rows.
            If results IsNot Nothing AndAlso results.Count > 0 Then
                _CacheItem.MasterData = results.CopyToDataTable()
            Else
                _CacheItem.MasterData = Me.MasterData.Clone 'an empty table
            End If

		Else
			_CacheItem.MasterData = Me.MasterData.Copy
		End If

		Return _CacheItem

	End Function

End Class
End Namespace
