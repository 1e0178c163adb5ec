' Carries the three nullable filters of one foreign-asset action text query and turns them into
' Int input parameters, one per filter, for the stored procedure; the matching API compares these
' same properties when deciding whether a cached result can be reused.
Imports Microsoft.Data.SqlClient
Namespace Silos.SalesOrderLine_ForeignAssetActionText
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem
    Public Property AssetTypeID As Integer?
    Public Property FilterAssetModelID As Integer?
    Public Property ClientID As Integer?

    ''' <summary>
    ''' Builds a new list and new SqlParameter objects on every read, so the same instance is never
    ''' added to two commands.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                Common.DAL.Helpers.ParameterHelper.CreateParameter("FilterAssetModelID", SqlDbType.Int, ParameterDirection.Input, FilterAssetModelID),
                Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID)
                }
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal AssetTypeID As Integer?, ByVal FilterAssetModelID As Integer?, ByVal ClientID As Integer?)
        Me.AssetTypeID = AssetTypeID
        Me.FilterAssetModelID = FilterAssetModelID
        Me.ClientID = ClientID
    End Sub

End Class
End Namespace
