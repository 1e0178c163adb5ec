' Produces an A4 landscape grid report of clients, filtered by client type, search text, role
' flags, confirmed-contract status and active status. The constructor fetches the filtered client
' list straight away and throws if the fetch reports failure, so any instance that exists holds a
' successful result. GenerateReport wraps that data in a new report and then calls
' Client_ListGrid. Client_ListGrid reads _report.PageType, so it only works after GenerateReport
' has assigned _report.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Sections

Namespace Global.GALROREN.Common.Reports.OwnerInstaller.Excel
	Public Class Report
		Implements Interfaces.IReport

		''' <summary>
		''' Replaced on every GenerateReport call, so calling it twice gives a fresh report built
		''' from the same fetched data.
		''' </summary>
		Private _report As Rendering.RalnoRoReport
		''' <summary>
		''' The filter fields below are read only by the constructor's fetch; they are kept as
		''' read-only state.
		''' </summary>
		Private ReadOnly _clientTypeID As Integer?
		Private ReadOnly _dBSearchText As String
		Private ReadOnly _isOwner As Boolean
		Private ReadOnly _isInstaller As Boolean
		Private ReadOnly _isManufacturer As Boolean
		Private ReadOnly _isOther As Boolean
		Private ReadOnly _hasActiveConfirmedServiceContract As Boolean
		Private ReadOnly _isActive As Boolean

		Private ReadOnly _client_ListCacheItem As CacheItem

		Public Sub New(ClientTypeID As Integer?, DBSearchText As String, IsOwner As Boolean, IsInstaller As Boolean, IsManufacturer As Boolean, IsOther As Boolean, HasActiveConfirmedServiceContract As Boolean, IsActive As Boolean)
			_clientTypeID = ClientTypeID
			_dBSearchText = DBSearchText
			_isOwner = IsOwner
			_isInstaller = IsInstaller
			_isManufacturer = IsManufacturer
			_isOther = IsOther
			_hasActiveConfirmedServiceContract = HasActiveConfirmedServiceContract
			_isActive = IsActive

			' Arguments are positional and follow Get's parameter order, which differs from this
			' constructor's order (active comes second, installer before owner), so any reordering
			' must match Get.
			_client_ListCacheItem = Helpers.APSV.DataLayer.Client_List.[Get](_clientTypeID, _isActive, _dBSearchText, _isInstaller, _isOwner, _hasActiveConfirmedServiceContract, _isManufacturer, _isOther)
			' Failing here stops construction, so GenerateReport never sees an unsuccessful cache
			' item.
			If Not _client_ListCacheItem.Success Then Throw New Structures.CacheItemException(_client_ListCacheItem, False, False)

		End Sub

		Public ReadOnly Property DocumentFileName As String = "Owners & Installers Report" Implements Interfaces.IReport.DocumentFileName

		Public Function GenerateReport() As Rendering.RalnoRoReport Implements Interfaces.IReport.GenerateReport
			_report = New Rendering.RalnoRoReport(PageTypes.A4_Landscape, _client_ListCacheItem.Data)

			Client_ListGrid()

			Return _report
		End Function

		Private Sub Client_ListGrid()
			'Grid
			Dim grid As New GridSection(_report.PageType, _client_ListCacheItem.Data, AbstractBorderType.HorizontalLines, False, 8)

			' Columns appear left to right in the order they are added. The text columns here omit
			' the trailing arguments and take AddColumn's defaults for them.
			grid.AddColumn(DAL.Silos.Client_List.Fields.CLIENTNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Client Name")
			' vbCrLf splits the header over two lines to keep the column narrow.
			grid.AddColumn(DAL.Silos.Client_List.Fields.CLIENTREF, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Client" & vbCrLf & "Ref")
			grid.AddColumn(DAL.Silos.Client_List.Fields.KEYCONTACTNAME, ColumnType.TextColumn, ColumnSummaryType.None, AlignmentH.MiddleLeft, "Key Contact")
			grid.AddColumn(DAL.Silos.Client_List.Fields.HASACTIVECONFIRMEDSERVICECONTRACT, ColumnType.CheckboxColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Has Confirmed" & vbCrLf & "Service Contract?", "", Nothing, 90)
			grid.AddColumn(DAL.Silos.Client_List.Fields.ISOWNER, ColumnType.CheckboxColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Owner?", "", Nothing, 90)
			grid.AddColumn(DAL.Silos.Client_List.Fields.ISINSTALLER, ColumnType.CheckboxColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Installer?", "", Nothing, 90)
			grid.AddColumn(DAL.Silos.Client_List.Fields.ISMANUFACTURER, ColumnType.CheckboxColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Manufacturer?", "", Nothing, 90)
			grid.AddColumn(DAL.Silos.Client_List.Fields.ISOTHER, ColumnType.CheckboxColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Other?", "", Nothing, 90)
			' Active gets 60 in the trailing numeric argument, where the other checkbox columns
			' pass 90.
			grid.AddColumn(DAL.Silos.Client_List.Fields.ISACTIVE, ColumnType.CheckboxColumn, ColumnSummaryType.None, AlignmentH.MiddleCenter, "Active?", "", Nothing, 60)

			' The grid is the only section this report adds.
			_report.AddSection(grid, Constants.SpacerType.Full)

		End Sub

	End Class


End Namespace
