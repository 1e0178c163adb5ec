Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StockLocation_DeliveryPalletCheckIn

    ''' <summary>
    ''' Cache entry for check-in stock locations, keyed by location ID and name; ApplyLinq treats
    ''' either one left as Nothing as no filter on that column.
    ''' </summary>
    Public Class CacheItem : Inherits Framework.CacheItem

#Region "Properties"

        Public Property DeliveryPalletStockLocationID As Integer?

        Public Property DeliveryPalletStockLocationName As String

        ''' <summary>
        ''' Builds new SqlParameter objects on each read, because a SqlParameter can belong to only
        ''' one command's parameter collection at a time.
        ''' </summary>
        Public Overloads ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("DeliveryPalletStockLocationID", SqlDbType.Int, ParameterDirection.Input, DeliveryPalletStockLocationID),
                    ParameterHelper.CreateParameter("DeliveryPalletStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, DeliveryPalletStockLocationName)}
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                'This list enables the cached list to be re-filtered manually outside of this class if required
                'For instance, if several dropdowns are sharing the same data source, only one actual call to the DB occurs, i.e. one dropdown filters it initially with its criteria, 
                'then to filter it again, the user calls LinqParameters on the CacheItem and repeats the filtering operation on the cached list with their own criteria 
                Dim Params As New List(Of SqlParameter)
                Params.AddRange(SQLParameters)

                Return Params
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New()

        End Sub

        Public Sub New(DeliveryPalletStockLocationID As Integer?, DeliveryPalletStockLocationName As String)

            Me.DeliveryPalletStockLocationID = DeliveryPalletStockLocationID
            Me.DeliveryPalletStockLocationName = DeliveryPalletStockLocationName
        End Sub

        ''' <summary>
        ''' Builds a new item from this one's MasterData, filtered by the given ID and name, and
        ''' leaves this item and its rows unchanged.
        ''' </summary>
        Public Function ApplyLinq(DeliveryPalletStockLocationID As Integer?, DeliveryPalletStockLocationName As String) As CacheItem
            Dim NewCacheItem = New CacheItem(Me.DeliveryPalletStockLocationID, Me.DeliveryPalletStockLocationName)
            ' The requested filter values replace the cached ones, so the copy reports the
            ' criteria its rows were filtered by.
            NewCacheItem.DeliveryPalletStockLocationID = DeliveryPalletStockLocationID
            NewCacheItem.DeliveryPalletStockLocationName = DeliveryPalletStockLocationName

            'Copy cache framework members
            NewCacheItem.CacheItemID = CacheItemID
            ' Expiry and IsMaxRows carry over, so a copy made from a truncated result is still
            ' flagged as truncated.
            NewCacheItem.CacheExpiryMins = CacheExpiryMins
            NewCacheItem.ExpiryDateTime = ExpiryDateTime
            NewCacheItem.ProcName = ProcName
            NewCacheItem.RootName = RootName
            NewCacheItem.RootDisplayName = RootDisplayName
            NewCacheItem.IsMaxRows = IsMaxRows

            'Handle any LinqParameters 
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim LinqFilteredList As IEnumerable(Of DataRow)
                Try
                    ' ToList runs the query here, inside the Try, before Count and CopyToDataTable below.
                    ' Name matching ignores case, and a null name in the row compares as an empty
                    ' string.
                    LinqFilteredList = (From row In MasterData
                                       Where (If(NewCacheItem.DeliveryPalletStockLocationID Is Nothing, True, row.Field(Of Integer?)(Fields.DELIVERYPALLETSTOCKLOCATIONID) = NewCacheItem.DeliveryPalletStockLocationID)) _
                                       AndAlso (If(NewCacheItem.DeliveryPalletStockLocationName Is Nothing, True, If(row.Field(Of String)(Fields.DELIVERYPALLETSTOCKLOCATIONNAME), "").ToUpper = NewCacheItem.DeliveryPalletStockLocationName.ToUpper)) _
                                       Select row).ToList()
                Catch ex As Exception
                    Throw New Exception($"Linq filtering exception for StockLocation_DeliveryPalletCheckIn", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when nothing matches a Clone is
                ' used instead: same columns, no rows.
                If LinqFilteredList IsNot Nothing AndAlso LinqFilteredList.Count > 0 Then
                    NewCacheItem.MasterData = LinqFilteredList.CopyToDataTable
                Else
                    NewCacheItem.MasterData = MasterData.Clone
                End If
            Else
                ' Copy duplicates both schema and rows, so changes to the returned table do not
                ' reach the cached one.
                NewCacheItem.MasterData = MasterData.Copy
            End If

            Return NewCacheItem
        End Function

#End Region

    End Class

End Namespace
