' Defines the lookup key and the result column names for client invoice file queries. CacheItem
' holds a nullable ClientInvoiceID and exposes it as the stored procedure's single input
' parameter, both directly and through LinqParameters. Fields names the result columns as plain
' strings for reading rows.
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework

Namespace Silos.ClientInvoiceFile
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property ClientInvoiceID As Integer?

    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            ' Each read builds new SqlParameter objects, so a returned list can be added to one
            ' command without sharing instances with another.
            Return New List(Of SqlParameter) From {DAL.Helpers.ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID)}
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim listOfParameters As New List(Of SqlParameter)
            listOfParameters.AddRange(SQLParameters)
            Return listOfParameters
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ClientInvoiceID As Integer?
)
        Me.ClientInvoiceID = ClientInvoiceID
    End Sub

End Class

Public Module Fields
    ''' <summary>
    ''' These are public fields, not constants, so assigning one changes the column name for every
    ''' reader.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTINVOICEFILEID As String = "CLIENTINVOICEFILEID"
    Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
    Public FILEREFID As String = "FILEREFID"
    Public ISCLIENTINVOICEDOCUMENT As String = "ISCLIENTINVOICEDOCUMENT"
    Public ISCLIENTVISIBLE As String = "ISCLIENTVISIBLE"
    Public ISINVOICE As String = "ISINVOICE"
    Public ISSTATEMENT As String = "ISSTATEMENT"
    Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
    Public FILESUBTYPENAME As String = "FILESUBTYPENAME"
    Public FILEREFFULLNAME As String = "FILEREFFULLNAME"
End Module

End Namespace
