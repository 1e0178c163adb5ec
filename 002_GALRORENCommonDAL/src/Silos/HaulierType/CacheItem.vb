' Cache entry for haulier types, which query with no inputs, plus the names of the two result
' columns.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework

Namespace Silos.HaulierType

    Public Class CacheExpiry
    End Class

    Public Class CacheItem

        Inherits Framework.CacheItem

        ''' <summary>
        ''' A new empty list on each read, so the stored procedure is called without parameters.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter)
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim linqParameterList As New List(Of SqlParameter)
                linqParameterList.AddRange(SQLParameters)
                Return linqParameterList
            End Get
        End Property

    End Class

    Public Module Fields

        Public HAULIERTYPEID As String = "HAULIERTYPEID"
        Public HAULIERTYPENAME As String = "HAULIERTYPENAME"

    End Module

End Namespace
