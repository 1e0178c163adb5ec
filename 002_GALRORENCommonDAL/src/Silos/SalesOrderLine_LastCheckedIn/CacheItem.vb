' Cache item for a stored procedure that takes no arguments: SQLParameters returns a new empty
' list on each read, and LinqParameters copies that list.
Namespace Silos.SalesOrderLine_LastCheckedIn
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Core"

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region "Parameters"

    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
                                                        }
        End Get
    End Property

    ''' <summary>
    ''' The copy is empty too, so no filter values come from this item.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim P As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            P.AddRange(SQLParameters)
            Return P
        End Get
    End Property

#End Region

End Class
End Namespace
