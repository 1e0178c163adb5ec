' Defines the SalesOrder_Report cache entry by extending the framework CacheItem with the optional
' sales order ID that both keys the cache and feeds the stored procedure.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Helpers.SqlClient

Namespace Silos.SalesOrder_Report

    Public Class CacheItem : Inherits GALROREN.Common.DAL.Framework.CacheItem

        Public Sub New()

            'Constructor

        End Sub

        Public Sub New(SalesOrderID As Integer?)

            Me.SalesOrderID = SalesOrderID

            'Constructor

        End Sub

        Public Property SalesOrderID As Integer?

        ''' <summary>
        ''' Builds a fresh one-element list on every read, passing SalesOrderID as an Int input; a
        ''' Nothing ID is handed to the helper as it is.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim result As New List(Of SqlClient.SqlParameter) From {
                    ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID)
                }
                Return result
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)

            Get

                Dim result As New List(Of SqlClient.SqlParameter)
                result.AddRange(SQLParameters)

                Return result

            End Get

        End Property

    End Class

End Namespace
