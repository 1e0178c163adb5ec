' Builds a landscape shipping-label report for one stock location. The constructor fetches the
' location's label row through the StockLocation_Label data call and stops with CacheItemException
' on a failed or non-single-row result. It keeps the location name, type name and client name, and
' sets the title and file name from the type name. GenerateReport can only run after construction;
' it starts a fresh report each time and fills it through DetailsSection, which stacks the client
' name, a spacer, a barcode of the location name and the name as readable text.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

#Region " StockLocationLabel "

Namespace Global.GALROREN.Common.Reports.StockLocationLabel

#Region " Custom "

    Namespace Custom
Public Class Report
    Implements RalnoRo.Reporting.Interfaces.IReport

#Region " private declarations "

    ''' <summary>
    ''' Created anew by each GenerateReport call and then filled by DetailsSection, so
    ''' DetailsSection must not run before it is set.
    ''' </summary>
    Private _report As RalnoRoReport
    Private ReadOnly _reportTitle As String
    Private ReadOnly _stockLocationName As String
    Private ReadOnly _stockLocationTypeName As String
    Private ReadOnly _compositeConsignmentClientName As String

#End Region

#Region " IReport Methods "

    ''' <summary>
    ''' Set once in the constructor to the report title; a type name of "Bin" gives "Bin Label".
    ''' </summary>
    Public ReadOnly Property DocumentFileName As String Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

    Public Sub New(stockLocationID As Integer?, Optional WebUID As Integer? = Nothing)

        ' Load the data
        Dim cache As DAL.Framework.CacheItem = APSV.DataLayer.StockLocation_Label.Get(stockLocationID, WebUID)
        ' These two checks guard the Rows(0) reads below: a failed fetch, or a result that is not
        ' a single row, throws before any field is read.
        If Not cache.Success Then Throw New CacheItemException(cache, False, False)
        If Not cache.IsSingleRow Then Throw New CacheItemException(cache, True, False)

        ' Get the report data
        _stockLocationName = cache.Data.Rows(0).Field(Of String)(DAL.Silos.StockLocation_Label.Fields.STOCKLOCATIONNAME)
        _stockLocationTypeName = cache.Data.Rows(0).Field(Of String)(DAL.Silos.StockLocation_Label.Fields.STOCKLOCATIONTYPENAME)
        _compositeConsignmentClientName = cache.Data.Rows(0).Field(Of String)(DAL.Silos.StockLocation_Label.Fields.COMPOSITECONSIGNMENTCLIENTNAME)

        ' Get the report title
        _reportTitle = $"{_stockLocationTypeName} Label"

        ' Set default file name
        DocumentFileName = _reportTitle

    End Sub

    ''' <summary>
    ''' Each call builds a new report object, so calling it twice does not add the sections twice to
    ''' one report.
    ''' </summary>
    Public Function GenerateReport() As RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport

        ' Initialise the RalnoRo Report
        _report = New RalnoRoReport(PageTypes.ShippingLabel_Landscape)

        ' Main details
        DetailsSection()

        ' Return
        Return _report

    End Function

#End Region

#Region " private methods "

    Private Sub DetailsSection()

        _report.AddTextSection(
                _compositeConsignmentClientName,
                Alignment:=AlignmentH.MiddleCenter)

        _report.AddVerticalSpacerSection(1, 20, False)

        ' The barcode encodes the location name as Code 128 B, and the same name is printed as
        ' text beneath it, so the label reads the same by eye and by scanner.
        _report.AddImage(
            New Drawing.Bitmap(New NetBarcode.Barcode(_stockLocationName, NetBarcode.Type.Code128B, False).GetImage),
            Nothing,
            AlignmentH.MiddleCenter,
            1,
            450,
            200)

        _report.AddTextSection(
                _stockLocationName,
                Alignment:=AlignmentH.MiddleCenter)

    End Sub

#End Region

End Class
End Namespace

#End Region

End Namespace

#End Region
