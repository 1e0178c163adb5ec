' Supplies the asset event cache item, whose stored procedure is called with no parameters.
' SQLParameters is always a new empty list, and LinqParameters copies it, so it is empty too.
Imports Microsoft.Data

Namespace Silos.AssetEvent
    Public Class CacheItem
        Inherits Framework.CacheItem

#Region "Properties"
        ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter)
            End Get
        End Property

        ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim _LinqParameters As New List(Of SqlClient.SqlParameter)
                _LinqParameters.AddRange(SQLParameters)
                Return _LinqParameters
            End Get
        End Property
#End Region

#Region "Methods"
#End Region

    End Class
End Namespace
