' Reads an Excel worksheet through EPPlus into a DataTable whose columns follow the
' ImportFileModel. Each cell is checked and converted, and problems are recorded on the row, so
' one bad cell does not stop the import. When IsGenerateModel is set, the constructor builds the
' column list from the header row and appends RowNo, IsValid and ErrorMessage, which Import fills
' itself. Import checks the header captions (allowing the header one row lower), reads rows from
' StartRowNo until it reaches an all-blank row, and passes each row to the optional saveRow
' callback. A failing callback or an exception ends the import with an unsuccessful result; rows
' already added stay in ImportData.
Imports GALROREN.Common.DAL
Imports System.IO
Imports System.Globalization

Imports GALROREN.Common.Helpers.FileImportHelper.Model

Imports OfficeOpenXml


Namespace Global.GALROREN.Common.Helpers.FileImportHelper
Public Class ExcelImportHelper
    Inherits Base.FileImportHelper

#Region " Constructors "

    Sub New(importFileModel As ImportFileModel)
        MyBase.New(importFileModel)

        ' A generated model needs HeaderRowNo to have a value. It makes one String column per used
        ' worksheet column, so header "Order Date" gives field "Order_Date" with caption "Order
        ' Date". An empty header cell in column 4 gives the field "Column4" with no caption.
        If _importFileModel.IsGenerateModel Then
            Using xlPackage As New ExcelPackage(New FileInfo(_importFileModel.FileName))
                Dim worksheet = If(_importFileModel.SheetName IsNot Nothing,
                                       xlPackage.Workbook.Worksheets.Item(_importFileModel.SheetName),
                                       xlPackage.Workbook.Worksheets.Item(1))
                For i = 1 To worksheet.Dimension.Columns
                    Dim columnName = worksheet.Cells(_importFileModel.HeaderRowNo.Value, i).Value?.ToString()
                    _importFileModel.AddColumn(ConformSQLFieldName(If(columnName, $"Column{i}")), columnName, GetType(String))

                Next

                ' Import skips these three columns by name when reading cells, and the column
                ' count check relies on exactly three of them.
                _importFileModel.AddColumn("RowNo", Nothing, GetType(Integer))
                _importFileModel.AddColumn("IsValid", Nothing, GetType(Boolean))
                _importFileModel.AddColumn("ErrorMessage", Nothing, GetType(String))

            End Using
        End If

    End Sub

#End Region

