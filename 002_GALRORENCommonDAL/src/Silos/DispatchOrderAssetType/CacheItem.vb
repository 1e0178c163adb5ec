' Extends the framework cache item with one nullable DispatchOrderAssetTypeID and turns it into
' the single Int input parameter a stored procedure call needs. The parameterless constructor
' leaves the id Nothing, and the other sets it.
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.DispatchOrderAssetType

Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem
    Public Property DispatchOrderAssetTypeID As Integer?

    ''' <summary>
    ''' Each read builds a new list from the current id, so changing the id changes what the next
    ''' read returns.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From {
                Helpers.ParameterHelper.CreateParameter("DispatchOrderAssetTypeID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderAssetTypeID)
}
        End Get
    End Property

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

    Public Sub New(ByVal DispatchOrderAssetTypeID As Integer?)
        MyBase.New()
        Me.DispatchOrderAssetTypeID = DispatchOrderAssetTypeID
    End Sub

End Class

End Namespace
