' Describes one AssetPreCheckInItem read request and its cached result, keyed by an optional item
' ID that becomes the procedure's single input parameter.
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.AssetPreCheckInItem
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public Property AssetPreCheckInItemID As Integer?

    ''' <summary>
    ''' Builds a new list on every read, so each command gets its own parameter objects. A Nothing
    ''' ID is passed to CreateParameter as it is.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("AssetPreCheckInItemID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, Me.AssetPreCheckInItemID)}
        End Get
    End Property

    ''' <summary>
    ''' A separate list holding the same single parameter.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim result As New List(Of SqlParameter)

            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property

    Public Sub New()   ' Generic constructor
    End Sub

    Public Sub New(AssetPreCheckInItemID As Integer?)
        Me.AssetPreCheckInItemID = AssetPreCheckInItemID
    End Sub

End Class
End Namespace
