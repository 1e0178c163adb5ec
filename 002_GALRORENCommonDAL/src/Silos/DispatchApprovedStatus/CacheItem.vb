' Framework cache item subclass whose parameter properties each return a new empty list whenever
' they are read.
Imports Microsoft.Data.SqlClient

Namespace Silos.DispatchApprovedStatus
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim paramList As New List(Of SqlParameter)
                Return paramList
            End Get
        End Property

        ''' <summary>
        ''' Builds a second list from SQLParameters, which also comes out empty.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim paramList As New List(Of SqlParameter)
                paramList.AddRange(SQLParameters)
                Return paramList
            End Get
        End Property

    End Class
End Namespace
