Imports GALROREN.Common.DAL
Imports System.IO

Namespace Global.GALROREN.Common.Helpers.CSVExportHelper.Model
Public Class CSVExportModel
    ''' <summary>
    ''' DataTable to output rows from
    ''' </summary>
    Public Property DataSource As DataTable = Nothing

    ''' <summary>
    ''' Folder the CSV is written to
    ''' </summary>
    Public Property OutputFolderPath As String = Path.GetTempPath

    ''' <summary>
    ''' CSV Filename
    ''' </summary>
    Public Property OutputFilename As String = Nothing

    ''' <summary>
    ''' Hide the column headers when exporting
    ''' </summary>
    Public Property HideColumnHeaders As Boolean = False

    ''' <summary>
    ''' Exclude the qualifiers ("") from around the csv output
    ''' </summary>
    Public Property IsExcludeQualifiers As Boolean = False

    ''' <summary>
    ''' This only affects columns that fall through to the text branch, and it defaults to True. The
    ''' output folder defaults to the system temp path.
    ''' </summary>
    Public Property ForceStringInExcel As Boolean = True

    ''' <summary>
    ''' The columns that will be exported
    ''' </summary>
    Public Property Columns As New List(Of CSVColumn)
End Class
End Namespace
