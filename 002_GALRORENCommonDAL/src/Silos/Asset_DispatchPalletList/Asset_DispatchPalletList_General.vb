' Defines the pallet-list request item and its column names, plus ApplyLinq, which turns a cached
' or freshly fetched item into the result API.Get returns. The item carries the layer and pallet
' location IDs, both sent to the procedure. ApplyLinq copies the item's metadata into a new
' CacheItem for the requested layer and copies in only the matching rows, leaving the cached table
' untouched.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Parameters
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Runtime.CompilerServices

Namespace Silos.Asset_DispatchPalletList
Public Class CacheItem : Inherits Framework.CacheItem

    Public Property DispatchLayerStockLocationID As Integer?
    Public Property DispatchPalletStockLocationID As Integer?

#Region "Parameters"
    ''' <summary>
    ''' Rebuilt on each read from the current IDs, so the parameters always reflect the item's
    ''' state.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        'Master Parameter List for proc: usp_GetAsset_DispatchPalletList
        Get
            Return New List(Of SqlParameter) From {
                CreateParameter("DispatchLayerStockLocationID", SqlDbType.Int, ParameterDirection.Input, DispatchLayerStockLocationID),
                CreateParameter("DispatchPalletStockLocationID", SqlDbType.Int, ParameterDirection.Input, DispatchPalletStockLocationID)
            }
        End Get
    End Property

    ''' <summary>
    ''' Holds the same two parameters as SQLParameters, so it is never empty and ApplyLinq always
    ''' takes its filtering path.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        'additional Parameters/Properties that are only used in the linq process (and not passed to the sSQL Proc)
        '[do not include parameters already in SQLParameters]
        Get
            Dim result As New List(Of SqlParameter)
            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property
#End Region

    Public Sub New()

    End Sub

    Public Sub New(DispatchLayerStockLocationID As Integer?, DispatchPalletStockLocationID As Integer?)
        Me.DispatchLayerStockLocationID = DispatchLayerStockLocationID
        Me.DispatchPalletStockLocationID = DispatchPalletStockLocationID
    End Sub

    ''' <summary>
    ''' Takes the caller's requested layer, which may differ from this item's layer when a
    ''' layer-less cached item is reused; the pallet ID is kept from this item.
    ''' </summary>
    Public Function ApplyLinq(DispatchLayerStockLocationID As Integer?) As CacheItem

        Dim resultItem As New CacheItem(Me.DispatchLayerStockLocationID, Me.DispatchPalletStockLocationID)
        With resultItem
            .DispatchLayerStockLocationID = DispatchLayerStockLocationID
            .CacheItemID = Me.CacheItemID
            .CacheExpiryMins = Me.CacheExpiryMins
            .ExpiryDateTime = Me.ExpiryDateTime
            .ProcName = Me.ProcName
            .RootName = Me.RootName
            .RootDisplayName = Me.RootDisplayName
            .IsMaxRows = Me.IsMaxRows

            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim dr As IEnumerable(Of DataRow) = Nothing
                Try
                    ' Keeps every row when no layer is requested, otherwise only rows whose
                    ' DISPATCHLAYERSTOCKLOCATIONID equals it; e.g. requesting layer 7 from rows
                    ' for layers 7 and 9 keeps only the layer 7 rows.
                    dr = Me.MasterData.AsEnumerable.Where(
                        Function(row) resultItem.DispatchLayerStockLocationID Is Nothing OrElse (resultItem.DispatchLayerStockLocationID IsNot Nothing AndAlso row.Field(Of Integer?)(GALROREN.Common.DAL.Silos.Asset_DispatchPalletList.Fields.DISPATCHLAYERSTOCKLOCATIONID) = resultItem.DispatchLayerStockLocationID)
                        ).Select(Function(row) row).ToList()

                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for Asset_DispatchPalletList", ex)
                End Try

                ' With no matching rows, Clone gives an empty table with the same columns, since
                ' CopyToDataTable cannot build a table from an empty sequence.
                If dr IsNot Nothing AndAlso dr.Count > 0 Then
                    .MasterData = dr.CopyToDataTable
                Else
                    .MasterData = Me.MasterData.Clone
                End If
            Else
                ' Copy duplicates schema and rows, so the caller never shares the cached table.
                .MasterData = Me.MasterData.Copy
            End If
        End With

        Return resultItem

    End Function
End Class

Public Module Fields
    Public ASSETID As String = "ASSETID"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public DISPATCHLAYERSTOCKLOCATIONID As String = "DISPATCHLAYERSTOCKLOCATIONID"
    Public DISPATCHPALLETSTOCKLOCATIONID As String = "DISPATCHPALLETSTOCKLOCATIONID"
    Public MODELGROUPNAME As String = "MODELGROUPNAME"
    Public OWNERCLIENTNAME As String = "OWNERCLIENTNAME"
    Public SALESORDERNO As String = "SALESORDERNO"
    Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
    Public DISPATCHAPPROVEDSTATUSNAME As String = "DISPATCHAPPROVEDSTATUSNAME"
    Public CRITICALFAILURECATEGORYNAME As String = "CRITICALFAILURECATEGORYNAME"
    Public DISPATCHLAYERSTOCKLOCATIONNO As String = "DISPATCHLAYERSTOCKLOCATIONNO"
    Public DISPATCHORDERNO As String = "DISPATCHORDERNO"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
    Public RETURNREASONNAME As String = "RETURNREASONNAME"
End Module
End Namespace
