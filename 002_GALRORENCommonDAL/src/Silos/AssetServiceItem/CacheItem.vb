' Cache entry for asset service item reads. It adds the AssetServiceItemID filter to the framework
' cache item and turns that filter into the stored-procedure parameter list.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.AssetServiceItem
End Namespace

Namespace Silos.AssetServiceItem
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem
    Public Property AssetServiceItemID As Integer?
    ''' <summary>
    ''' Builds a new list of new SqlParameter objects on each read, so one item can supply separate
    ''' lists to Parameters and to a command. A Nothing ID is passed as given.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From {
                ParameterHelper.CreateParameter("AssetServiceItemID", SqlDbType.Int, ParameterDirection.Input, AssetServiceItemID)
            }
        End Get
    End Property
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim Params As New List(Of SqlClient.SqlParameter)
            Params.AddRange(SQLParameters)
            Return Params
        End Get
    End Property
    Public Sub New()
    End Sub
    Public Sub New(AssetServiceItemID As Integer?)
        Me.AssetServiceItemID = AssetServiceItemID
    End Sub
End Class
End Namespace
