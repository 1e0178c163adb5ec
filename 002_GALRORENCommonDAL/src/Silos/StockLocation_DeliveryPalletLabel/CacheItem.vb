Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StockLocation_DeliveryPalletLabel

    ''' <summary>
    ''' Cache entry for label stock locations, keyed by a single StockLocationID.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem

#Region "Properties"

        Public Property StockLocationID As Integer?

        ''' <summary>
        ''' Returns a new list and a new parameter on each read, so the same value can be added to
        ''' more than one command.
        ''' </summary>
        Public Overloads ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID)
                    }
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list, so callers may change it without altering this item's
        ''' parameters.
        ''' </summary>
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

        Public Sub New(StockLocationID As Integer?)
            Me.StockLocationID = StockLocationID
        End Sub

#End Region

    End Class

End Namespace
