' Base for file importers. A subclass's Import fills _importData with columns taken from the
' ImportFileModel and may hand each row to a SaveRowDelegate. SQLBulkCopy then writes that table
' to a SQL Server table. Import must run first, because _importData stays Nothing until it does.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.FileImportHelper.Model
Imports Microsoft.Data.SqlClient

Namespace Global.GALROREN.Common.Helpers.FileImportHelper.Base

Public MustInherit Class FileImportHelper

#Region " Delegates"

    ''' <summary>
    ''' recordNo is the row's position among the data rows; the result tells the importer whether to
    ''' continue.
    ''' </summary>
    Public Delegate Function SaveRowDelegate(recordNo As Integer, importRow As DataRow) As Model.SaveRowResult

#End Region

    Protected ReadOnly _importFileModel As ImportFileModel
    Protected _importData As DataTable

    Public ReadOnly Property ImportData As DataTable
        Get
            Return _importData
        End Get
    End Property

    ''' <summary>
    ''' Gives the field names in column list order, including any bookkeeping columns a subclass
    ''' added.
    ''' </summary>
    Public ReadOnly Property ColumnNameList As List(Of String)
        Get
            Dim listColumnName As New List(Of String)
            For Each column In _importFileModel.ColumnList
                listColumnName.Add(column.FieldName)
            Next
            Return listColumnName
        End Get
    End Property

    Sub New(importFileModel As ImportFileModel)
        _importFileModel = importFileModel
    End Sub

    Public Function SQLBulkCopy(tableName As String, Optional appDBService As DAL.AppDBService = Nothing) As FileImportResult

        If appDBService Is Nothing Then
            appDBService = APSV.DataLayer
        End If

        Try
            ' With UseInternalTransaction and no BatchSize set, all rows go in one batch, so a
            ' failure rolls back the whole copy.
            Using bulk As SqlBulkCopy = New SqlBulkCopy _
        (appDBService.DBConnection.ConnectionString, SqlBulkCopyOptions.UseInternalTransaction)

                bulk.DestinationTableName = "dbo." & tableName
                ' The timeout is in seconds, so this allows fifteen minutes.
                bulk.BulkCopyTimeout = 900
                ' Columns are mapped by identical name, so the destination table needs columns
                ' named like every DataTable column, including RowNo, IsValid and ErrorMessage
                ' when present.
                For Each col As DataColumn In _importData.Columns
                    bulk.ColumnMappings.Add(col.ColumnName, col.ColumnName)
                Next

                bulk.WriteToServer(_importData)
                bulk.Close()

            End Using
            ' After a successful copy the call blocks for ten seconds before it returns.
            System.Threading.Thread.Sleep(10000)

        Catch ex As Exception
            ' The inner exception's message is preferred when there is one.
            Return New FileImportResult(False, If(ex.InnerException?.Message, ex.Message))
        End Try
        Return New FileImportResult(True)

    End Function

    ''' <summary>
    ''' Replaces every character that is not an ASCII letter or digit with an underscore, so "Unit
    ''' Price (£)" becomes "Unit_Price____".
    ''' </summary>
    Protected Function ConformSQLFieldName(value As String) As String
        Dim rgx As New System.Text.RegularExpressions.Regex("[^a-zA-Z0-9]")
        Return String.Format("{0}", rgx.Replace(value, "_").Replace(" ", ""))
    End Function

    Public MustOverride Function Import(Optional saveRow As SaveRowDelegate = Nothing) As Model.FileImportResult

End Class
End Namespace
