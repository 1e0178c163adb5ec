' Extends the framework cache item for stocktake status, whose query takes no parameters.
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Silos.StocktakeStatus

Namespace Silos.StocktakeStatus
Public Class CacheItem : Inherits GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Return a list of all SQL parameters, initialised to their defaults.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            ' Builds a new empty list on every access, so changes a caller makes never carry into
            ' later results.
            Return New List(Of SqlParameter)
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim result As List(Of SqlParameter) = New List(Of SqlParameter)
            ' Copies the current SQL parameters into a separate list, which is empty here.
            result.AddRange(Me.SQLParameters)
            Return result
        End Get
    End Property

End Class
End Namespace