#Region " Import File"

    Public Overrides Function Import(Optional saveRow As SaveRowDelegate = Nothing) As FileImportResult

        Dim importfileInfo = New FileInfo(_importFileModel.FileName)
        ' Each call starts a new table, so a second Import replaces the rows of the first.
        _importData = New DataTable
        ' Gathers the current row's error text. The catch block also uses it, so it must be
        ' declared outside the Try.
        Dim cell = ""

        Try

            ' The table's columns mirror the column list, including the bookkeeping columns.
            For Each column In _importFileModel.ColumnList
                _importData.Columns.Add(column.FieldName, column.Type)
            Next
            ' Becomes 1 when the header is found one row below HeaderRowNo, and shifts the first
            ' data row down by the same amount.
            Dim rowOffset = 0

            Using xlPackage As New ExcelPackage(importfileInfo)

                Dim worksheet = If(_importFileModel.SheetName IsNot Nothing,
                                   xlPackage.Workbook.Worksheets.Item(_importFileModel.SheetName),
                                   xlPackage.Workbook.Worksheets.Item(1))

                'Check spreadsheet header.
                If Not _importFileModel.IsGenerateModel Then
                    ' A generated model skips these checks, because its columns were taken from
                    ' this same sheet.
                    If _importFileModel.HeaderRowNo.HasValue Then

                        Dim colIndex As Integer = 1
                        Dim headerRowIndex = _importFileModel.HeaderRowNo.Value
                        Dim validHeader = False

                        ' Two passes: on the first mismatch the header row moves down one and the
                        ' check restarts, and a mismatch on the second pass returns an error. For
                        ' example, with HeaderRowNo 1 and StartRowNo 2, captions found on row 2
                        ' make data reading start at row 3.
                        For rowNo As Integer = 1 To 2
                            rowOffset = rowNo - 1
                            colIndex = 1
                            '++ Check all headers.
                            For colNo As Integer = 0 To _importFileModel.ColumnList.Count - 1
                                Dim column = _importFileModel.ColumnList(colNo)
                                If column.FieldName <> "RowNo" AndAlso column.FieldName <> "ErrorMessage" AndAlso column.FieldName <> "IsValid" Then
                                    ' Columns with no caption are not compared but still use up a
                                    ' worksheet column. Line feeds in the cell are turned into
                                    ' CRLF before comparing, so multi-line captions must be
                                    ' written with CRLF.
                                    If Not String.IsNullOrEmpty(column.Caption) AndAlso
                                               (worksheet.Cells(headerRowIndex, colIndex).Value Is Nothing OrElse
                                                            worksheet.Cells(headerRowIndex, colIndex).Value.ToString().Replace(vbLf, vbCrLf) <> column.Caption) Then
                                        If rowNo < 2 Then ' Need to check previous row header (reduce length in versioning).
                                            headerRowIndex += 1
                                            Exit For
                                        End If

                                        Return New FileImportResult(False,
                                                                    $"This file ({_importFileModel.FileName}) is in an invalid format.{vbCrLf & vbCrLf}" &
                                                                    $"Column '{worksheet.Cells(headerRowIndex, colIndex).Address}' should be '{column.Caption.Replace(vbCrLf, "")}'")
                                    End If
                                    colIndex += 1
                                End If

                                ' Reached only if the loop ran to the last column without leaving,
                                ' so it marks the whole header as matched.
                                If colNo = _importFileModel.ColumnList.Count - 1 Then
                                    validHeader = True
                                End If

                            Next

                            If validHeader Then
                                Exit For
                            End If

                        Next
                    Else
                        ' With no header row, the sheet's used column count must equal the column
                        ' list minus the three bookkeeping columns. For example, eight list
                        ' entries need exactly five sheet columns.
                        If _importFileModel.ColumnList.Count - 3 <> worksheet.Dimension.Columns Then
                            Return New FileImportResult(False,
                                                        $"This file does not have the expected ({_importFileModel.ColumnList.Count - 3}) number of column on the first row ({worksheet.Dimension.Columns})")
                        End If

                    End If
                End If

                ' rowIndex is the actual worksheet row number. Error messages and the RowNo column
                ' use it.
                Dim rowIndex As Integer = _importFileModel.StartRowNo + rowOffset
                Dim isLastRow = False
                While Not isLastRow

                    cell = ""
                    Dim hasError = False
                    Dim rowImport As DataRow = _importData.NewRow

                    rowImport("RowNo") = rowIndex
                    ' The row counts as blank until a cell with non-whitespace text is found. A
                    ' blank row ends the loop, so rows after a gap are never read.
                    isLastRow = True
                    Dim colIndex As Integer = 1
                    ' colIndex moves only for data columns, so data columns map to worksheet
                    ' columns from left to right in list order, wherever the bookkeeping entries
                    ' sit.
                    For colNo As Integer = 0 To _importFileModel.ColumnList.Count - 1
                        Dim cellVal As String = Nothing
                        If Not String.IsNullOrWhiteSpace(worksheet.Cells(rowIndex, colIndex).Value?.ToString) Then
                            cellVal = worksheet.Cells(rowIndex, colIndex).Value.ToString
                            isLastRow = False
                        End If

                        Dim column = _importFileModel.ColumnList(colNo)
                        If column.FieldName <> "RowNo" AndAlso column.FieldName <> "ErrorMessage" AndAlso column.FieldName <> "IsValid" Then
                            ' A required but empty cell adds a message and leaves the field as
                            ' DBNull. Each message starts with "* " and messages are separated by
                            ' CRLF.
                            If String.IsNullOrEmpty(cellVal) AndAlso column.IsRequired Then
                                If cell <> "" Then
                                    cell &= vbCrLf
                                End If
                                cell &= $"* {column.CompositeCaption} must have a value"
                                hasError = True
                            ElseIf Not String.IsNullOrEmpty(cellVal) Then
                                Select Case column.Type
                                    Case GetType(Decimal)
                                        ' Only a decimal point and a leading sign are allowed, so
                                        ' text such as "1,200" is reported as an invalid decimal.
                                        If GeneralHelpers.IsNumeric(cellVal, System.Globalization.NumberStyles.AllowDecimalPoint Or System.Globalization.NumberStyles.AllowLeadingSign) Then
                                            rowImport(column.FieldName) = CType(cellVal, Decimal)
                                        ElseIf Not String.IsNullOrEmpty(cellVal) Then
                                            If cell <> "" Then
                                                cell &= vbCrLf
                                            End If
                                            cell &= $"* {column.CompositeCaption} '{cellVal}' is not a recognised decimal format"
                                            hasError = True
                                        End If
                                    Case GetType(Integer)

                                        ' The value must pass the integer check and have no
                                        ' fractional part before it is converted.
                                        If GeneralHelpers.IsNumeric(cellVal, System.Globalization.NumberStyles.Integer) AndAlso
                                            (CType(cellVal, Decimal) Mod 1 = 0) Then
                                            rowImport(column.FieldName) = CType(cellVal, Integer)
                                        ElseIf Not String.IsNullOrEmpty(cellVal) Then
                                            If cell <> "" Then
                                                cell &= vbCrLf
                                            End If
                                            cell &= $"* {column.CompositeCaption} '{cellVal}' is not a recognised integer format"
                                            hasError = True
                                        End If

                                    ' Text that passes IsDate is converted directly. Otherwise a
                                    ' number is read as an OLE Automation date serial, which is
                                    ' how Excel stores dates.
                                    Case GetType(Date)
                                        If GeneralHelpers.IsDate(cellVal) Then
                                            rowImport(column.FieldName) = CDate(cellVal)
                                        Else
                                            Dim testVal As Double = 0
                                            If Double.TryParse(cellVal, testVal) Then
                                                rowImport(column.FieldName) = Date.FromOADate(CDbl(cellVal))
                                            ElseIf Not String.IsNullOrEmpty(cellVal) Then
                                                If cell <> "" Then
                                                    cell &= vbCrLf
                                                End If
                                                cell &= $"* {column.CompositeCaption} '{cellVal}' is not a recognised date format"
                                                hasError = True
                                            End If
                                        End If

                                    Case GetType(String)
                                        ' The length check runs on the raw text. Non-breaking
                                        ' spaces (U+00A0) are then replaced with plain spaces.
                                        If column.Length Is Nothing OrElse cellVal.Length <= column.Length.Value Then
                                            cellVal = cellVal.Replace(ChrW(160), " ")
                                            rowImport(column.FieldName) = cellVal
                                        Else
                                            If cell <> "" Then
                                                cell &= vbCrLf
                                            End If
                                            cell &= $"* {column.CompositeCaption} '{cellVal}' exceeds the maximum length of {column.Length} characters"
                                            hasError = True
                                        End If

                                End Select


                            End If
                            colIndex += 1
                        End If

                    Next
                    ' Rows with errors are kept: they are added with IsValid False and their
                    ' messages, and are passed to saveRow like any other row.
                    rowImport("ErrorMessage") = If(hasError, cell, Nothing)
                    rowImport("IsValid") = Not hasError
                    ' The blank row that ends the loop is never added or saved.
                    If Not isLastRow Then
                        _importData.Rows.Add(rowImport)


                        If saveRow IsNot Nothing Then
                            ' recordNo counts from 1 at StartRowNo, so with StartRowNo 2 the
                            ' worksheet row 5 is record 4.
                            Dim savedResult = saveRow.Invoke(1 + rowIndex - _importFileModel.StartRowNo, rowImport)
                            ' The first failed save stops the import. The message gives the
                            ' worksheet row number.
                            If Not savedResult.IsSuccess Then
                                Return New FileImportResult(savedResult.IsSuccess, $"{"An error occurred while"} importing Row {rowIndex}: {savedResult.ErrorMessage}")
                            End If

                        End If
                    End If

                    rowIndex += 1
                End While

            End Using

        Catch ex As Exception
            ' Adds the current row's collected messages, if any, before the exception text.
            Return New FileImportResult(False,
                                        $"{"An error occurred while"} importing {_importFileModel.FileName}: {If(Not String.IsNullOrEmpty(cell), $"Cell {cell}", "")}{vbCrLf}{ex.Message}")
        End Try

        Return New FileImportResult(True)

    End Function

#End Region

End Class
End Namespace
