' Turns a DataTable and a list of column definitions into CSV text, writes it to a UTF-8 file and
' can then open that file. ExportCSVFile runs the steps in a fixed order: VerifyModel, then
' CreateCSVFile (header, then rows, into the shared _csvBuilder), then WriteCSVFileToDisk, then
' optionally OpenFile. AndAlso stops the chain at the first step that returns False. Each failing
' step leaves its exception or validation text in _errorMessage, which callers read through
' ErrorMessage after a False result.
Imports GALROREN.Common.DAL
Imports System.IO
Imports GALROREN.Common.Helpers.CSVExportHelper.Constant
Imports GALROREN.Common.Helpers.CSVExportHelper.Model
Imports System.Text

Namespace Global.GALROREN.Common.Helpers.CSVExportHelper
Public Class CSVExportHelper
    Private ReadOnly _model As CSVExportModel
    ''' <summary>
    ''' Shared by CreateHeader and CreateRows, then read by WriteCSVFileToDisk; CreateCSVFile clears
    ''' it so a second export on the same instance starts from empty text.
    ''' </summary>
    Private ReadOnly _csvBuilder As New StringBuilder
    ''' <summary>
    ''' Set only by a failing step, so read it after ExportCSVFile returns False.
    ''' </summary>
    Private _errorMessage As String

    Public ReadOnly Property ErrorMessage As String
        Get
            Return _errorMessage
        End Get
    End Property

    Public ReadOnly Property FileFullName As String
        Get
            ' Writing and opening both use this path, so they always refer to the same file.
            Return Path.Combine(_model.OutputFolderPath, _model.OutputFilename)
        End Get
    End Property

    Public Sub New(model As CSVExportModel)
        _model = model
    End Sub

    '-----------------------------------------------------------------------------------------------------'
    '   Provide an instance of the CSVExportModel class, calling this method will output an instance of the
    '   exported CSV
    '-----------------------------------------------------------------------------------------------------'
    Public Function ExportCSVFile(Optional openFileInExcel As Boolean = False) As Boolean
        ' The callback runs only when it has been set; the matching hide call below runs whether
        ' or not the export succeeded.
        APSV.ShowProcessHourGlass?.Invoke()

        Dim created As Boolean = False

        If VerifyModel() AndAlso CreateCSVFile() AndAlso
           WriteCSVFileToDisk() Then
            ' When opening is requested, the result also depends on the open step, so a False here
            ' can still mean the file was written.
            If openFileInExcel Then
                created = OpenFile()
            Else
                created = True
            End If
        End If

        APSV.HideProcessHourGlass?.Invoke()

        Return created
    End Function

    ''' <summary>
    ''' Checks run in order and only the first problem found is reported; OutputFolderPath is not
    ''' checked because the model defaults it to the temp folder.
    ''' </summary>
    Private Function VerifyModel() As Boolean
        Dim verify As Boolean = False

        If _model.DataSource Is Nothing Then
            _errorMessage = "No datasource specified"
        ElseIf _model.OutputFilename Is Nothing Then
            _errorMessage = "No output filename specified"
        ElseIf _model.Columns.Count <= 0 Then
            _errorMessage = "No column names specified"
        Else
            verify = True
        End If

        Return verify
    End Function

    Private Function CreateCSVFile() As Boolean
        Dim create As Boolean = False

        _csvBuilder.Clear()

        If CreateHeader() AndAlso
           CreateRows(_model.DataSource) Then
            create = True
        End If

        Return create
    End Function

    Private Function CreateHeader() As Boolean
        Dim result As Boolean = True

        Try
            ' Fill columns line with names of columns
            For Each column In _model.Columns
                ' Uses Caption when it is not Nothing, otherwise FieldName; an empty Caption is
                ' kept as an empty header.
                Dim headerText As String = If((column.Caption), column.FieldName)
                If Not _model.IsExcludeQualifiers Then headerText = $"{ControlChars.Quote}{headerText}{ControlChars.Quote}"
                ' The last column ends the line with CRLF and every other column adds a comma.
                headerText &=
                    If(_model.Columns.Last().Equals(column), vbCrLf, ",")
                _csvBuilder.Append(headerText)
            Next

        Catch ex As Exception
            result = False
            _errorMessage = ex.Message
        End Try

        Return result
    End Function

    Private Function CreateRows(data As DataTable) As Boolean
        Dim result As Boolean = True

        Try
            For Each row As DataRow In data.Rows
                For Each column In _model.Columns
                    Dim content As String

                    ' The first true case wins: a null value becomes an empty field before either
                    ' format branch tries to convert it.
                    Select Case True
                        Case row.IsNull(column.FieldName) : content = ""
                        Case Not column.IsBoolean
                            'Must be a db field, so handle nulls
                            Select Case column.Format
                                Case Constants.Format.Date
                                    ' The day and month come first whatever the culture; ddd and
                                    ' MMM produce day and month names in the current culture.
                                    content = CDate(row(column.FieldName)).ToString("dd/MM/yyyy")
                                Case Constants.Format.DateWithDayAndMonth
                                    content = CDate(row(column.FieldName)).ToString("ddd dd MMM yyyy")
                                Case Constants.Format.DateTime
                                    content = CDate(row(column.FieldName)).ToString("dd/MM/yyyy HH:mm")
                                Case Constants.Format.DateTimeWithDayAndMonth
                                    content = CDate(row(column.FieldName)).ToString("ddd dd MMM yyyy HH:mm")
                                Case Constants.Format.Decimal2DP
                                    ' Math.Round on a Decimal rounds halves to even, so 2.345
                                    ' becomes 2.34 and 2.355 becomes 2.36.
                                    content = Math.Round(CDec(row(column.FieldName)), 2).ToString
                                Case Constants.Format.Decimal3DP
                                    content = Math.Round(CDec(row(column.FieldName)), 3).ToString
                                Case Constants.Format.Integer
                                    content = row(column.FieldName).ToString
                                Case Constants.Format.Money2DP
                                    content = $"£{Math.Round(CDec(row(column.FieldName)), 2)}"
                                Case Constants.Format.Percentage0DP
                                    ' The fraction is scaled to a percentage before rounding:
                                    ' 0.125 becomes 12.5, then rounds half to even to 12, giving
                                    ' "12%".
                                    content = $"{Math.Round(CDec(row(column.FieldName)) * 100D, 0)}%"
                                Case Constants.Format.Percentage1DP
                                    content = $"{Math.Round(CDec(row(column.FieldName)) * 100D, 1)}%"
                                Case Constants.Format.Percentage2DP
                                    content = $"{Math.Round(CDec(row(column.FieldName)) * 100D, 2)}%"
                                Case Else
                                    content = row(column.FieldName).ToString
                                    ' CRLF is replaced first so that the pair yields one
                                    ' replacement rather than two; the replacement is a space,
                                    ' with a comma-like character before it when
                                    ' NewLineReplacement is Comma.
                                    content = content.Replace(vbCrLf, column.NewLineReplacementChar)
                                    content = content.Replace(vbCr, column.NewLineReplacementChar).Replace(vbLf, column.NewLineReplacementChar)
                                    ' Real commas are swapped for a lookalike character, so a
                                    ' value cannot split into extra fields even when qualifiers
                                    ' are excluded.
                                    content = content.Replace(",", "٬")
                                    ' Inner quotes are doubled inside the qualifiers, so a"b is
                                    ' written as "a""b".
                                    If Not _model.IsExcludeQualifiers Then content = """" & content.Replace("""", """""") & """"
                                    ' The leading = makes Excel evaluate a quoted string formula,
                                    ' keeping text such as 007 intact: "007" becomes ="007".
                                    ' Quotes are added first when qualifiers are excluded, so the
                                    ' formula is still valid.
                                    If _model.ForceStringInExcel Then
                                        If _model.IsExcludeQualifiers Then content = """" & content.Replace("""", """""") & """"
                                        content = "=" & content
                                    End If
                            End Select
                        Case Else
                            'Handle custom fields (i.e. label and result columns)
                            Select Case column.Format
                                Case Constants.Format.YesNo
                                    ' Nulls were already turned into empty fields by the first
                                    ' case, so only True or False values reach these conversions.
                                    content = If(row.Field(Of Boolean)(column.FieldName), "Yes", "No")
                                Case Constants.Format.YesNull
                                    content = If(row.Field(Of Boolean)(column.FieldName), "Yes", "")
                                Case Constants.Format.PassNull
                                    content = If(row.Field(Of Boolean)(column.FieldName), "Pass", "")
                                Case Constants.Format.FailNull
                                    content = If(row.Field(Of Boolean)(column.FieldName), "Fail", "")
                                Case Else
                                    content = If(row.Field(Of Boolean)(column.FieldName), "True", "False")
                            End Select
                    End Select

                    content &=
                        If(_model.Columns.Last().Equals(column), vbCrLf, ",")
                    _csvBuilder.Append(content)
                Next
            Next

        Catch ex As Exception
            ' Anything appended before the failure stays in the builder, but the False result
            ' stops the write step from running.
            result = False
            _errorMessage = ex.Message
        End Try

        Return result
    End Function

    Private Function WriteCSVFileToDisk() As Boolean
        Dim result As Boolean = True

        Try
            ' False overwrites any existing file; Encoding.UTF8 also writes a byte-order mark at
            ' the start of the file.
            Using file As New StreamWriter(FileFullName, False, Encoding.UTF8)
                ' The built text is passed with vbCrLf to GeneralHelpers.TrimIfLast, and what that
                ' returns is written.
                file.Write(GeneralHelpers.TrimIfLast(_csvBuilder.ToString, vbCrLf))
            End Using
        Catch ex As Exception
            result = False
            _errorMessage = ex.Message
        End Try

        Return result
    End Function

    Private Function OpenFile() As Boolean
        Dim result As Boolean = True

        Try
            ' UseShellExecute is needed to open the file with its associated program, because the
            ' .NET Core default is False. The desktop's opener takes the path (Mono's shell-execute
            ' runs only programs).
            Dim info = New ProcessStartInfo("explorer.exe", Chr(34) & FileFullName & Chr(34)) With {.UseShellExecute = True}
            ' Process.Start can return Nothing when no new process is started; disposing only
            ' releases the handle and leaves the opened program running.
            Process.Start(info)?.Dispose()
        Catch ex As Exception
            result = False
            _errorMessage = ex.Message
        End Try

        Return result
    End Function
End Class
End Namespace
