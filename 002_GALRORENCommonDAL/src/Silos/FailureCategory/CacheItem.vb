' Carries the key for a failure-category lookup, a single nullable ID, and turns it into
' stored-procedure parameters through the framework cache item it extends. The Fields module holds
' upper-case column names whose values equal their own names.
Namespace Silos.FailureCategory
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property FailureCategoryID As Integer?

#Region " SQL Parameters "
    ''' <summary>
    ''' Overloads hides the base member of the same name, so code holding a Framework.CacheItem
    ''' reference reads the base version instead. Each read builds a new list holding one input
    ''' parameter.
    ''' </summary>
    Public Overloads ReadOnly Property SQLParameters As System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim params As New System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
            params.Add(Helpers.ParameterHelper.CreateParameter("FailureCategoryID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, FailureCategoryID))
            Return params
        End Get
    End Property

    ''' <summary>
    ''' Holds exactly the same single parameter as SQLParameters, again in a new list built on each
    ''' read.
    ''' </summary>
    Public Overloads ReadOnly Property LinqParameters As System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim params As New System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
            params.AddRange(Me.SQLParameters)
            Return params
        End Get
    End Property
#End Region

    Public Sub New()
        ' Specify no parameters
    End Sub

    Public Sub New([FailureCategoryID] As Integer?)
        Me.FailureCategoryID = [FailureCategoryID]
    End Sub
End Class

Public Module Fields
    Public FAILURECATEGORYDESC As String = "FAILURECATEGORYDESC"
    Public FAILURECATEGORYID As String = "FAILURECATEGORYID"
    Public FAILURECATEGORYNAME As String = "FAILURECATEGORYNAME"
    Public FAILURECODE As String = "FAILURECODE"
    Public ISACTIVE As String = "ISACTIVE"
    Public SERVICEITEMTYPEID As String = "SERVICEITEMTYPEID"
    Public ISCLEANINGCHECK As String = "ISCLEANINGCHECK"
    Public ISINVOICEASMAJORREPAIR As String = "ISINVOICEASMAJORREPAIR"
    Public ISINVOICEASPAINTREPAIRBOSS As String = "ISINVOICEASPAINTREPAIRBOSS"
    Public ISINVOICEASPAINTREPAIRCANNISTER As String = "ISINVOICEASPAINTREPAIRCANNISTER"
End Module

End Namespace
