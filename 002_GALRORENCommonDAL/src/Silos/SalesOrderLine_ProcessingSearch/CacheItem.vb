' Holds one result of the sales-order-line search procedure: the two query inputs, the SQL
' parameters built from them, and the fetched table. API.Get builds one from the caller's inputs.
' It either reuses a cached entry or fills this one from the database, and then calls ApplyLinq to
' hand back a per-request copy narrowed by SalesOrderLineID. Members used here but not declared
' here, such as MasterData, ExpiryDateTime and IsMaxRows, come from Framework.CacheItem.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_ProcessingSearch
Public Class CacheItem
    Inherits Framework.CacheItem

    ' ==================================================
    ' COMPLETE list of potential SALESORDERLINE_PROCESSINGSEARCH properties (changing any value would require a new SQL execution/query since we do not have all the possible data to do a LINQ query)
    Public Property DBSearchText As String
    Public Property SalesOrderLineID As Integer?
    ' =================================================

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' A fresh list is built on every read, so each SqlCommand gets its own parameter
            ' objects; a SqlParameter already held by one command's collection cannot be added to
            ' another.
            Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText),
                    ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID)
            }
        End Get
    End Property

    ''' <summary>
    ''' Holds the same two parameters as SQLParameters, so the count test in ApplyLinq sees two
    ''' entries.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim result As New List(Of SqlParameter)
            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property

    ' DAL Constructor
    Public Sub New()
    End Sub

    ' Client Constructor
    Public Sub New(DBSearchText As String, SalesOrderLineID As Integer?)
        Me.DBSearchText = DBSearchText
        Me.SalesOrderLineID = SalesOrderLineID
    End Sub

    ' Convert the dataset by applying a LINQ filter, and then create a new cacheItem using the result 
    Public Function ApplyLinq(SalesOrderLineID As Integer?) As CacheItem

        ' The constructor copies the cached entry's SalesOrderLineID, and the next line overwrites
        ' it with the requested one. For example, an entry fetched with Nothing and a request for
        ' 42 give a result item that describes 42.
        Dim resultItem As New CacheItem(DBSearchText, Me.SalesOrderLineID)
        resultItem.SalesOrderLineID = SalesOrderLineID
        ' ------------------------
        resultItem.CacheItemID = Me.CacheItemID
        resultItem.CacheExpiryMins = Me.CacheExpiryMins
        resultItem.ExpiryDateTime = Me.ExpiryDateTime
        resultItem.ProcName = Me.ProcName
        resultItem.RootName = Me.RootName
        resultItem.RootDisplayName = Me.RootDisplayName

        resultItem.IsMaxRows = Me.IsMaxRows

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

            Dim filteredRows As IEnumerable(Of DataRow)

            Try
                ' A Nothing request keeps every row. Otherwise only rows whose SALESORDERLINEID
                ' equals the request are kept, so rows whose ID is DBNull are dropped.
                filteredRows = (From row In Me.MasterData
                                Where (resultItem.SalesOrderLineID Is Nothing OrElse (resultItem.SalesOrderLineID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.SALESORDERLINEID) = resultItem.SalesOrderLineID))
                                Select row).ToList()
            Catch ex As Exception
                ' Wraps the error so the caller can tell which silo failed, for example when the
                ' column is missing or is not an integer.
                Throw New Exception("Linq filtering exception for SalesOrderLine_ProcessingSearch", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence. When nothing matches, Clone therefore
            ' returns the same columns with no rows.
            If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                resultItem.MasterData = filteredRows.CopyToDataTable
            Else
                resultItem.MasterData = Me.MasterData.Clone
            End If

        Else
            resultItem.MasterData = Me.MasterData.Copy
        End If

        Return resultItem

    End Function

End Class
End Namespace
