' Renders a report into bytes in the chosen format as soon as an instance is constructed, and
' keeps those bytes with a file name and the format so they can be sent as an attachment.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Helpers
Imports System.IO


Namespace Global.GALROREN.Common.Helpers

Public Class EmailReportAttachment

    Public Sub New(report As IReport, fileType As FileTypeOption)
        Me.Report = report
        Me.FileType = fileType

        Dim helper As New ReportHelper(report)

        ' Each of the three enum values has its own renderer; a value outside them leaves ByteData
        ' as Nothing, which the check below turns into an exception.
        If fileType = FileTypeOption.DOCX Then
            Me.ByteData = helper.RenderAsDOCX()
        ElseIf fileType = FileTypeOption.XLSX Then
            Me.ByteData = helper.RenderAsXLSX()
        ElseIf fileType = FileTypeOption.PDF Then
            Me.ByteData = helper.RenderAsPDF()
        End If

        ' Throwing here means no instance is ever created without bytes.
        If Me.ByteData Is Nothing Then
            Throw New Exception($"The rendered report is empty")
        End If

        ' Passes the lower-cased format name, such as "pdf" for FileTypeOption.PDF.
        Me.FileName = helper.SafeDocumentName(fileType.ToString.ToLower)

    End Sub

    Public Enum FileTypeOption
        PDF
        XLSX
        DOCX
    End Enum

    Public Property Report As IReport

    Public Property FileName As String

    Public Property FileType As FileTypeOption

    Public Property ByteData As Byte()

    ''' <summary>
    ''' Each read builds a new stream over the same bytes, starting at position zero, so every
    ''' caller gets its own stream to read and dispose.
    ''' </summary>
    Public ReadOnly Property MemoryStream As MemoryStream
        Get
            Return New MemoryStream(ByteData)
        End Get
    End Property

End Class

End Namespace
