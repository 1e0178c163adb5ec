' Holds the filter values for one ClientSIMIMEI query together with its fetched table. It turns
' the filters into stored procedure parameters and derives filtered copies for callers, leaving
' the cached table untouched. Fields names the columns the fetched table carries, two of which
' drive the filtering.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientSIMIMEI
Public Class CacheItem : Inherits GALROREN.Common.DAL.Framework.CacheItem

	' Filters
	Public Property UsedFromDate As Date?
	Public Property UsedToDate As Date?
	Public Property ClientID As Integer?

	Public Property IsUsed As Boolean
	Public Property IsUnused As Boolean
	Public Property DBSearchText As String

	''' <summary>
	''' Built afresh on each read, so no SqlParameter object is shared between commands; always six
	''' parameters in a fixed order.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Dim result As New List(Of SqlParameter) From {
			ParameterHelper.CreateParameter("UsedFromDate", SqlDbType.Date, ParameterDirection.Input, UsedFromDate),
			ParameterHelper.CreateParameter("UsedToDate", SqlDbType.Date, ParameterDirection.Input, UsedToDate),
			ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
			ParameterHelper.CreateParameter("IsUsed", SqlDbType.Bit, ParameterDirection.Input, IsUsed),
			ParameterHelper.CreateParameter("IsUnused", SqlDbType.Bit, ParameterDirection.Input, IsUnused),
			ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText)
			}
			Return result
		End Get
	End Property

	''' <summary>
	''' Each read returns a new list copying the six SQL parameters.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		get
			LinqParameters = New List(Of SqlParameter)
			LinqParameters.AddRange(SQLparameters)
		End get
	End Property

	Public Sub New()
	End Sub

	Public Sub New(ByVal UsedFromDate As Date?, ByVal UsedToDate As Date?, ByVal ClientID As Integer?,
								 ByVal IsUsed As Boolean, ByVal IsUnused As Boolean,
								 ByVal DBSearchText As String)
		Me.UsedFromDate = UsedFromDate
		Me.UsedToDate = UsedToDate
		Me.ClientID = ClientID
		Me.IsUsed = IsUsed
		Me.IsUnused = IsUnused
		Me.DBSearchText = DBSearchText
	End Sub


	''' <summary>	
	''' It is impractical (impossible?) to permanently apply Linq at the DB layer since ALL filters have all possibilities of being used repeatedly with any combination.
	''' </summary>
	''' <remarks>Applying Linq inhibits and amend or Delete of the fetched data. It would be possible to apply a copy.datatable instead. 
	''' </remarks>
	Public Function ApplyLinq(IsUsed As Boolean, IsUnused As Boolean) As CacheItem
		' The constructor receives this entry's own flags, then the With block overrides them with
		' the requested ones, so the copy filters by what the caller asked for. The cache metadata
		' is copied across unchanged.
		Dim ResultCacheItem As New CacheItem(UsedFromDate, UsedToDate, ClientID, Me.IsUsed, Me.IsUnused, DBSearchText) _
			With {.IsUsed = IsUsed, .IsUnused = IsUnused}
		ResultCacheItem.CacheItemID = CacheItemID
		ResultCacheItem.CacheExpiryMins = CacheExpiryMins
		ResultCacheItem.ExpiryDateTime = ExpiryDateTime
		ResultCacheItem.ProcName = ProcName
		ResultCacheItem.RootName = RootName
		ResultCacheItem.RootDisplayName = RootDisplayName
		ResultCacheItem.IsMaxRows = IsMaxRows

		If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
			' Apply Linq
			Dim result As IEnumerable(Of DataRow)
			Try
				' A row survives when each requested flag is False or its matching column is True.
				' Example: a request with IsUsed True and IsUnused False keeps only the rows whose
				' ISUSED column is True.
				result = MasterData.AsEnumerable().Where(Function(row)
					Return (Not ResultCacheItem.IsUsed OrElse ResultCacheItem.IsUsed AndAlso row.Field(Of Boolean)(Fields.ISUSED)) AndAlso
							(Not ResultCacheItem.IsUnused OrElse ResultCacheItem.IsUnused AndAlso row.Field(Of Boolean)(Fields.ISUNUSED))
				End Function).Select(Function(row) row).ToList()
			Catch ex As Exception
				' Wraps failures such as a missing column or a DBNull in a flag column, which
				' Field(Of Boolean) cannot convert.
				Throw New Exception("Linq filtering exception for ClientSIMIMEI", ex)
			End Try

			' CopyToDataTable throws on an empty sequence, so an empty result uses Clone instead,
			' which copies the schema without rows.
			If result IsNot Nothing AndAlso result.Count > 0 Then
				ResultCacheItem.MasterData = result.CopyToDataTable()
			Else
				' Empty table
				ResultCacheItem.MasterData = MasterData.Clone()
			End If
		Else
			' Copy duplicates both schema and rows, so the caller never holds the cached table
			' itself.
			ResultCacheItem.MasterData = MasterData.Copy()
		End If

		Return ResultCacheItem
	End Function

End Class

''' <summary>
''' Column names in the fetched table; ApplyLinq reads ISUSED and ISUNUSED.
''' </summary>
Public Module Fields
	Public ASSETID As String = "ASSETID"
	Public ASSETSERIALNO As String = "ASSETSERIALNO"
	Public CLIENTID As String = "CLIENTID"
	Public CLIENTSIMIMEIID As String = "CLIENTSIMIMEIID"
	Public ISUSED As String = "ISUSED"
	Public SIMIMEINO As String = "SIMIMEINO"
	Public USEDDATE As String = "USEDDATE"
	Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
	Public CLIENTNAME As String = "CLIENTNAME"
	Public ISUNUSED As String = "ISUNUSED"

End Module
End Namespace
