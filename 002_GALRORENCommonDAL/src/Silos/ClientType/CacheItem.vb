' Extends the framework cache item for ClientType, whose query takes no arguments.
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientType

Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    ''' <summary>
    ''' Always returns a new, empty list, so usp_GetClientType runs without parameters.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim oParams As New List(Of SqlParameter)


            Return oParams
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim oParams As New List(Of SqlParameter)

            ' Copies the SQL parameter list, which here is always empty.
            oParams.AddRange(SQLParameters)
            Return oParams
        End Get
    End Property

End Class

End Namespace
