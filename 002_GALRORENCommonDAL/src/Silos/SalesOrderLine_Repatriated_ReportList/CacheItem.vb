' Defines the cache entry for the report list. It carries the single SalesOrderID criterion and
' turns it into the stored-procedure parameter.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Framework
Namespace Silos.SalesOrderLine_Repatriated_ReportList

    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' The API compares this value with each request when deciding whether to reuse the entry.
        ''' </summary>
        Public Property SalesOrderID As Integer?
        ''' <summary>
        ''' Builds a new one-item list on every read. The parameter is named from the property
        ''' through NameOf, so renaming the property renames the parameter.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                'build up an array of parameters (if any)
                Dim [paramArray] As New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter(NameOf(SalesOrderID), SqlDbType.Int, ParameterDirection.Input, SalesOrderID)
                }
                Return [paramArray]
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate copy of the SQL parameter list.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim returnValues As New List(Of SqlParameter)
                returnValues.AddRange(SQLParameters)
                Return returnValues
            End Get
        End Property

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Stores the requested ID, which becomes both the cache key and the parameter value.
        ''' </summary>
        Public Sub New(SalesOrderID As Integer?)
            Me.SalesOrderID = SalesOrderID
        End Sub
    End Class

End Namespace
