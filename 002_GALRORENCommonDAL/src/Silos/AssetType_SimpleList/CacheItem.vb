' Holds the asset type ID that keys a cached asset type list, turns it into stored procedure
' parameters, and produces filtered copies of the cached rows. ApplyLinq is called on the stored
' item. It returns a new item whose MasterData holds only the rows for the requested asset type,
' or all rows when no type is requested.
Imports GALROREN.Common.DAL.Framework.Mode
Imports GALROREN.Common.DAL.Helpers.ParameterHelper
Imports Microsoft.Data.SqlClient

Namespace Silos.AssetType_SimpleList

Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Properties"

    Public Property AssetTypeID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get

            Dim result As New List(Of SqlParameter)

            result.Add(CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))

            Return result
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get

            Dim result As New List(Of SqlParameter)

            result.AddRange(SQLParameters)

            Return result

        End Get
    End Property

#End Region


    Public Sub New()

    End Sub

    Public Sub New(AssetTypeID As Integer?)
        Me.AssetTypeID = AssetTypeID
    End Sub

    Public Function ApplyLinq(AssetTypeID As Integer?) As CacheItem

        ' The constructor's ID is replaced on the next line, so the returned item is keyed by the
        ' requested ID, not the stored one.
        Dim result As New CacheItem(Me.AssetTypeID)
        result.AssetTypeID = AssetTypeID
        result.CacheItemID = CacheItemID
        result.CacheExpiryMins = CacheExpiryMins
        result.ExpiryDateTime = ExpiryDateTime
        result.ProcName = ProcName
        result.RootName = RootName
        result.RootDisplayName = RootDisplayName
        result.IsMaxRows = IsMaxRows

        If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
            Dim dataRows As IEnumerable(Of DataRow)
            Try
                ' With no requested ID every row passes. Otherwise a row passes only when its
                ' ASSETTYPEID equals the requested one; a row whose ASSETTYPEID is null compares
                ' as Nothing and is dropped.
                dataRows = (From row In MasterData
                 Where
                    (Not result.AssetTypeID.HasValue OrElse (result.AssetTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.ASSETTYPEID) = result.AssetTypeID)) _
                 Select
                    row).ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for AssetType_SimpleList", ex)
            End Try

            If Not dataRows Is Nothing AndAlso dataRows.Count > 0 Then
                result.MasterData = dataRows.CopyToDataTable
            Else
                ' CopyToDataTable throws on an empty sequence, so when nothing matches the result
                ' is an empty table with the same columns.
                result.MasterData = MasterData.Clone
            End If
        Else
            result.MasterData = MasterData.Copy
        End If

        Return result

    End Function

End Class

End Namespace
