' Builds a portrait shipping label for one pick list. The constructor loads the pick list by ID
' and throws unless the load succeeds and IsSingleRow is true. It then reads the list reference
' and sets a fixed title, which also becomes the file name. GenerateReport lays out the reference
' as a heading, a bordered list of outbound and inbound locations, a Code128 barcode of the same
' reference, and a closing spacer.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos.PickList
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports NetBarcode

Namespace Global.GALROREN.Common.Reports.PickListLabel.Custom

    Public Class Report
        Implements IReport

        Private _report As RalnoRoReport
        Private ReadOnly _reportTitle As String
        Private ReadOnly _pickListCacheItem As Framework.CacheItem
        Private ReadOnly _pickListRef As String

        Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName

        Public Sub New(ByVal pickListID As Integer?)

            _pickListCacheItem = APSV.DataLayer.PickList.Get(pickListID)

            If _pickListCacheItem.Success = False Then
                Throw New CacheItemException(_pickListCacheItem)
            End If

            If _pickListCacheItem.IsSingleRow = False Then
                Throw New CacheItemException(_pickListCacheItem, True)
            End If

            ' Rows(0) is read only after both checks above have passed.
            _pickListRef = _pickListCacheItem.Data.Rows(0).Field(Of String)(Fields.PICKLISTREF)

            _reportTitle = "Transfer List Label"

            ' A ReadOnly auto-property can be assigned only inside the constructor.
            DocumentFileName = _reportTitle

        End Sub

        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport

            _report = New RalnoRoReport(PageTypes.ShippingLabel_Portrait)

            DetailsSection()

            Return _report

        End Function

        Private Sub DetailsSection()

            ' The reference is shown as readable text above the barcode below, which encodes the
            ' same value.
            _report.AddTextSection(_pickListRef, , AlignmentH.MiddleCenter, AbstractBorderType.Outer, , , 30)

            ' Reads the location fields from the same single-row table loaded in the constructor.
            Dim listSection As New ListSection(_report.PageType, _pickListCacheItem.Data, Nothing, 20, , ,12, BorderType.All, BorderType.All)
            With listSection

                ' This single column holds all four label/field pairs.
                Dim col1 As ListSectionColumn = .NewColumn(200, , 20, 30)
                col1.AddItem("Outbound Location:", Fields.FROMLOCATIONNAME)
                col1.AddItem("Outbound Stock Location:", Fields.FROMSTOCKLOCATIONNAME)
                col1.AddItem("Inbound Location:", Fields.TOLOCATIONNAME)
                col1.AddItem("Inbound Stock Location:", Fields.TOSTOCKLOCATIONNAME)

            End With

            _report.AddSection(listSection, SpacerType.Full)

            ' The barcode encodes _pickListRef in Code128B at 350 by 200, and its image is wrapped
            ' in a Bitmap before being added centred.
            _report.AddImage(New System.Drawing.Bitmap(New Barcode(_pickListRef, NetBarcode.Type.Code128B, False, 350, 200).GetImage), , RalnoRo.Reporting.Constants.AlignmentH.MiddleCenter, , , , , True)

            ' Adds vertical space after the barcode at the end of the label.
            _report.AddVerticalSpacerSection(1, 50)

        End Sub

    End Class


End Namespace
