' Holds one cached result of usp_GetStocktakeItem, keyed by StocktakeItemID, together with the
' parameters needed to run that query again.
Namespace Silos.StocktakeItem
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property StocktakeItemID As Int32?

    Public ReadOnly Property SQLParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            ' A new list and parameter are built on every read, so each SqlCommand receives
            ' parameter objects that belong to no other command.
            Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StocktakeItemID", SqlDbType.Int, ParameterDirection.Input, StocktakeItemID)}
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim p As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            p.AddRange(SQLParameters)
            Return p
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal StocktakeItemID As Int32?)
        MyBase.new()
        Me.StocktakeItemID = StocktakeItemID
    End Sub

End Class
End Namespace
