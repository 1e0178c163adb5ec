' A cache key for the RepatAssetAction silo: the framework CacheItem plus an optional
' RepatAssetActionID, which it exposes as stored procedure parameters.
Imports GALROREN.Common.DAL.Helpers.ParameterHelper
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.RepatAssetAction
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property RepatAssetActionID As Integer?

    ''' <summary>
    ''' Builds a new one-element list on every read, so a caller can change the list it gets without
    ''' affecting later reads. A Nothing ID is passed to CreateParameter unchanged.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From {
                CreateParameter("RepatAssetActionID", SqlDbType.Int, ParameterDirection.Input, RepatAssetActionID)
            }
        End Get
    End Property

    ''' <summary>
    ''' Returns a separate list holding the same parameters as SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim lst As New List(Of SqlClient.SqlParameter)
            lst.AddRange(SQLParameters)
            Return lst
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(RepatAssetActionID As Integer?)
        Me.RepatAssetActionID = RepatAssetActionID
    End Sub

End Class
End Namespace
