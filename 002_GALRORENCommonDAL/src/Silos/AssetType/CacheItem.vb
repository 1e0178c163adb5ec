' Holds one cached asset-type result set together with its single nullable AssetTypeID key, and
' builds the stored procedure parameter for that key. ApplyLinq derives a new item from a loaded
' one: it copies the cache metadata and filters the already-loaded MasterData in memory, so no new
' database query is needed. MasterData, expiry, procedure and row-cap fields come from the
' inherited framework CacheItem.
Imports Microsoft.Data

Namespace Silos.AssetType

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        Public Property AssetTypeID As Integer?

        ''' <summary>
        ''' Builds a new list and parameter on each read, so editing the returned list does not
        ''' change the item.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                    GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID)
                }
            End Get
        End Property

        ''' <summary>
        ''' Currently holds the same single AssetTypeID parameter as SQLParameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim params As New List(Of SqlClient.SqlParameter)
                params.AddRange(SQLParameters)

                Return params
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(AssetTypeID As Integer?)
            Me.AssetTypeID = AssetTypeID
        End Sub

        Public Function ApplyLinq(AssetTypeID As Integer?) As CacheItem

            ' The constructor argument is the current item's ID, but the With initializer then
            ' replaces it with the requested ID, so the new item is keyed and filtered by the
            ' argument.
            ApplyLinq = New CacheItem(Me.AssetTypeID) With {.AssetTypeID = AssetTypeID}

            With ApplyLinq
                .CacheItemID = CacheItemID
                .CacheExpiryMins = CacheExpiryMins
                .ExpiryDateTime = ExpiryDateTime

                .ProcName = ProcName
                .RootName = RootName
                .RootDisplayName = RootDisplayName
                .IsMaxRows = IsMaxRows

                If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                    Dim filteredRows As IEnumerable(Of DataRow)

                    Try
                        ' If no ID was requested, every row passes; otherwise only rows whose
                        ' ASSETTYPEID equals it are kept, e.g. requesting 5 over rows 3, 5, 5
                        ' keeps two rows.
                        filteredRows = (From row In MasterData
                                        Where (If(.AssetTypeID IsNot Nothing, If(.AssetTypeID Is Nothing, False, row.Field(Of Integer?)(Fields.ASSETTYPEID) = .AssetTypeID), True))
                                        Select row
                                        ).ToList()

                    Catch ex As Exception
                        Throw New Exception("Linq filtering exception for AssetType", ex)
                    End Try

                    ' CopyToDataTable throws on an empty sequence, so a filter with no matches
                    ' falls through to Clone instead.
                    If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                        .MasterData = filteredRows.CopyToDataTable
                    Else
                        ' Clone gives the same columns with no rows.
                        .MasterData = Me.MasterData.Clone
                    End If
                Else
                    ' Copy keeps the schema and all rows, so the new item does not share a table
                    ' with this one.
                    .MasterData = Me.MasterData.Copy
                End If

            End With

        End Function

    End Class

End Namespace
