' Extends the framework cache item with a nullable DispatchOrderID, which becomes the one Int
' input parameter for the list procedure. The parameterless constructor leaves the id Nothing,
' while the other sets it.
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.DispatchOrderAssetType_List

Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem
    Public Property DispatchOrderID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From {
                Helpers.ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID)
}
        End Get
    End Property

    ''' <summary>
    ''' Runs the SQLParameters getter and copies its entries into a further new list.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim l As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)
            l.AddRange(SQLParameters)
            Return l
        End Get
    End Property

    Public Sub New()
        MyBase.New()

    End Sub

    Public Sub New(ByVal DispatchOrderID As Integer?)
        MyBase.New()
        Me.DispatchOrderID = DispatchOrderID
    End Sub

End Class

End Namespace
