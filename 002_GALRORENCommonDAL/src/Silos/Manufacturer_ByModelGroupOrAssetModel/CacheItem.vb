' Cache entry keyed by both AssetModelID and ModelGroupID, which API.Get compares when it searches
' the cache. SQLParameters turns the two keys into the procedure's two input parameters,
' AssetModelID first and ModelGroupID second, and LinqParameters copies them into a new list.
Namespace Silos.Manufacturer_ByModelGroupOrAssetModel
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Both keys stay Nothing when this constructor is used.
    ''' </summary>
    Public Sub New()

    End Sub
    Public Sub New(AssetModelID As System.Nullable(Of Integer), ModelGroupID As System.Nullable(Of Integer))
        Me.AssetModelID = AssetModelID
        Me.ModelGroupID = ModelGroupID
    End Sub

#Region "Locking Properties"

    ''' <summary>
    ''' These two properties together form the cache key. Changing either one on a cached item
    ''' changes which later requests it matches.
    ''' </summary>
    Public Property AssetModelID As System.Nullable(Of Integer)
    Public Property ModelGroupID As System.Nullable(Of Integer)

#End Region



#Region "Linq Filters"

#Region "SQL Parameters"

#Region "Report Library Properties"
    ''' <summary>
    ''' Each read creates two new Int input parameters from the current key values, passing Nothing
    ''' values to CreateParameter unchanged. This lets every SqlCommand own distinct parameter
    ''' objects.
    ''' </summary>
    Public ReadOnly Property SQLParameters As System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Return New System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter) From {
                GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetModelID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, Me.AssetModelID),
                GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ModelGroupID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, Me.ModelGroupID)
            }
        End Get
    End Property
#End Region
#End Region

#Region "Standard Code dont change"
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim xParams As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            xParams.AddRange(SQLParameters)
            Return xParams
        End Get
    End Property
#End Region


#End Region
End Class
End Namespace
