Imports Microsoft.Data.SqlClient
Imports System.Linq
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ServiceContractItem_List

	''' <summary>
	''' Cache entry for the item list. Its filter values set the SQL parameters and decide which
	''' later requests it can serve.
	''' </summary>
	Public Class CacheItem
		Inherits GALROREN.Common.DAL.Framework.CacheItem


		' Filters as Nullable types
		Public Property ServiceContractID As Integer?
		Public Property IsActive As Boolean
		Public Property IsNotActive As Boolean


		''' <summary>
		''' Built again on each read from the current filter values, so changing a property changes
		''' the next query.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get

				Return New List(Of SqlParameter) From {
				ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID),
				ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive),
				ParameterHelper.CreateParameter("IsNotActive", SqlDbType.Bit, ParameterDirection.Input, IsNotActive)
			}


			End Get
		End Property


		''' <summary>
		''' Always holds the same three parameters, so ApplyLinq always takes the filtering branch.
		''' </summary>
		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim fieldList As List(Of SqlParameter) = New List(Of SqlParameter)
				fieldList.AddRange(SQLParameters)
				Return fieldList
			End Get
		End Property


		Public Sub New()
		End Sub

		Public Sub New(ServiceContractID As Integer?, IsActive As Boolean, IsNotActive As Boolean)
			Me.ServiceContractID = ServiceContractID
			Me.IsActive = IsActive
			Me.IsNotActive = IsNotActive
		End Sub


		''' <summary>
		''' Returns a new item with the requested flags and this entry's identity and expiry. This
		''' entry is not modified.
		''' </summary>
		Public Function ApplyLinq(IsActive As Boolean,
		 IsNotActive As Boolean) As CacheItem

			' Instantiate a New CacheItem, based on the clicked data filter
			Dim clickedCacheItem = New CacheItem(ServiceContractID, Me.IsActive, Me.IsNotActive)

			' Set the Linq filter
			clickedCacheItem.IsActive = IsActive
			clickedCacheItem.IsNotActive = IsNotActive


			' Keeping the source ID lets CacheExists find the cached entry behind a filtered
			' result.
			clickedCacheItem.CacheItemID = CacheItemID
			clickedCacheItem.CacheExpiryMins = CacheExpiryMins
			clickedCacheItem.ExpiryDateTime = ExpiryDateTime
			clickedCacheItem.ProcName = ProcName
			clickedCacheItem.RootName = RootName
			clickedCacheItem.RootDisplayName = RootDisplayName
			clickedCacheItem.IsMaxRows = IsMaxRows

			If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

				Dim LinqResults As IEnumerable(Of DataRow)
				Try
					LinqResults = MasterData.AsEnumerable.Where(
						   Function(row)

							   ' A False flag lets every row through. With both flags True, a row
							   ' needs ISACTIVE and ISNOTACTIVE both true. Both columns are read
							   ' as Boolean.
							   Return (
							   (Not clickedCacheItem.IsActive OrElse (clickedCacheItem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) AndAlso
							   (Not clickedCacheItem.IsNotActive OrElse (clickedCacheItem.IsNotActive AndAlso row.Field(Of Boolean)(Fields.ISNOTACTIVE)))
							   )


						   End Function).Select(Function(row) row).ToList()
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for ServiceContractItem_List", ex)
				End Try


				' CopyToDataTable throws on an empty sequence, so an empty result becomes a Clone
				' with the same columns and no rows. Count and CopyToDataTable read the
				' list; the filter ran once, inside the Try.
				If LinqResults IsNot Nothing AndAlso LinqResults.Count > 0 Then
					' Copy filtered data to ClickedCacheItem Data object
					clickedCacheItem.MasterData = LinqResults.CopyToDataTable
				Else
					' No results. Send an empty table
					clickedCacheItem.MasterData = Me.MasterData.Clone
				End If

			Else
				' A copy rather than the cached table, so changes by the caller do not reach the
				' cache.
				clickedCacheItem.MasterData = Me.MasterData.Copy
			End If


			Return clickedCacheItem

		End Function

	End Class

End Namespace
