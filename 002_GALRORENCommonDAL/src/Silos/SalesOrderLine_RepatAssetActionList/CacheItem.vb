' Cache entry for the action-list query, adding one nullable ID to the framework cache item.
' API.Get uses the ID both to match cached entries and as the procedure's only input parameter.
' The parameter list is rebuilt on every read, so callers never share one list instance.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_RepatAssetActionList
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property RepatAssetActionID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("RepatAssetActionID", SqlDbType.Int, ParameterDirection.Input, RepatAssetActionID)}
        End Get
    End Property
    ''' <summary>
    ''' Returns a separate list holding the same parameters as SQLParameters, with nothing added.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Leaves the ID as Nothing, so the parameter is sent with no value given.
    ''' </summary>
    Public Sub New()
        'Intentionally Empty
    End Sub
    Public Sub New(ByVal RepatAssetActionID As Integer?)
        Me.RepatAssetActionID = RepatAssetActionID
    End Sub
End Class
End Namespace
