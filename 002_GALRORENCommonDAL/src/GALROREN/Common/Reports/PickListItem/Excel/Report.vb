' Produces an A4 landscape grid of the items on one pick list, selected by its ID. The caller
' supplies the document file name. The constructor fetches the items and throws if the fetch
' fails. GenerateReport then builds the report over that data and adds a four-column text grid.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Sections

Namespace Global.GALROREN.Common.Reports.PickListItem.Excel
	Public Class Report
		Implements Interfaces.IReport

		Private _report As Rendering.RalnoRoReport
		''' <summary>
		''' Nullable and forwarded to Get as is; the shown code does not reject Nothing.
		''' </summary>
		Private ReadOnly _pickListID As Integer?

		Private ReadOnly _pickListItem_ListCacheItem As CacheItem

		Public Sub New(documentFileName As String, PickListID As Integer?)
			' Writes the backing field of the read-only auto-property, which is the only way to
			' set it after declaration.
			_DocumentFileName = documentFileName


			_pickListID = PickListID

			' The second argument is passed as Nothing, so only the pick list ID narrows the
			' fetch.
			_pickListItem_ListCacheItem = Helpers.APSV.DataLayer.PickListItem_List.Get(_pickListID, Nothing)
			If Not _pickListItem_ListCacheItem.Success Then Throw New Structures.CacheItemException(_pickListItem_ListCacheItem, False, False)

		End Sub

		Public ReadOnly Property DocumentFileName As String Implements Interfaces.IReport.DocumentFileName

		Public Function GenerateReport() As Rendering.RalnoRoReport Implements Interfaces.IReport.GenerateReport
			_report = New Rendering.RalnoRoReport(PageTypes.A4_Landscape, _pickListItem_ListCacheItem.Data)

			PickListItem_ListGrid()

			Return _report
		End Function

		Private Sub PickListItem_ListGrid()
			'Grid
			Dim grid As New GridSection(_report.PageType, _pickListItem_ListCacheItem.Data, AbstractBorderType.HorizontalLines, False, 8)

			' All four columns omit the trailing arguments and take AddColumn's defaults.
			grid.AddColumn(DAL.Silos.PickListItem_List.Fields.ITEMSTOCKLOCATIONNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Transfer Item")
			grid.AddColumn(DAL.Silos.PickListItem_List.Fields.FROMSTOCKLOCATIONNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "From Stock Location")
			grid.AddColumn(DAL.Silos.PickListItem_List.Fields.LASTUPDATEDTEXT, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Last Updated")
			grid.AddColumn(DAL.Silos.PickListItem_List.Fields.PICKLISTITEMSTATUSNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Status")

			_report.AddSection(grid, Constants.SpacerType.Full)

		End Sub
	End Class


End Namespace
