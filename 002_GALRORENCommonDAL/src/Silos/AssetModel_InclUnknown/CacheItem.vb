' Holds one cached asset model result and adds AssetTypeID and IsActive to the framework cache
' item. That pair becomes the procedure's parameters and is what the API compares when choosing a
' cache entry. ApplyLinq makes the copy for each request and narrows its rows by the requested
' flag.
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.AssetModel_InclUnknown
	Public Class CacheItem

        Inherits Framework.CacheItem

        Public Property AssetTypeID As Integer?
        Public Property IsActive As Boolean

        ''' <summary>
        ''' A new list is built on each read, so its values follow the current properties.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
            Get
				Dim p As New List(Of SqlClient.SqlParameter) From {
					ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
					ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive)
				}

				Return p
            End Get
        End Property
		Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
			Get
				Dim p As New List(Of SqlClient.SqlParameter)
				p.AddRange(SQLParameters)

				Return p
			End Get
		End Property

		Public Sub New()
        End Sub

        Public Sub New(AssetTypeID As Integer?, IsActive As Boolean)
            Me.AssetTypeID = AssetTypeID
            Me.IsActive = IsActive
        End Sub

        ''' <summary>
        ''' Leaves this instance untouched and returns a new item with its own table.
        ''' </summary>
        Public Function ApplyLinq(IsActive As Boolean) As CacheItem

            Dim result As New CacheItem(AssetTypeID, Me.IsActive)

            ' The stored flag is replaced by the requested one, so the result reports what the
            ' caller asked for and the filter below uses it.
            result.IsActive = IsActive
            'copy settings and info from original
            result.CacheItemID = CacheItemID
            result.CacheExpiryMins = CacheExpiryMins
            result.ExpiryDateTime = ExpiryDateTime
            result.ProcName = ProcName
            result.RootName = RootName
            result.RootDisplayName = RootDisplayName
            result.IsMaxRows = IsMaxRows

			'do linq stuff
			If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

				Dim filteredData As IEnumerable(Of DataRow)

				Try

					' With IsActive False every row passes; with True only rows whose ISACTIVE
					' column is true.
					filteredData = MasterData.AsEnumerable().Where(Function(row) result.IsActive = False OrElse (result.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))).Select(Function(row) row).ToList()

				Catch ex As Exception
                    Throw New Exception($"Linq filtering exception for AssetModel_InclUnknown", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so an empty match yields Clone: the
                ' same columns, no rows.
                If filteredData IsNot Nothing AndAlso filteredData.Count > 0 Then
					'return filtered data
					result.MasterData = filteredData.CopyToDataTable

				Else
					'return empty table
					result.MasterData = MasterData.Clone
				End If
			Else
				'return full data set
				result.MasterData = MasterData.Copy()
			End If

			Return result

        End Function


    End Class
End Namespace
