' Cache entry for the action-text query, adding three nullable filters to the framework cache
' item. API.Get compares all three exactly to find a cached entry, and sends them as the
' procedure's input parameters. The parameter list is rebuilt on every read.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_RepatAssetActionText
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property ClientID As Integer?
    Public Property FilterAssetModelID As Integer?
    Public Property FilterAssetTypeID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' Parameters are built in the order ClientID, FilterAssetModelID, FilterAssetTypeID,
            ' each an Int input that takes the property's current value, Nothing included.
            Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID), ParameterHelper.CreateParameter("FilterAssetModelID", SqlDbType.Int, ParameterDirection.Input, FilterAssetModelID), ParameterHelper.CreateParameter("FilterAssetTypeID", SqlDbType.Int, ParameterDirection.Input, FilterAssetTypeID)}
        End Get
    End Property
    ''' <summary>
    ''' Returns a separate list holding the same three parameters as SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    Public Sub New()
        'Intentionally Empty
    End Sub
    ''' <summary>
    ''' Stores the three filters that API.Get both matches on and sends to the procedure.
    ''' </summary>
    Public Sub New(ByVal ClientID As Integer?, ByVal FilterAssetModelID As Integer?, ByVal FilterAssetTypeID As Integer?)
        Me.ClientID = ClientID
        Me.FilterAssetModelID = FilterAssetModelID
        Me.FilterAssetTypeID = FilterAssetTypeID
    End Sub

End Class
End Namespace
