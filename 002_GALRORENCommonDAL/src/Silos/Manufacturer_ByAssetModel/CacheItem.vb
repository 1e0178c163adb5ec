' Cache entry for manufacturers by asset model. It holds the AssetModelID key that API.Get matches
' on and turns it into the single stored-procedure parameter, which LinqParameters copies into a
' new list.
Namespace Silos.Manufacturer_ByAssetModel
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' With this constructor AssetModelID stays Nothing.
    ''' </summary>
    Public Sub New()

    End Sub
    Public Sub New(AssetModelID As System.Nullable(Of Integer))
        Me.AssetModelID = AssetModelID
    End Sub

#Region "Locking Properties"

    Public Property AssetModelID As System.Nullable(Of Integer)

#End Region



#Region "Linq Filters"

#Region "SQL Parameters"

#Region "Report Library Properties"
    ''' <summary>
    ''' A new parameter is built on each read, so each command gets its own object. The AssetModelID
    ''' value, including Nothing, is passed to CreateParameter unchanged.
    ''' </summary>
    Public ReadOnly Property SQLParameters As System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Return New System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter) From {
                GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetModelID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, Me.AssetModelID)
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
