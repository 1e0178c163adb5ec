' Holds one optional stock location ID and exposes it as a single input SQL parameter named
' StockLocationID, for use alongside the base cache item.
Namespace Silos.StockLocation_DispatchPallet
Public Class CacheItem : Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Properties"

    Public Property StockLocationID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            ' Each read builds a new list, so callers may add to it without changing what later
            ' reads return.
            Dim _paramList As New List(Of SqlClient.SqlParameter)

            _paramList.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID))

            Return _paramList
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim _paramList As New List(Of SqlClient.SqlParameter)

            ' Copies the SQL parameter list into a new list that holds the same parameter objects.
            _paramList.AddRange(Me.SQLParameters)

            Return _paramList
        End Get
    End Property

#End Region

#Region "Constructor"

    Public Sub New()
        'Blank
    End Sub

    Public Sub New(
        StockLocationID As Integer?
    )
        'Assign Properties
        Me.StockLocationID = StockLocationID
    End Sub

#End Region

End Class
End Namespace
