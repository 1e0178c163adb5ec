' Holds one cached stock layer list result with its two filters, IsActive and
' StockCageStockLocationID, and derives the stored-procedure parameters from them. ApplyLinq turns
' the cached table into a separate item for a caller, keeping the cache metadata and filtering
' rows by the requested IsActive.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework

Namespace Silos.StockLocation_StockLayerList
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem
    Public Property IsActive As Boolean
    Public Property StockCageStockLocationID As Nullable(Of Integer)

    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive),
                Helpers.ParameterHelper.CreateParameter("StockCageStockLocationID", SqlDbType.Int, ParameterDirection.Input, StockCageStockLocationID)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(IsActive As Boolean, StockCageStockLocationID As Nullable(Of Integer))
        Me.IsActive = IsActive
        Me.StockCageStockLocationID = StockCageStockLocationID
    End Sub

    ''' <summary>
    ''' Builds the caller's copy: the IsActive argument overrides the cached value, so an item
    ''' cached unfiltered can be handed out filtered.
    ''' </summary>
    Public Function ApplyLinq(IsActive As Boolean) As CacheItem
        Dim item As New CacheItem(Me.IsActive, StockCageStockLocationID) With {
            .IsActive = IsActive,
            .CacheItemID = CacheItemID,
            .CacheExpiryMins = CacheExpiryMins,
            .ExpiryDateTime = ExpiryDateTime,
            .ProcName = ProcName,
            .RootName = RootName,
            .RootDisplayName = RootDisplayName,
            .IsMaxRows = IsMaxRows
        }

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim data As IEnumerable(Of DataRow)

            Try
                ' With IsActive False every row passes; with True only rows whose ISACTIVE column
                ' is true. A DBNull or missing ISACTIVE value raises, and that is wrapped below.
                data = (From row In MasterData
                       Where _
                        Not item.IsActive OrElse (item.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))
                       Select row).ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for StockLocation_StockLayerList", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when no rows match, Clone supplies
            ' an empty table with the same columns.
            If data IsNot Nothing AndAlso data.Count > 0 Then
                item.MasterData = data.CopyToDataTable
            Else
                item.MasterData = MasterData.Clone
            End If
        Else
            item.MasterData = MasterData.Copy
        End If
        Return item
    End Function
End Class
End Namespace
