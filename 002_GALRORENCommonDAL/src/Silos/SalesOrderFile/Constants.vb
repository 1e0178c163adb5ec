' Defines the SalesOrderFile cache entry, which keeps the nullable SalesOrderID filter and turns
' it into the single stored procedure parameter, plus a module of upper-case column name strings.
Imports GALROREN.Common.DAL.Helpers.ParameterHelper
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.SalesOrderFile

Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property SalesOrderID As Integer?

#Region "Constructors"

    Public Sub New()

    End Sub

    Public Sub New(SalesOrderID As Integer?)
        Me.SalesOrderID = SalesOrderID
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Builds a new list on each read, so the one SalesOrderID parameter always reflects the
    ''' current property value.
    ''' </summary>
    ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From {CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID)}
        End Get
    End Property

    ''' <summary>
    ''' Copies SQLParameters into a new list, so it holds the same single SalesOrderID parameter.
    ''' </summary>
    ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
        Get
            Dim Result As New List(Of SqlClient.SqlParameter)
            Result.AddRange(SQLParameters)
            Return Result
        End Get
    End Property

#End Region

End Class

Public Module Fields
    Public FILEREFID As String = "FILEREFID"
    Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
    Public SALESORDERFILEID As String = "SALESORDERFILEID"
    Public SALESORDERID As String = "SALESORDERID"
    Public FILEREFFULLNAME As String = "FILEREFFULLNAME"
End Module

End Namespace
