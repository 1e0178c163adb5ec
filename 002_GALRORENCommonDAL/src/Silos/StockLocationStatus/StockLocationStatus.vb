' Holds a cached stock location status table together with three Boolean flags. The flags serve
' both as stored-procedure bit parameters and as in-memory row filters. SQLParameters turns the
' flags into parameters, and LinqParameters returns a copy of that list. ApplyLinq builds a new
' CacheItem that carries the requested flags and this item's cache metadata, then filters this
' item's MasterData into it. The Fields module supplies the column names that the filters read.
Imports GALROREN.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Silos.StockLocationStatus

Namespace Silos.StockLocationStatus

    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property IsAllDeliveryPallet As Boolean
        Public Property IsAllStockCage As Boolean
        Public Property IsAllDispatchPallet As Boolean

        ''' <summary>
        ''' A fresh list is built on each read, because an SqlParameter can belong to only one
        ''' SqlParameterCollection at a time.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    Helpers.ParameterHelper.CreateParameter("IsAllDeliveryPallet", SqlDbType.Bit, ParameterDirection.Input, IsAllDeliveryPallet),
                    Helpers.ParameterHelper.CreateParameter("IsAllStockCage", SqlDbType.Bit, ParameterDirection.Input, IsAllStockCage),
                    Helpers.ParameterHelper.CreateParameter("IsAllDispatchPallet", SqlDbType.Bit, ParameterDirection.Input, IsAllDispatchPallet)
                }
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim _Parameters As New List(Of SqlParameter)
                _Parameters.AddRange(SQLParameters)
                Return _Parameters
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(IsAllDeliveryPallet As Boolean,
             IsAllStockCage As Boolean, IsAllDispatchPallet As Boolean)
            Me.IsAllDeliveryPallet = IsAllDeliveryPallet
            Me.IsAllStockCage = IsAllStockCage
            Me.IsAllDispatchPallet = IsAllDispatchPallet
        End Sub

        ''' <summary>
        ''' The arguments replace the item's flags, and the other cache settings are copied from
        ''' this item. For example, ApplyLinq(True, False, False) keeps only rows whose
        ''' ISALLDELIVERYPALLET is true and ignores the other two columns.
        ''' </summary>
        Public Function ApplyLinq(IsAllDeliveryPallet As Boolean,
            IsAllStockCage As Boolean, IsAllDispatchPallet As Boolean) As CacheItem
            ' The constructor takes the current flags, and the next three lines overwrite them
            ' with the requested ones.
            Dim _CacheItemReturn = New CacheItem(Me.IsAllDeliveryPallet, Me.IsAllStockCage, Me.IsAllDispatchPallet)
            _CacheItemReturn.IsAllDeliveryPallet = IsAllDeliveryPallet
            _CacheItemReturn.IsAllStockCage = IsAllStockCage
            _CacheItemReturn.IsAllDispatchPallet = IsAllDispatchPallet
            _CacheItemReturn.CacheItemID = CacheItemID
            _CacheItemReturn.CacheExpiryMins = CacheExpiryMins
            _CacheItemReturn.ExpiryDateTime = ExpiryDateTime
            _CacheItemReturn.ProcName = ProcName
            _CacheItemReturn.RootName = RootName
            _CacheItemReturn.RootDisplayName = RootDisplayName
            _CacheItemReturn.IsMaxRows = IsMaxRows

            ' SQLParameters always yields three entries, so this branch filters the rows.
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim _LinqResult As IEnumerable(Of DataRow)

                Try
                    ' ToList runs the query here, inside the Try, before it is counted below.
                    _LinqResult = (From row In MasterData
                                  Where If(_CacheItemReturn.IsAllDeliveryPallet = False, True, _CacheItemReturn.IsAllDeliveryPallet = True AndAlso row.Field(Of Boolean)(Fields.ISALLDELIVERYPALLET) = True) _
                                  AndAlso If(_CacheItemReturn.IsAllStockCage = False, True, _CacheItemReturn.IsAllStockCage = True AndAlso row.Field(Of Boolean)(Fields.ISALLSTOCKCAGE) = True) _
                                  AndAlso If(_CacheItemReturn.IsAllDispatchPallet = False, True, _CacheItemReturn.IsAllDispatchPallet = True AndAlso row.Field(Of Boolean)(Fields.ISALLDISPATCHPALLET) = True)
                                  Select row).ToList()

                Catch ex As Exception
                    ' The original error is kept as the inner exception, and the message names
                    ' this silo.
                    Throw New Exception("Linq filtering exception for StockLocationStatus", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so an empty result instead uses
                ' Clone, which keeps the columns but no rows.
                If _LinqResult IsNot Nothing AndAlso _LinqResult.Count > 0 Then
                    _CacheItemReturn.MasterData = _LinqResult.CopyToDataTable
                Else
                    _CacheItemReturn.MasterData = MasterData.Clone
                End If
            Else
                ' Copy keeps both the schema and all rows.
                _CacheItemReturn.MasterData = MasterData.Copy
            End If

            Return _CacheItemReturn
        End Function

    End Class


    ''' <summary>
    ''' Column names used as keys when reading DataRow fields.
    ''' </summary>
    Public Module Fields

        Public STOCKLOCATIONSTATUSID As String = "STOCKLOCATIONSTATUSID"
        Public STOCKLOCATIONSTATUSNAME As String = "STOCKLOCATIONSTATUSNAME"

        Public ISALLDELIVERYPALLET As String = "ISALLDELIVERYPALLET"
        Public ISALLSTOCKCAGE As String = "ISALLSTOCKCAGE"
        Public ISALLDISPATCHPALLET As String = "ISALLDISPATCHPALLET"

    End Module

End Namespace
