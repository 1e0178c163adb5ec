' Extends the framework CacheItem with the StocktakeID key that the list API matches cache entries
' on. It also turns that key into the parameter list for the stored procedure.
Imports System.Runtime.CompilerServices
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.StocktakeStockLocation_StockLocationList
    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

#Region "Properties"

        Public Property StocktakeID As Integer?

#End Region

#Region "Stored Proc (SQL) Parameters"

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' Built afresh on each read from the current StocktakeID, so changing StocktakeID
                ' changes the next list returned.
                Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, StocktakeID)}
            End Get
        End Property

#End Region

#Region "Linq Parameters List"

        ''' <summary>
        ''' Generates Linq Parameters from SQLParameters
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get

                Dim ParameterList As New List(Of SqlParameter)

                ' Holds the same single StocktakeID parameter as SQLParameters, taken from a
                ' freshly built list.
                ParameterList.AddRange(SQLParameters)

                Return ParameterList

            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Only sets the key; the base class is built through its parameterless constructor
        ''' implicitly.
        ''' </summary>
        Public Sub New(ByVal StocktakeID As Integer?)
            Me.StocktakeID = StocktakeID
        End Sub

#End Region

    End Class
End Namespace
