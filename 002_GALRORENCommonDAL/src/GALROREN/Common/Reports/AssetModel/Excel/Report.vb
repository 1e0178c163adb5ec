' Builds a landscape A4 grid report listing asset models that match a name, type, smart-meter
' group, hazard group and active flag. The constructor fetches the matching rows straight away and
' throws if the fetch fails. GenerateReport wraps those rows in a new report, then AssetModelGrid
' adds the single grid section, which takes its page type from that report.
Imports GALROREN.Common.DAL
Imports GALROREN.Common
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Structures

Imports Csr = RalnoRo.Reporting

Namespace Global.GALROREN.Common.Reports.AssetModel.Excel
    Public Class Report
        Implements Csr.Interfaces.IReport

        Private _report As Csr.Rendering.RalnoRoReport

        Private ReadOnly _assetModelName As String
        Private ReadOnly _assetTypeID As Integer?
        Private ReadOnly _smartMeterGroupID As Integer?
        Private ReadOnly _hazardGroupID As Integer?
        Private ReadOnly _isActive As Boolean
        ''' <summary>
        ''' Filled once in the constructor. GenerateReport and AssetModelGrid read its Data, so each
        ''' generated report shows the same rows.
        ''' </summary>
        Private ReadOnly _assetModelCacheItem As DAL.Framework.CacheItem

        Public ReadOnly Property DocumentFileName As String = "Asset Models Report" Implements Csr.Interfaces.IReport.DocumentFileName

        ''' <summary>
        ''' IsActive is a plain Boolean, unlike the nullable filters, so a value is always passed
        ''' for it.
        ''' </summary>
        Public Sub New(AssetModelName As String,
                       AssetTypeID As Integer?,
                       SmartMeterGroupID As Integer?,
                       HazardGroupID As Integer?,
                       IsActive As Boolean
               )
            _assetModelName = AssetModelName
            _assetTypeID = AssetTypeID
            _smartMeterGroupID = SmartMeterGroupID
            _hazardGroupID = HazardGroupID
            _isActive = IsActive

            ' Get takes the arguments in a different order from the constructor: type, name,
            ' active, hazard group, then smart-meter group. The two group IDs are both Integer?,
            ' so swapping them would still compile.
            _assetModelCacheItem = DataLayer.AssetModel.Get(_assetTypeID, _assetModelName, _isActive, _hazardGroupID, _smartMeterGroupID)
            ' A failed fetch ends construction here, so GenerateReport never runs on a failed
            ' result.
            If Not _assetModelCacheItem.Success Then Throw New CacheItemException(_assetModelCacheItem)
        End Sub

        Public Function GenerateReport() As Csr.Rendering.RalnoRoReport Implements Csr.Interfaces.IReport.GenerateReport
            _report = New Csr.Rendering.RalnoRoReport(Csr.Constants.PageTypes.A4_Landscape, _assetModelCacheItem.Data)
            ' This runs after _report is assigned, because the grid builder reads
            ' _report.PageType.
            AssetModelGrid()
            Return _report
        End Function

        Private Sub AssetModelGrid()
            ' "Total" is the label on the left of the grid's aggregate row.
            Dim sectionGrid As New Csr.Sections.GridSection(_report.PageType, _assetModelCacheItem.Data, Csr.Constants.AbstractBorderType.HorizontalLines, fontSize:=8, aggregateLeftHandSideText:="Total")
            sectionGrid.AddColumn(Silos.AssetModel.Fields.ASSETTYPENAME, Csr.Constants.ColumnType.TextColumn, caption:="Asset Type", width:=150)
            sectionGrid.AddColumn(Silos.AssetModel.Fields.ASSETMODELNAME, Csr.Constants.ColumnType.TextColumn, caption:="Model", width:=150)
            sectionGrid.AddColumn(Silos.AssetModel.Fields.ASSETMODELTEXT, Csr.Constants.ColumnType.TextColumn, caption:="Auto Check In Text", width:=120)
            sectionGrid.AddColumn(Silos.AssetModel.Fields.HASMODULESERIALNO, Csr.Constants.ColumnType.CheckboxColumn, caption:="Module" & vbCrLf & "Serial No?", width:=90, alignment:=Csr.Constants.AlignmentH.MiddleCenter)
            sectionGrid.AddColumn(Silos.AssetModel.Fields.SMARTMETERGROUPNAME, Csr.Constants.ColumnType.TextColumn, caption:="Smart Meter" & vbCrLf & "Group", width:=150)
            sectionGrid.AddColumn(Silos.AssetModel.Fields.HAZARDGROUPNAME, Csr.Constants.ColumnType.TextColumn, caption:="Hazard Group", width:=150)
            sectionGrid.AddColumn(Silos.AssetModel.Fields.ISACTIVE, Csr.Constants.ColumnType.CheckboxColumn, caption:="Active?", width:=90, alignment:=Csr.Constants.AlignmentH.MiddleCenter)
            ' With "{0:n0}", a count of 1234 prints with group separators and no decimals, for
            ' example "1,234" under an English culture.
            sectionGrid.AddColumn(Silos.AssetModel.Fields.MANUFACTURERMODELCOUNT, Csr.Constants.ColumnType.MaskedColumn, caption:="No of Manufacturers", width:=100, alignment:=Csr.Constants.AlignmentH.MiddleRight, format:="{0:n0}")
            _report.AddSection(sectionGrid)
        End Sub

    End Class
End Namespace
