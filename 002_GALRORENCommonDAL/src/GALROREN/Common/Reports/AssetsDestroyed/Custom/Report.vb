' Builds the Assets Destroyed certificate report for one destruction certificate. The constructor
' loads the certificate row, its asset list and the config row up front. It throws
' CacheItemException on any failed read, or when the certificate or config does not come back as
' exactly one row. GenerateReport then creates a fresh A4 portrait report bound to the certificate
' data. It adds the header and footer, the details list and the asset grid, in that order. The
' private section methods write into _report and depend on GenerateReport having created it first.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Constants

Imports System.Drawing

Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers

Namespace Global.GALROREN.Common.Reports.AssetsDestroyed.Custom
    Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport

        Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport

        Private ReadOnly _reportTitle As String
        Private ReadOnly _destructionCertificateID As Integer
        Private ReadOnly _destructionCertificateCacheItem As CacheItem
        Private ReadOnly _destructionCertificate_AssetListCacheItem As CacheItem
        Private ReadOnly _configCacheItem As CacheItem
        Private ReadOnly _isUnsigned As Boolean
        Private ReadOnly _isWEEE As Boolean
        Private _DocumentFileName As String
        Public ReadOnly Property DocumentFileName As String Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName
            Get
                Return _DocumentFileName
            End Get
        End Property

        Public Sub New(destructionCertificateID As Integer)
            _destructionCertificateID = destructionCertificateID

            _destructionCertificateCacheItem = APSV.DataLayer.DestructionCertificate.Get(_destructionCertificateID)
            If Not _destructionCertificateCacheItem.Success Then Throw New Structures.CacheItemException(_destructionCertificateCacheItem)
            If Not _destructionCertificateCacheItem.IsSingleRow Then Throw New Structures.CacheItemException(_destructionCertificateCacheItem, isSingleRowDataError:=True)

            ' The asset list is checked only for success, so an empty list is accepted and yields
            ' an empty grid.
            _destructionCertificate_AssetListCacheItem = APSV.DataLayer.DestructionCertificate_AssetList.Get(_destructionCertificateID)
            If Not _destructionCertificate_AssetListCacheItem.Success Then Throw New Structures.CacheItemException(_destructionCertificate_AssetListCacheItem)

            _configCacheItem = APSV.DataLayer.Config.Get()
            If Not _configCacheItem.Success Then Throw New Structures.CacheItemException(_configCacheItem)
            If Not _configCacheItem.IsSingleRow Then Throw New Structures.CacheItemException(_configCacheItem, isSingleRowDataError:=True)

            ' Both flags come from the single certificate row: _isUnsigned adds the DRAFT banner
            ' and _isWEEE changes the permit label.
            _isUnsigned = _destructionCertificateCacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DestructionCertificate.Fields.ISUNSIGNED)
            _isWEEE = _destructionCertificateCacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DestructionCertificate.Fields.ISWEEE)

            _reportTitle = "Assets Destroyed"
            ' For example, a prefix of "DC123" gives the file name "DC123 - Assets Destroyed".
            _DocumentFileName = $"{_destructionCertificateCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.DestructionCertificate.Fields.CERTIFICATEFILENAMEPREFIX)} - {_reportTitle}"
        End Sub

        Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport

            ' Every call replaces _report with a new report, so sections never pile up across
            ' calls.
            _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Portrait, _destructionCertificateCacheItem.Data)

            HeaderFooterSection()
            DetailsSection()
            AssetsDestroyedGrid()

            Return _report

        End Function

        Private Sub HeaderFooterSection()
            _report.AddHeaderSection(CustomCommon.DestructionCertificateHeader(_reportTitle))
            _report.AddFooterSection(Common.GenericFooter())
        End Sub

        Private Sub DetailsSection()

            Dim listSection As New RalnoRo.Reporting.Sections.ListSection(_report.PageType, _destructionCertificateCacheItem.Data, captionBorderType:=BorderType.All, borderType:=BorderType.All)

            ' The banner is added before the list section, so DRAFT appears above the certificate
            ' details.
            If _isUnsigned = True Then
                _report.AddTextSection("DRAFT", alignment:=AlignmentH.MiddleCenter, borders:=AbstractBorderType.None, fontSize:=36, fontColour:=Color.Red)
            End If

            With listSection.NewColumn(150)
                .AddItem("Certificate Number:", DAL.Silos.DestructionCertificate.Fields.CERTIFICATENOTEXT)
                ' For a WEEE certificate the label reads "WEEE Permit Number:", otherwise "Permit
                ' Number:".
                .AddItem($"{If(_isWEEE = True, "WEEE ", "")}Permit Number:", DAL.Silos.DestructionCertificate.Fields.PERMITNO)
                ' The date is shown as day/month/year, for example 05/03/2024.
                .AddItem("Secure Destruction Date:", DAL.Silos.DestructionCertificate.Fields.DESTROYEDDATE, format:="{0:dd/MM/yyyy}")
                .AddItem("Asset Type:", DAL.Silos.DestructionCertificate.Fields.ASSETTYPENAME)
            End With

            _report.AddSection(listSection, spacerType:=SpacerType.Full)

        End Sub

        Private Sub AssetsDestroyedGrid()

            ' The grid is bound to the asset list in a smaller font, and its aggregate row is
            ' labelled "Total" on the left.
            Dim gridSection As New RalnoRo.Reporting.Sections.GridSection(_report.PageType, _destructionCertificate_AssetListCacheItem.Data, AbstractBorderType.Outer, fontSize:=8, aggregateLeftHandSideText:="Total")

            gridSection.AddColumn(DestructionCertificate_AssetList.Fields.ASSETSERIALNO, width:=150, caption:="Asset Serial Number")
            gridSection.AddColumn(DestructionCertificate_AssetList.Fields.COMPOSITEDELIVERYDATE,
                                width:=150,
                                caption:="Delivery Date",
                                format:="{0:dd/MM/yyyy}")
            ' Quantities are right-aligned so the digits line up in the column.
            gridSection.AddColumn(DestructionCertificate_AssetList.Fields.DESTROYEDQTY, caption:="Asset Quantity", alignment:=AlignmentH.MiddleRight)

            _report.AddSection(gridSection, spacerType:=SpacerType.Full)

        End Sub

    End Class
End Namespace
