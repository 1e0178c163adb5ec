Imports Microsoft.Data.SqlClient

Namespace Silos.SysDateTime

    ''' <summary>
    ''' Cache entry for the system date-time query; adds parameter lists to the shared base item.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' A new empty list on each read.
                Return New List(Of SqlParameter) 'None needed for this item
            End Get
        End Property

        ''' <summary>
        ''' A copy of SQLParameters; LINQ use gets the same parameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim returnValue As New List(Of SqlParameter) 'Always return the standard linqParameters
                returnValue.AddRange(SQLParameters) 'Add the standard parameters (which is usually everything
                Return returnValue 'Return the completed list
            End Get
        End Property

        Public Sub New()
        End Sub

    End Class
End Namespace
