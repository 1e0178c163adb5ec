' Holds the settings for one import: the file path, an optional sheet name, the header and first
' data row numbers, whether columns are generated from the header, and the ordered column list.
' Every setting is fixed at construction except the column list, which grows through AddColumn.
Imports GALROREN.Common.DAL
Namespace Global.GALROREN.Common.Helpers.FileImportHelper.Model
Public Class ImportFileModel
    ReadOnly _FileName As String = Nothing
    ReadOnly _SheetName As String = Nothing
    ReadOnly _ColumnList As List(Of ImportColumnModel)
    ReadOnly _IsGenerateModel As Boolean
    ReadOnly _HeaderRowNo As Integer?
    ReadOnly _StartRowNo As Integer

    Public ReadOnly Property FileName As String
        Get
            Return _FileName
        End Get
    End Property

    Public ReadOnly Property SheetName As String
        Get
            Return _SheetName
        End Get
    End Property

    ''' <summary>
    ''' Returns the list itself rather than a copy, so changes made by callers affect the model.
    ''' </summary>
    Public ReadOnly Property ColumnList As List(Of ImportColumnModel)
        Get
            Return _ColumnList
        End Get
    End Property

    Public ReadOnly Property IsGenerateModel As Boolean
        Get
            Return _IsGenerateModel
        End Get
    End Property

    Public ReadOnly Property HeaderRowNo As Integer?
        Get
            Return _HeaderRowNo
        End Get
    End Property

    Public ReadOnly Property StartRowNo As Integer
        Get
            Return _StartRowNo
        End Get
    End Property

    ''' <summary>
    ''' By default the header is on row 1 and data starts on row 2. Passing Nothing for headerRowNo
    ''' makes the Excel importer check the column count instead of the captions.
    ''' </summary>
    Public Sub New(fileName As String, Optional sheetName As String = Nothing, Optional isGenerateModel As Boolean = False, Optional headerRowNo As Integer? = 1, Optional startRowNo As Integer = 2)
        _FileName = fileName
        _SheetName = sheetName
        _ColumnList = New List(Of ImportColumnModel)
        _IsGenerateModel = isGenerateModel
        _HeaderRowNo = headerRowNo
        _StartRowNo = startRowNo

    End Sub

    ''' <summary>
    ''' The type defaults to String. Columns are appended in call order, and that order decides
    ''' which worksheet column each one reads.
    ''' </summary>
    Public Sub AddColumn(fieldName As String, Optional caption As String = Nothing, Optional type As Type = Nothing, Optional length As Integer? = Nothing, Optional isRequired As Boolean = False)
        _ColumnList.Add(New ImportColumnModel With {.Caption = caption, .FieldName = fieldName,
                                                        .Type = If(type, GetType(String)), .Length = length, .IsRequired = isRequired})

    End Sub

End Class
End Namespace
