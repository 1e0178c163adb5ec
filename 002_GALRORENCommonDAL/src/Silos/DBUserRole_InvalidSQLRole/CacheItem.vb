' Cache item for a procedure with no parameters. SQLParameters returns a new empty list on each
' read and LinqParameters copies it, so the API sends no parameters.
Imports Microsoft.Data.SqlClient

Namespace Silos.DBUserRole_InvalidSQLRole

    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

#Region " Properties "

        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                }
            End Get
        End Property

        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim Params As New List(Of SqlParameter)
                Params.AddRange(SQLParameters)
                Return Params
            End Get
        End Property

#End Region

#Region " Methods "

        Public Sub New()
            MyBase.New()
        End Sub

#End Region

    End Class

End Namespace
