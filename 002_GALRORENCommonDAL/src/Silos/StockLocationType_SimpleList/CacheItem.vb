' A cache entry for the stock location type simple list, adding parameter lists to the shared
' cache item base. The procedure takes no inputs, so both lists are empty. The Fields module names
' the two columns expected in the result.
Imports GALROREN.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace Silos.StockLocationType_SimpleList

    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' A new empty list is returned on each read. The API both stores it in Parameters and adds
        ''' it to the command.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter)
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim _Parameters As New List(Of SqlParameter)
                _Parameters.AddRange(SQLParameters)
                Return _Parameters
            End Get
        End Property

        Public Sub New()

        End Sub

    End Class

    Public Module Fields

        Public STOCKLOCATIONTYPEID As String = "STOCKLOCATIONTYPEID"
        Public STOCKLOCATIONTYPENAME As String = "STOCKLOCATIONTYPENAME"

    End Module

End Namespace
