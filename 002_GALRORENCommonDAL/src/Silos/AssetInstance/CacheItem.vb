' Holds an optional asset instance ID and turns it into a SQL parameter list for data access code.
' The class is compiled only when the CACHESERVICE symbol is not defined.
#If Not CACHESERVICE Then
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.AssetInstance
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "AssetInstanceID"

        Public Property AssetInstanceID As Integer?

        Public ReadOnly Property SQLParameters As System.Collections.Generic.List(Of SqlClient.SqlParameter)
            Get
                ' A new one-element list is built on every read, so callers can change it without
                ' affecting later reads. A null AssetInstanceID is handed to CreateParameter as it
                ' stands.
                Return New System.Collections.Generic.List(Of SqlClient.SqlParameter) From {
                    Helpers.ParameterHelper.CreateParameter("AssetInstanceID", SqlDbType.Int, ParameterDirection.Input, AssetInstanceID)
                }
            End Get
        End Property

        Public ReadOnly Property LinqParameters As System.Collections.Generic.List(Of SqlClient.SqlParameter)
            Get
                Dim _sqlParameters As New System.Collections.Generic.List(Of SqlClient.SqlParameter)
                ' Copies the items of SQLParameters into a separate list, so this result holds the
                ' same single AssetInstanceID parameter.
                _sqlParameters.AddRange(SQLParameters)
                Return _sqlParameters
            End Get
        End Property

#End Region

        Public Sub New()

        End Sub

        Public Sub New(AssetInstanceID As Integer?)
            Me.AssetInstanceID = AssetInstanceID
        End Sub

    End Class

End Namespace
#End If
