Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI


Namespace SalesOrderLine_OperativeSummary.Details
	''' <summary>
	''' Holds the controls for the operative activity screen: header labels, the filter panel, three
	''' export buttons, two tabs, and the summary and detail grids. Everything is created in the
	''' constructor, and grid column definitions go into shared structures rather than instance
	''' fields.
	''' </summary>
	Public Class Fields
		Implements IFields

		#Region "Controls"
		''' <summary>
		''' Kept from the constructor for the tab strip's key handlers. Nothing else in this class
		''' reads it.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Title label in 14-point white with the fixed caption "Operative Activity". That text
		''' matches the security group string used throughout the constructor, but this label gets
		''' no security group or design permission of its own.
		''' </summary>
		Public Property HeaderPanelTitleLabel As Label
		''' <summary>
		''' Subtitle label, the only header control drawn in yellow. At 12 points it sits between
		''' the 14-point title and the 8.25-point user line, which makes the three header labels
		''' three distinct sizes.
		''' </summary>
		Public Property HeaderPanelSubTitleLabel As Label
		''' <summary>
		''' User line label. Its caption joins the display name and the role with a space, hyphen
		''' and space, so a display name "Operator" with role "Supervisor" reads "Operator -
		''' Supervisor".
		''' </summary>
		Public Property HeaderPanelUserInfoLabel As Label


		''' <summary>
		''' Clear button of the filter panel. The constructor sets only its caption and height: no
		''' Name, permission, security group or click handler is attached in this class.
		''' </summary>
		Public Property FilterPanelClearButton As Button
		''' <summary>
		''' Filter button. Like Clear it has no Name, whereas the three export buttons each carry a
		''' fixed Name. Code that looks buttons up by name will find only the export buttons.
		''' </summary>
		Public Property FilterPanelFilterButton As Button

		''' <summary>
		''' Heading for the open filter panel. It shares the Writable design permission with the
		''' filter inputs, unlike the header labels, which are given none.
		''' </summary>
		Public Property FilterPanelExpandedFilterLabel As Label
		''' <summary>
		''' Heading for the collapsed filter panel. It has the same caption, font and colour as the
		''' expanded heading and differs only in its vertical text orientation.
		''' </summary>
		Public Property FilterPanelCollapsedFilterLabel As Label
		''' <summary>
		''' Collapse button showing "&lt;&lt;". Neither it nor the expand button gets a design
		''' permission or security group here, so both follow the Button class defaults.
		''' </summary>
		Public Property FilterPanelCollapseButton As Button
		''' <summary>
		''' Expand button showing "&gt;&gt;", the counterpart of the collapse button, with the same
		''' height of 29.
		''' </summary>
		Public Property FilterPanelExpandButton As Button
		''' <summary>
		''' Validation message label. It starts with an empty caption and is the only control in
		''' this class whose font call passes True as the second argument.
		''' </summary>
		Public Property Filter_ValidationLabel As Label


		''' <summary>
		''' Initialised inline, so the value is in place before the constructor body runs and is the
		''' same for every instance.
		''' </summary>
		Public Property AppScreenID As Integer? = 4736

		''' <summary>
		''' Tab strip over the two report tabs, listed summary first, then detail. It is assigned
		''' once, at the very end of the constructor.
		''' </summary>
		Public Property Tabs As TabStrip
		''' <summary>
		''' Summary tab. Its Name, "SalesOrderLine_OperativeSummaryTotal", is the summary grid's
		''' name without the trailing "Grid", though nothing in this class links the tab to that
		''' grid.
		''' </summary>
		Public Property SalesOrderLine_OperativeSummaryTotalTab As Tab
		''' <summary>
		''' Detail tab, captioned "Operative Activity Detail". Its Name likewise matches the detail
		''' grid's name minus "Grid".
		''' </summary>
		Public Property SalesOrderLine_OperativeSummarySubTotalTab As Tab

		''' <summary>
		''' Summary export button. Its Name is the property name with the trailing "Button" removed,
		''' a pattern all three export buttons follow.
		''' </summary>
		Public Property ExportSalesOrderLine_OperativeSummaryTotalButton As Button
		''' <summary>
		''' Detail export button, named by the same rule:
		''' "ExportSalesOrderLine_OperativeSummarySubTotal".
		''' </summary>
		Public Property ExportSalesOrderLine_OperativeSummarySubTotalButton As Button
		''' <summary>
		''' Breakdown export button. Its Name ends in "OperativeProcessing" rather than
		''' "OperativeSummary...", so it is the one export whose name matches neither tab nor grid
		''' here.
		''' </summary>
		Public Property ExportSalesOrderLine_OperativeProcessingButton As Button

		''' <summary>
		''' Lower bound of the processed-date filter. It is required and accepts dates from 1
		''' January 1900 to 1 January 2050.
		''' </summary>
		Public Property DateFromFilterDatePicker As DatePicker
		''' <summary>
		''' Label for the From picker. The asterisk in its caption is plain text; IsRequired on the
		''' picker is a separate property.
		''' </summary>
		Public Property DateFromFilterDatePicker_Label As Label

		''' <summary>
		''' Upper bound of the processed-date filter, set up exactly like the From picker.
		''' </summary>
		Public Property DateToFilterDatePicker As DatePicker
		''' <summary>
		''' Label for the To picker, also ending in " *" because its picker is required.
		''' </summary>
		Public Property DateToFilterDatePicker_Label As Label

		''' <summary>
		''' Role filter combo box. It corresponds to the hidden UserRoleID column that each grid
		''' carries.
		''' </summary>
		Public Property UserRoleIDFilterComboBox As ComboBox
		''' <summary>
		''' Caption "User Role:", with no asterisk, since the combo box does not set IsRequired.
		''' </summary>
		Public Property UserRoleIDFilterComboBox_Label As Label

		''' <summary>
		''' Operative filter combo box. It corresponds to ProcessedByUID, which is also the field
		''' constant each Grid constructor receives as its third argument.
		''' </summary>
		Public Property ProcessedByUIDFilterComboBox As ComboBox
		''' <summary>
		''' Caption "Processed By:", the same wording as the two-line header of the initials column
		''' in both grids.
		''' </summary>
		Public Property ProcessedByUIDFilterComboBox_Label As Label

		''' <summary>
		''' Client filter combo box, matching the hidden ConsignmentClientID column in both grids.
		''' </summary>
		Public Property ConsignmentClientIDFilterComboBox As ComboBox
		''' <summary>
		''' Caption "Consignment Client:". The detail grid shows the client name under a header with
		''' the same two words.
		''' </summary>
		Public Property ConsignmentClientIDFilterComboBox_Label As Label

		''' <summary>
		''' Asset type filter combo box, matching the hidden AssetTypeID column.
		''' </summary>
		Public Property AssetTypeIDFilterComboBox As ComboBox
		''' <summary>
		''' Caption "Asset Type:", the same words as the detail grid's AssetTypeName header.
		''' </summary>
		Public Property AssetTypeIDFilterComboBox_Label As Label

		''' <summary>
		''' Model filter combo box, matching the hidden AssetModelID column.
		''' </summary>
		Public Property AssetModelIDFilterComboBox As ComboBox
		''' <summary>
		''' Caption "Model:", the same as the single-line header of the detail grid's AssetModelName
		''' column.
		''' </summary>
		Public Property AssetModelIDFilterComboBox_Label As Label

		''' <summary>
		''' Service contract filter combo box, matching the hidden ServiceContractID column.
		''' </summary>
		Public Property ServiceContractIDFilterComboBox As ComboBox
		''' <summary>
		''' Caption "Service Contract:", the same words as the detail grid's ServiceContractName
		''' header.
		''' </summary>
		Public Property ServiceContractIDFilterComboBox_Label As Label

		''' <summary>
		''' Summary grid. Its columns come from the summary structure and are bound to
		''' SalesOrderLine_OperativeSummaryTotalList field constants.
		''' </summary>
		Public Property SalesOrderLine_OperativeSummaryTotalGrid As Grid

		''' <summary>
		''' Detail grid. Its columns come from the detail structure and are bound to
		''' SalesOrderLine_OperativeSummarySubTotalList field constants.
		''' </summary>
		Public Property SalesOrderLine_OperativeSummarySubTotalGrid As Grid

		#End Region

		''' <summary>
		''' Builds every control, column and grid in one pass. Order matters in three places: a
		''' grid's columns before the grid, both tabs before the tab strip, and the tab strip before
		''' its key handlers.
		''' </summary>
		Public Sub New(configuration As Configuration)
			' _cfg is ReadOnly, so Visual Basic allows it to be assigned only here in the
			' constructor or in a declaration initializer. After this line its value is fixed for
			' the life of the object.
			_cfg = configuration

			' The subtitle gets a font and colour but no caption in this constructor.
			HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.[GetFont](14.0F, False, False), .ForeColor = Color.White, .Caption = "Operative Activity"}
			' All header labels pass False for the second and third font arguments. Only the 12.0F
			' size and the yellow colour set the subtitle apart from the title.
			HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.[GetFont](12.0F, False, False), .ForeColor = Color.Yellow}

			' The caption is built once from WFSV.CurrentUser when Fields is constructed and is
			' not refreshed if the current user changes afterwards. With AutoSize off and TopRight
			' alignment, the text sits against the right edge of whatever width the layout gives
			' the label.
			HeaderPanelUserInfoLabel = New Label() With {
				.Caption = WFSV.CurrentUser.DisplayName + " - " + WFSV.CurrentUser.UserRole,
				.AutoSize = False,
				.Font = StyleHelper.[GetFont](8.25F, False, False),
				.ForeColor = Color.White,
				.TextAlignment = Drawing.ContentAlignment.TopRight
			}

			' The 14-point "Filters" heading matches the title label's size and colour.
			FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.[GetFont](14.0F, False, False), .ForeColor = Color.White}
			' Same text and font as the expanded label but oriented vertically, so it reads along
			' a narrow strip.
			FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.[GetFont](14.0F, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
			' The collapse and expand buttons use the same height, 29, as every other button on
			' this screen.
			FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
			' The expand and collapse buttons differ only in caption, so swapping the two captions
			' would swap their apparent roles.
			FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
			' The ampersand marks the next letter as the access key, following the Windows Forms
			' caption convention: Alt+F filters and Alt+L clears. The export buttons take A, D and
			' B, so a new caption on this screen should pick another letter.
			FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
			' "C&lear" takes L as its access key, because C could clash with other captions on the
			' screen.
			FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
			' The three-argument FromArgb takes red, green and blue and makes the colour fully
			' opaque: here 255, 247, 91. The caption starts empty.
			Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.[GetFont](8.0F, True, False), .ForeColor = Color.FromArgb(&HFF, &HF7, &H5B)}

			' The filter headings and the validation label get the same Writable design permission
			' as the filter inputs below. Each filter input and its label are set as a pair, and a
			' new filter should follow that pattern.
			FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Writable
			' Same Writable design permission as the expanded heading, so the collapsed heading
			' behaves the same way.
			FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Writable
			' The validation label is the last panel control to get the Writable design permission
			' before the tabs are built.
			Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Writable

			' Tabs, export buttons, visible grid columns and both grids all carry the security
			' group "Operative Activity". The string is repeated, not shared, so renaming the
			' group means changing every occurrence in this file.
			SalesOrderLine_OperativeSummaryTotalTab = New Tab With {.Name = "SalesOrderLine_OperativeSummaryTotal", .Caption = "Operative Activity Summary"}
			' Visual Basic object initializers can set only direct members, so the nested
			' ControlPermissions.SecurityGroup has to be set in a separate statement after
			' creation. The same pattern repeats for every permission in this constructor.
			SalesOrderLine_OperativeSummaryTotalTab.ControlPermissions.SecurityGroup = "Operative Activity"
			' The detail tab is created only after the summary tab has its security group. Each
			' tab is finished before the next one starts.
			SalesOrderLine_OperativeSummarySubTotalTab = New Tab With {.Name = "SalesOrderLine_OperativeSummarySubTotal", .Caption = "Operative Activity Detail"}
			' The detail tab takes the same security group string as the summary tab.
			SalesOrderLine_OperativeSummarySubTotalTab.ControlPermissions.SecurityGroup = "Operative Activity"

			' The access key is A, from "Oper&ative"; the detail and breakdown exports use D and
			' B. All three export buttons are set up the same way: fixed Name, height 29,
			' IsDataAction off and the shared security group.
			ExportSalesOrderLine_OperativeSummaryTotalButton = New Button With {.Caption = "Export Oper&ative Activity Summary Report to CSV", .Name = "ExportSalesOrderLine_OperativeSummaryTotal", .Height = 29}
			' Only the three export buttons set IsDataAction, each to False. The filter, clear,
			' collapse and expand buttons leave it at the Button class default.
			ExportSalesOrderLine_OperativeSummaryTotalButton.IsDataAction = False
			' The summary export button joins the shared security group that its tab and grid also
			' carry.
			ExportSalesOrderLine_OperativeSummaryTotalButton.ControlPermissions.SecurityGroup = "Operative Activity"
			' The access key is D, from "&Detail".
			ExportSalesOrderLine_OperativeSummarySubTotalButton = New Button With {.Caption = "Export Operative Activity &Detail Report to CSV", .Name = "ExportSalesOrderLine_OperativeSummarySubTotal", .Height = 29}
			' Same IsDataAction value as the summary export button.
			ExportSalesOrderLine_OperativeSummarySubTotalButton.IsDataAction = False
			' The detail export button gets the same security group as the other two export
			' buttons.
			ExportSalesOrderLine_OperativeSummarySubTotalButton.ControlPermissions.SecurityGroup = "Operative Activity"
			' The breakdown export has no tab or grid of its own among these fields. Its
			' configuration otherwise matches the other two export buttons.
			ExportSalesOrderLine_OperativeProcessingButton = New Button With {.Caption = "Export Operative Activity &Breakdown Report to CSV", .Name = "ExportSalesOrderLine_OperativeProcessing", .Height = 29}
			' Set to False as for the other two export buttons.
			ExportSalesOrderLine_OperativeProcessingButton.IsDataAction = False
			' The breakdown export button carries the shared security group although no tab or
			' grid of its own exists here.
			ExportSalesOrderLine_OperativeProcessingButton.ControlPermissions.SecurityGroup = "Operative Activity"

			' Both bounds are built from "01/01/yyyy", so day-first and month-first cultures parse
			' them to the same 1 January. A bound whose day and month differ would depend on the
			' current culture. The 1900 to 2050 range and the dd/MM/yyyy display apply to both
			' date pickers alike.
			DateFromFilterDatePicker = New DatePicker With {
				.Name = "DateFromFilterDatePicker",
				.FormatString = "dd/MM/yyyy",
				.IsRequired = True,
				.MinValue = CDate("01/01/1900"),
				.MaxValue = CDate("01/01/2050"),
				.IsFilter = True,
				.Height = 23
			}
			' Each filter input gets its Writable design permission straight after it is created
			' and before its label is built. All six combo boxes keep this order too.
			DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Writable
			' The trailing asterisk appears only on the two date labels, matching the only filters
			' with IsRequired set. The combo box labels have none.
			DateFromFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Processed Date From: *"}
			' The label gets the same design permission as its picker, so the pair is handled
			' together.
			DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Writable

			' Same bounds, format and required flag as the From picker. Neither picker refers to
			' the other in these properties.
			DateToFilterDatePicker = New DatePicker With {
				.Name = "DateToFilterDatePicker",
				.FormatString = "dd/MM/yyyy",
				.IsRequired = True,
				.MinValue = CDate("01/01/1900"),
				.MaxValue = CDate("01/01/2050"),
				.IsFilter = True,
				.Height = 23
			}
			' The To picker gets the same permission as the From picker.
			DateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Writable
			' The caption differs from the From label only in "To" and "From".
			DateToFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Processed Date To: *"}
			' This completes the second date pair. The combo box pairs below repeat the same four
			' steps.
			DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Writable

			' The six combo box filters share one shape: a Name equal to the property name,
			' IsFilter set, and height 23 to match the date pickers. No items or data source are
			' assigned to them in this constructor.
			UserRoleIDFilterComboBox = New ComboBox With {
				.Name = "UserRoleIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			' The role combo box is writable at design level, like every other filter input.
			UserRoleIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Writable
			' IsFilterLabel marks this as a filter caption, as on every label that sits beside a
			' filter input.
			UserRoleIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "User Role:"}
			' Permission for the role label, completing the pair.
			UserRoleIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Writable

			' The operative combo box has the same shape as the role combo box: name, filter flag
			' and height 23.
			ProcessedByUIDFilterComboBox = New ComboBox With {
				.Name = "ProcessedByUIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			' Writable design permission, applied before the label is created.
			ProcessedByUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Writable
			' Caption for the operative filter.
			ProcessedByUIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Processed By:"}
			' Completes the operative pair.
			ProcessedByUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Writable

			' Client combo box, built the same way as the two before it.
			ConsignmentClientIDFilterComboBox = New ComboBox With {
				.Name = "ConsignmentClientIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			' Same design permission as the other filter inputs.
			ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Writable
			' Caption for the client filter.
			ConsignmentClientIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Client:"}
			' Completes the client pair.
			ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Writable

			' Asset type combo box, built the same way.
			AssetTypeIDFilterComboBox = New ComboBox With {
				.Name = "AssetTypeIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			' Same design permission as the other filter inputs.
			AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Writable
			' Caption for the asset type filter.
			AssetTypeIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type:"}
			' Completes the asset type pair.
			AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Writable

			' Model combo box, built the same way.
			AssetModelIDFilterComboBox = New ComboBox With {
				.Name = "AssetModelIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			' Same design permission as the other filter inputs.
			AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Writable
			' Caption for the model filter, the shortest of the filter captions.
			AssetModelIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Model:"}
			' Completes the model pair.
			AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Writable

			' Service contract combo box, the last of the six filter inputs.
			ServiceContractIDFilterComboBox = New ComboBox With {
				.Name = "ServiceContractIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			' Same design permission as the other filter inputs.
			ServiceContractIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Writable
			' Caption for the contract filter.
			ServiceContractIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Service Contract:"}
			' Completes the last filter pair before the grid columns are built.
			ServiceContractIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Writable

			' Six housekeeping columns open each grid, all text and all hidden. Their names are
			' literal strings that repeat the property names rather than list field constants.
			' Only COLUMN_ERRORBUTTON has a width, 21, and it is pinned left even though it is
			' hidden.
			SalesOrderLine_OperativeSummaryTotalGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The housekeeping columns pass Nothing as header, width and security group.
			' ColumnSummaryType.None with no format keeps them out of any column summary.
			SalesOrderLine_OperativeSummaryTotalGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Each positional argument lines up with the row above, so a change to one
			' housekeeping column is easiest to check by comparing the rows side by side.
			SalesOrderLine_OperativeSummaryTotalGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Hidden permission with Text type, the same as its neighbours.
			SalesOrderLine_OperativeSummaryTotalGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			SalesOrderLine_OperativeSummaryTotalGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' This is the last housekeeping column. The data-bound ID columns follow.
			SalesOrderLine_OperativeSummaryTotalGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The ID columns are hidden and numeric. Their names match the six combo box filters:
			' model, type, client, operative, contract and role.
			SalesOrderLine_OperativeSummaryTotalGrid_Columns.AssetModelID = New GridColumn(SalesOrderLine_OperativeSummaryTotalList.Fields.ASSETMODELID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Unlike the housekeeping columns, this one takes its name from a field constant of
			' the summary list. A renamed list field therefore carries through here without
			' editing a string.
			SalesOrderLine_OperativeSummaryTotalGrid_Columns.AssetTypeID = New GridColumn(SalesOrderLine_OperativeSummaryTotalList.Fields.ASSETTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The hidden client ID column also gets its name from the summary list's field
			' constant.
			SalesOrderLine_OperativeSummaryTotalGrid_Columns.ConsignmentClientID = New GridColumn(SalesOrderLine_OperativeSummaryTotalList.Fields.CONSIGNMENTCLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The hidden operative ID column uses the same PROCESSEDBYUID constant that the
			' summary Grid constructor receives.
			SalesOrderLine_OperativeSummaryTotalGrid_Columns.ProcessedByUID = New GridColumn(SalesOrderLine_OperativeSummaryTotalList.Fields.PROCESSEDBYUID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The hidden contract ID column, numeric like the other ID columns.
			SalesOrderLine_OperativeSummaryTotalGrid_Columns.ServiceContractID = New GridColumn(SalesOrderLine_OperativeSummaryTotalList.Fields.SERVICECONTRACTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The hidden role ID column is the last ID column. The visible columns follow.
			SalesOrderLine_OperativeSummaryTotalGrid_Columns.UserRoleID = New GridColumn(SalesOrderLine_OperativeSummaryTotalList.Fields.USERROLEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' vbCrLf splits the header into two lines, "User" over "Role". The 25 in the eleventh
			' position is set only on name and initials text columns in either grid.
			SalesOrderLine_OperativeSummaryTotalGrid_Columns.UserRoleName = New GridColumn(SalesOrderLine_OperativeSummaryTotalList.Fields.USERROLENAME, ColumnType.Text, "User" & vbCrLf & "Role", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Operative Activity", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The initials column takes 4 in the same eleventh position where the role name takes
			' 25, and has no width of its own.
			SalesOrderLine_OperativeSummaryTotalGrid_Columns.ProcessedUserInitials = New GridColumn(SalesOrderLine_OperativeSummaryTotalList.Fields.PROCESSEDUSERINITIALS, ColumnType.Text, "Processed" & vbCrLf & "By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 4, Nothing, Nothing, "Operative Activity", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Both format strings are "dd MMM yyyy": two-digit day, abbreviated month name,
			' four-digit year. The column is centred at width 90. The detail grid uses the same
			' settings, but there the column is pinned.
			SalesOrderLine_OperativeSummaryTotalGrid_Columns.ProcessedDate = New GridColumn(SalesOrderLine_OperativeSummaryTotalList.Fields.PROCESSEDDATE, ColumnType.Text, "Processed" & vbCrLf & "Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
			' Count columns share one setup: width 60, right aligned, read-only and summed with
			' the "n0" format. "n0" drops decimals and adds group separators, so a total of 12345
			' shows as 12,345 under an English culture.
			SalesOrderLine_OperativeSummaryTotalGrid_Columns.AssetCheckedInCount = New GridColumn(SalesOrderLine_OperativeSummaryTotalList.Fields.ASSETCHECKEDINCOUNT, ColumnType.Numeric, "Scan & Sortation" & vbCrLf & "Total Assets", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' This column shows under the same "Scan & Sortation / Caps Applied" header as the
			' detail grid's NoOfCapsCount, but it is bound to CAPSAPPLIEDCOUNT of the summary
			' list. The two grids take this count from differently named fields.
			SalesOrderLine_OperativeSummaryTotalGrid_Columns.CapsAppliedCount = New GridColumn(SalesOrderLine_OperativeSummaryTotalList.Fields.CAPSAPPLIEDCOUNT, ColumnType.Numeric, "Scan & Sortation" & vbCrLf & "Caps Applied", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' The photo count has the standard count setup. In this grid it follows
			' CapsAppliedCount directly, while the detail grid puts a separator first.
			SalesOrderLine_OperativeSummaryTotalGrid_Columns.CheckInPhotoCount = New GridColumn(SalesOrderLine_OperativeSummaryTotalList.Fields.CHECKINPHOTOCOUNT, ColumnType.Numeric, "Check In" & vbCrLf & "Photos Taken", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' The stocktake count, still visible on every instance.
			SalesOrderLine_OperativeSummaryTotalGrid_Columns.StocktakeAssetCount = New GridColumn(SalesOrderLine_OperativeSummaryTotalList.Fields.STOCKTAKEASSETCOUNT, ColumnType.Numeric, "Stocktake" & vbCrLf & "Assets", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' The summary field DISPATCHORDERPICK and the property DispatchOrderPick lack the
			' Count suffix used by the detail grid's DISPATCHORDERPICKCOUNT. The two list types
			' name this field differently, so a rename here has to match the summary list's field,
			' not the detail one.
			SalesOrderLine_OperativeSummaryTotalGrid_Columns.DispatchOrderPick = New GridColumn(SalesOrderLine_OperativeSummaryTotalList.Fields.DISPATCHORDERPICK, ColumnType.Numeric, "Dispatch" & vbCrLf & "Pick Assets", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' Visual test count, the first of the six columns the Secondary blocks below can hide.
			' With all 11 count columns at width 60 the summary grid spans 660 in count columns.
			' On Secondary five stay visible, giving 300.
			SalesOrderLine_OperativeSummaryTotalGrid_Columns.VisualTestCount = New GridColumn(SalesOrderLine_OperativeSummaryTotalList.Fields.VISUALTESTCOUNT, ColumnType.Numeric, "Visual Test" & vbCrLf & "Processed", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' On the Secondary app instance, each activity column is hidden by its own If block
			' placed straight after the column is created. The block must follow the assignment,
			' because before it the property still holds Nothing or the column from an earlier
			' construction. In this grid the columns from visual test through destroyed are hidden
			' this way, while check-in, caps, photos, stocktake and dispatch pick stay visible on
			' every instance. A new stage column needs its own block, or it will show on
			' Secondary.
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' AppInstancePermissionType is a separate setting from the ReadOnly permission
				' passed into the GridColumn constructor. The column keeps ReadOnly there and is
				' hidden only through this instance-level setting.
				SalesOrderLine_OperativeSummaryTotalGrid_Columns.VisualTestCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' The functional test count is built before its own Secondary block, so the block
			' never touches Nothing.
			SalesOrderLine_OperativeSummaryTotalGrid_Columns.FunctionalTestCount = New GridColumn(SalesOrderLine_OperativeSummaryTotalList.Fields.FUNCTIONALTESTCOUNT, ColumnType.Numeric, "Functional Test" & vbCrLf & "Processed", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary, as the visual test count is.
				SalesOrderLine_OperativeSummaryTotalGrid_Columns.FunctionalTestCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' The header text for this count is "Load/Soundness" over "Test Processed".
			SalesOrderLine_OperativeSummaryTotalGrid_Columns.LoadTestCount = New GridColumn(SalesOrderLine_OperativeSummaryTotalList.Fields.LOADTESTCOUNT, ColumnType.Numeric, "Load/Soundness" & vbCrLf & "Test Processed", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary, as the two earlier test counts are.
				SalesOrderLine_OperativeSummaryTotalGrid_Columns.LoadTestCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' The field and property names use PaintCheck while the header reads "Cleaning". The
			' detail grid keeps the same pairing for all five cleaning columns.
			SalesOrderLine_OperativeSummaryTotalGrid_Columns.PaintCheckCount = New GridColumn(SalesOrderLine_OperativeSummaryTotalList.Fields.PAINTCHECKCOUNT, ColumnType.Numeric, "Cleaning" & vbCrLf & "Processed", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' The APSV.AppInstance check is repeated rather than cached, so each block reads the
			' value as it stands at that moment.
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary.
				SalesOrderLine_OperativeSummaryTotalGrid_Columns.PaintCheckCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' The packing count has the standard count setup.
			SalesOrderLine_OperativeSummaryTotalGrid_Columns.PackingCount = New GridColumn(SalesOrderLine_OperativeSummaryTotalList.Fields.PACKINGCOUNT, ColumnType.Numeric, "Packing" & vbCrLf & "Processed", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary.
				SalesOrderLine_OperativeSummaryTotalGrid_Columns.PackingCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' "Destroyed" is the only count header without vbCrLf, so it takes a single header
			' line in both grids.
			SalesOrderLine_OperativeSummaryTotalGrid_Columns.DestroyedCount = New GridColumn(SalesOrderLine_OperativeSummaryTotalList.Fields.DESTROYEDCOUNT, ColumnType.Numeric, "Destroyed", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' The last Secondary block in the summary grid. Of the 11 count columns, six are
				' hidden on that instance.
				SalesOrderLine_OperativeSummaryTotalGrid_Columns.DestroyedCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If

			' Only the structure's type is passed, not the column objects. Every shared property
			' of that type is assigned above, before this call. The third argument is the list's
			' PROCESSEDBYUID field constant, and the flags that follow are all False.
			SalesOrderLine_OperativeSummaryTotalGrid = New Grid(
				"SalesOrderLine_OperativeSummaryTotalGrid",
				GetType(SalesOrderLine_OperativeSummaryTotalGrid_Columns),
				SalesOrderLine_OperativeSummaryTotalList.Fields.PROCESSEDBYUID,
				PermissionType.Writable,
				False,
				False,
				False,
				False,
				False,
				False,
				"Operative Activity",
				False,
				Nothing,
				Nothing,
				Nothing,
				False,
				False)

			' The detail grid's housekeeping columns use argument lists identical to the summary
			' grid's. They are separate objects held in the detail structure.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Same settings as the summary grid's column of this name.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Same settings as the summary grid's column of this name.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Same settings as the summary grid's column of this name.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' As in the summary grid, the error button column has width 21 and is pinned left
			' while hidden.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The last housekeeping column of the detail grid.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' From here the names come from the detail list's field constants. A column created
			' with the summary list's constant would bind to that list's field name instead.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.AssetModelID = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.ASSETMODELID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Hidden numeric asset type ID, taken from the detail list.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.AssetTypeID = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.ASSETTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Hidden numeric client ID, taken from the detail list.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.ConsignmentClientID = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.CONSIGNMENTCLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Hidden numeric operative ID. Its constant is the same one passed as the detail
			' grid's third constructor argument.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.ProcessedByUID = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.PROCESSEDBYUID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Hidden numeric contract ID, taken from the detail list.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.ServiceContractID = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.SERVICECONTRACTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Hidden numeric role ID. This ends the hidden block of the detail grid.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.UserRoleID = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.USERROLEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' In this grid the initials come before the role, the reverse of the summary grid.
			' Together with the date and the first separator, they are pinned left so they stay in
			' view while the long run of count columns scrolls.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.ProcessedUserInitials = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.PROCESSEDUSERINITIALS, ColumnType.Text, "Processed" & vbCrLf & "By", Nothing, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, 4, Nothing, Nothing, "Operative Activity", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The role name is pinned left, where the summary grid's role column is not pinned. It
			' keeps the 25 in the eleventh position.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.UserRoleName = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.USERROLENAME, ColumnType.Text, "User" & vbCrLf & "Role", Nothing, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Operative Activity", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The date column has no summary type here or in the summary grid, so only count
			' columns produce summaries.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.ProcessedDate = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.PROCESSEDDATE, ColumnType.Text, "Processed" & vbCrLf & "Date", 90, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
			' This separator is pinned left like the three columns before it and closes the frozen
			' block; every column after it scrolls.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PostSeparator113318 = New GridColumn("PostSeparator113318", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The detail grid alone shows names for client, type, model and contract. The summary
			' grid carries only their hidden IDs.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.ConsignmentClientName = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment" & vbCrLf & "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Operative Activity", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The asset type name takes 25 in the eleventh position, as the role name does.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.AssetTypeName = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.ASSETTYPENAME, ColumnType.Text, "Asset" & vbCrLf & "Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Operative Activity", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The model name takes 50, like the client and contract names.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.AssetModelName = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.ASSETMODELNAME, ColumnType.Text, "Model", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Operative Activity", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The contract name is the last of the four scrolling name columns before the next
			' separator.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.ServiceContractName = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.SERVICECONTRACTNAME, ColumnType.Text, "Service" & vbCrLf & "Contract", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Operative Activity", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Separator columns use ColumnType.Separator and width 5, and have no header or
			' security group. In this grid, 11 of them add 55 to the total width.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PostSeparator113321 = New GridColumn("PostSeparator113321", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The scan group shows expected-or-additional assets, foreign assets and caps, with
			' the total-assets column last. The total is bound to ASSETCHECKEDINCOUNT, the same
			' field name the summary grid uses.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.ExpectedOrAdditionalAssetCheckedInCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.EXPECTEDORADDITIONALASSETCHECKEDINCOUNT, ColumnType.Numeric, "Scan & Sortation" & vbCrLf & "Expected or Additional Assets", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' Second column of the scan group, with the standard count setup.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.ForeignAssetCheckedInCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.FOREIGNASSETCHECKEDINCOUNT, ColumnType.Numeric, "Scan & Sortation" & vbCrLf & "Foreign Assets", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' NoOfCapsCount comes before AssetCheckedInCount, so the total-assets column comes
			' after the three parts of the scan group.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.NoOfCapsCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.NOOFCAPSCOUNT, ColumnType.Numeric, "Scan & Sortation" & vbCrLf & "Caps Applied", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' Total assets for the scan group. Its field constant has the same name as the summary
			' grid's, but it belongs to the detail list.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.AssetCheckedInCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.ASSETCHECKEDINCOUNT, ColumnType.Numeric, "Scan & Sortation" & vbCrLf & "Total Assets", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' This separator closes the scan group, leaving the photo count in a group of its own.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PostSeparator113286 = New GridColumn("PostSeparator113286", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The detail grid's photo count is its own one-column group, bounded by separators on
			' both sides.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.CheckInPhotoCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.CHECKINPHOTOCOUNT, ColumnType.Numeric, "Check In" & vbCrLf & "Photos Taken", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' This separator closes the photo group.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PostSeparator119064 = New GridColumn("PostSeparator119064", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Stocktake count, another one-column group.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.StocktakeAssetCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.STOCKTAKEASSETCOUNT, ColumnType.Numeric, "Stocktake" & vbCrLf & "Assets", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' This separator closes the stocktake group.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PostSeparator116067 = New GridColumn("PostSeparator116067", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' DispatchOrderPickCount binds DISPATCHORDERPICKCOUNT from the detail list. The
			' summary grid's equivalent drops the Count suffix.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.DispatchOrderPickCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.DISPATCHORDERPICKCOUNT, ColumnType.Numeric, "Dispatch" & vbCrLf & "Pick Assets", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' The last separator before the stage groups. It gets no Secondary block, so it stays
			' visible even when every column after it up to Destroyed is hidden.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PostSeparator128704 = New GridColumn("PostSeparator128704", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Each stage group in the detail grid has five columns in the same order: passed
			' without repair, passed with repair, non-critical failure, critical failure, then
			' processed. The processed column uses the same header as the summary grid's column
			' for that stage.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.VisualTestPassedWithoutRepairCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.VISUALTESTPASSEDWITHOUTREPAIRCOUNT, ColumnType.Numeric, "Visual Test" & vbCrLf & "Passed Without Repair", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' The detail grid follows the same per-column Secondary rule. All five columns of the
			' visual, functional, load, cleaning and packing groups are hidden, and so is
			' Destroyed. The scan, photo, stocktake and dispatch groups are not. The separators
			' between the hidden groups get no instance permission and fall outside this rule.
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' First of the 26 columns hidden on Secondary in this grid, across five stage
				' groups of five plus Destroyed. Of the 33 count columns, seven remain visible.
				SalesOrderLine_OperativeSummarySubTotalGrid_Columns.VisualTestPassedWithoutRepairCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' The second column in every stage group is the passed-with-repair count.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.VisualTestPassedWithRepairCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.VISUALTESTPASSEDWITHREPAIRCOUNT, ColumnType.Numeric, "Visual Test" & vbCrLf & "Passed With Repair", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary.
				SalesOrderLine_OperativeSummarySubTotalGrid_Columns.VisualTestPassedWithRepairCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' The non-critical failure count comes third in each stage group.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.VisualTestNonCriticalFailCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.VISUALTESTNONCRITICALFAILCOUNT, ColumnType.Numeric, "Visual Test" & vbCrLf & "Non-Critical Failure", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary.
				SalesOrderLine_OperativeSummarySubTotalGrid_Columns.VisualTestNonCriticalFailCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' The critical failure count comes fourth in each stage group.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.VisualTestCriticalFailCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.VISUALTESTCRITICALFAILCOUNT, ColumnType.Numeric, "Visual Test" & vbCrLf & "Critical Failure", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary.
				SalesOrderLine_OperativeSummarySubTotalGrid_Columns.VisualTestCriticalFailCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' The processed count closes the visual group under the same header as the summary
			' grid's visual test column.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.VisualTestCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.VISUALTESTCOUNT, ColumnType.Numeric, "Visual Test" & vbCrLf & "Processed", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary. Each hide sits straight after its own assignment, never
				' batched.
				SalesOrderLine_OperativeSummarySubTotalGrid_Columns.VisualTestCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' This separator between the visual and functional groups has no instance permission,
			' as the stage-group comment above notes for all such separators.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PostSeparator113322 = New GridColumn("PostSeparator113322", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The functional group begins, with the same five-column order as the visual group.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.FunctionalTestPassedWithoutRepairCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.FUNCTIONALTESTPASSEDWITHOUTREPAIRCOUNT, ColumnType.Numeric, "Functional Test" & vbCrLf & "Passed Without Repair", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary.
				SalesOrderLine_OperativeSummarySubTotalGrid_Columns.FunctionalTestPassedWithoutRepairCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' Functional passed with repair.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.FunctionalTestPassedWithRepairCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.FUNCTIONALTESTPASSEDWITHREPAIRCOUNT, ColumnType.Numeric, "Functional Test" & vbCrLf & "Passed With Repair", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary.
				SalesOrderLine_OperativeSummarySubTotalGrid_Columns.FunctionalTestPassedWithRepairCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' Functional non-critical failure.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.FunctionalTestNonCriticalFailCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.FUNCTIONALTESTNONCRITICALFAILCOUNT, ColumnType.Numeric, "Functional Test" & vbCrLf & "Non-Critical Failure", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary.
				SalesOrderLine_OperativeSummarySubTotalGrid_Columns.FunctionalTestNonCriticalFailCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' Functional critical failure.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.FunctionalTestCriticalFailCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.FUNCTIONALTESTCRITICALFAILCOUNT, ColumnType.Numeric, "Functional Test" & vbCrLf & "Critical Failure", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary.
				SalesOrderLine_OperativeSummarySubTotalGrid_Columns.FunctionalTestCriticalFailCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' The functional processed count matches the summary grid's header for this stage.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.FunctionalTestCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.FUNCTIONALTESTCOUNT, ColumnType.Numeric, "Functional Test" & vbCrLf & "Processed", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary.
				SalesOrderLine_OperativeSummarySubTotalGrid_Columns.FunctionalTestCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' Separator between the functional and load groups.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PostSeparator113296 = New GridColumn("PostSeparator113296", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The load headers read "Load/Soundness Test", while the summary grid's single load
			' column uses "Load/Soundness" over "Test Processed".
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.LoadTestPassedWithoutRepairCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.LOADTESTPASSEDWITHOUTREPAIRCOUNT, ColumnType.Numeric, "Load/Soundness Test" & vbCrLf & "Passed Without Repair", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary.
				SalesOrderLine_OperativeSummarySubTotalGrid_Columns.LoadTestPassedWithoutRepairCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' Load passed with repair.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.LoadTestPassedWithRepairCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.LOADTESTPASSEDWITHREPAIRCOUNT, ColumnType.Numeric, "Load/Soundness Test" & vbCrLf & "Passed With Repair", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary.
				SalesOrderLine_OperativeSummarySubTotalGrid_Columns.LoadTestPassedWithRepairCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' Load non-critical failure.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.LoadTestNonCriticalFailCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.LOADTESTNONCRITICALFAILCOUNT, ColumnType.Numeric, "Load/Soundness Test" & vbCrLf & "Non-Critical Failure", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary.
				SalesOrderLine_OperativeSummarySubTotalGrid_Columns.LoadTestNonCriticalFailCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' Load critical failure.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.LoadTestCriticalFailCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.LOADTESTCRITICALFAILCOUNT, ColumnType.Numeric, "Load/Soundness Test" & vbCrLf & "Critical Failure", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary.
				SalesOrderLine_OperativeSummarySubTotalGrid_Columns.LoadTestCriticalFailCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' The load processed count closes the group.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.LoadTestCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.LOADTESTCOUNT, ColumnType.Numeric, "Load/Soundness Test" & vbCrLf & "Processed", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary.
				SalesOrderLine_OperativeSummarySubTotalGrid_Columns.LoadTestCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' Separator between the load and cleaning groups.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PostSeparator113301 = New GridColumn("PostSeparator113301", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The cleaning group is bound to PaintCheck field constants, as the summary grid's
			' cleaning column is.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PaintCheckPassedWithoutRepairCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.PAINTCHECKPASSEDWITHOUTREPAIRCOUNT, ColumnType.Numeric, "Cleaning" & vbCrLf & "Passed Without Repair", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary.
				SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PaintCheckPassedWithoutRepairCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' Cleaning passed with repair.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PaintCheckPassedWithRepairCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.PAINTCHECKPASSEDWITHREPAIRCOUNT, ColumnType.Numeric, "Cleaning" & vbCrLf & "Passed With Repair", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary.
				SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PaintCheckPassedWithRepairCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' Cleaning non-critical failure.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PaintCheckNonCriticalFailCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.PAINTCHECKNONCRITICALFAILCOUNT, ColumnType.Numeric, "Cleaning" & vbCrLf & "Non-Critical Failure", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary.
				SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PaintCheckNonCriticalFailCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' Cleaning critical failure.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PaintCheckCriticalFailCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.PAINTCHECKCRITICALFAILCOUNT, ColumnType.Numeric, "Cleaning" & vbCrLf & "Critical Failure", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary.
				SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PaintCheckCriticalFailCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' The cleaning processed count closes the group.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PaintCheckCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.PAINTCHECKCOUNT, ColumnType.Numeric, "Cleaning" & vbCrLf & "Processed", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary.
				SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PaintCheckCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' Separator between the cleaning and packing groups.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PostSeparator113312 = New GridColumn("PostSeparator113312", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Packing is the fifth and last stage group, with the same five-column order.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PackingPassedWithoutRepairCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.PACKINGPASSEDWITHOUTREPAIRCOUNT, ColumnType.Numeric, "Packing" & vbCrLf & "Passed Without Repair", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary.
				SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PackingPassedWithoutRepairCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' Packing passed with repair.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PackingPassedWithRepairCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.PACKINGPASSEDWITHREPAIRCOUNT, ColumnType.Numeric, "Packing" & vbCrLf & "Passed With Repair", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary.
				SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PackingPassedWithRepairCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' Packing non-critical failure.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PackingNonCriticalFailCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.PACKINGNONCRITICALFAILCOUNT, ColumnType.Numeric, "Packing" & vbCrLf & "Non-Critical Failure", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary.
				SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PackingNonCriticalFailCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' Packing critical failure.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PackingCriticalFailCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.PACKINGCRITICALFAILCOUNT, ColumnType.Numeric, "Packing" & vbCrLf & "Critical Failure", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary.
				SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PackingCriticalFailCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' The packing processed count closes the last stage group.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PackingCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.PACKINGCOUNT, ColumnType.Numeric, "Packing" & vbCrLf & "Processed", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' Hidden on Secondary.
				SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PackingCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If
			' The final separator sets Destroyed apart as a single-column group.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.PostSeparator113307 = New GridColumn("PostSeparator113307", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Destroyed has no pass or fail breakdown. It is the same single count as in the
			' summary grid.
			SalesOrderLine_OperativeSummarySubTotalGrid_Columns.DestroyedCount = New GridColumn(SalesOrderLine_OperativeSummarySubTotalList.Fields.DESTROYEDCOUNT, ColumnType.Numeric, "Destroyed", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Operative Activity", ColumnSummaryType.Sum, "n0", False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			If APSV.AppInstance = DBAppInstance.Secondary Then
				' The last Secondary block of the constructor, run before the detail Grid is
				' created.
				SalesOrderLine_OperativeSummarySubTotalGrid_Columns.DestroyedCount.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
			End If

			' Built with the same arguments as the summary grid apart from its name, its column
			' structure and its list's field constant.
			SalesOrderLine_OperativeSummarySubTotalGrid = New Grid(
				"SalesOrderLine_OperativeSummarySubTotalGrid",
				GetType(SalesOrderLine_OperativeSummarySubTotalGrid_Columns),
				SalesOrderLine_OperativeSummarySubTotalList.Fields.PROCESSEDBYUID,
				PermissionType.Writable,
				False,
				False,
				False,
				False,
				False,
				False,
				"Operative Activity",
				False,
				Nothing,
				Nothing,
				Nothing,
				False,
				False)

			' The second argument repeats the summary tab's Name,
			' "SalesOrderLine_OperativeSummaryTotal", so renaming that tab means changing this
			' string too. The list puts the summary tab before the detail tab.
			Tabs = New TabStrip(New List(Of Tab) From {SalesOrderLine_OperativeSummaryTotalTab, SalesOrderLine_OperativeSummarySubTotalTab}, "SalesOrderLine_OperativeSummaryTotal")
			' _cfg is used only here in this class, to set up key handling on the tab strip, so
			' the strip must already exist.
			Tabs.UseCustomKeyHandlers(_cfg)
		End Sub

		''' <summary>
		''' Column definitions live in Shared properties, so there is one set per process, not one
		''' per Fields object. Each construction of Fields replaces every one of them, and only the
		''' objects from the most recent construction remain here. Property order follows the order
		''' in which the constructor fills them.
		''' </summary>
		Friend Structure SalesOrderLine_OperativeSummaryTotalGrid_Columns

			#Region " Column_Definition "
			''' <summary>
			''' The six housekeeping properties have the same names in both structures, so each grid
			''' has its own COLUMN_ISVALID and the rest.
			''' </summary>
			Public Shared Property COLUMN_ISVALID As GridColumn
			''' <summary>
			''' Filled with a hidden text column.
			''' </summary>
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			''' <summary>
			''' Filled with a hidden text column.
			''' </summary>
			Public Shared Property COLUMN_ISDELETED As GridColumn
			''' <summary>
			''' Filled with a hidden text column.
			''' </summary>
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			''' <summary>
			''' Holds the only housekeeping column that has a width.
			''' </summary>
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			''' <summary>
			''' Last housekeeping property of the summary structure.
			''' </summary>
			Public Shared Property COLUMN_ERRORTEXT As GridColumn

			''' <summary>
			''' The ID properties hold hidden numeric columns named after summary list fields.
			''' </summary>
			Public Shared Property AssetModelID As GridColumn
			Public Shared Property AssetTypeID As GridColumn
			Public Shared Property ConsignmentClientID As GridColumn
			''' <summary>
			''' Holds the hidden operative ID column, whose constant the summary Grid also receives
			''' directly.
			''' </summary>
			Public Shared Property ProcessedByUID As GridColumn
			Public Shared Property ServiceContractID As GridColumn
			Public Shared Property UserRoleID As GridColumn
			''' <summary>
			''' Role comes before initials here, the reverse of the detail structure, following the
			''' order the columns are filled.
			''' </summary>
			Public Shared Property UserRoleName As GridColumn
			Public Shared Property ProcessedUserInitials As GridColumn
			''' <summary>
			''' Holds the unpinned date column of the summary grid.
			''' </summary>
			Public Shared Property ProcessedDate As GridColumn
			''' <summary>
			''' The first of 11 count properties, all Sum columns of width 60.
			''' </summary>
			Public Shared Property AssetCheckedInCount As GridColumn
			''' <summary>
			''' Holds the caps count bound to CAPSAPPLIEDCOUNT.
			''' </summary>
			Public Shared Property CapsAppliedCount As GridColumn
			Public Shared Property CheckInPhotoCount As GridColumn
			Public Shared Property StocktakeAssetCount As GridColumn
			''' <summary>
			''' The property name has no Count suffix, matching the summary list's field.
			''' </summary>
			Public Shared Property DispatchOrderPick As GridColumn
			''' <summary>
			''' From here down to DestroyedCount the properties hold the columns that Secondary
			''' hides.
			''' </summary>
			Public Shared Property VisualTestCount As GridColumn
			Public Shared Property FunctionalTestCount As GridColumn
			Public Shared Property LoadTestCount As GridColumn
			Public Shared Property PaintCheckCount As GridColumn
			Public Shared Property PackingCount As GridColumn
			''' <summary>
			''' The last property, whose column carries the single-line "Destroyed" header.
			''' </summary>
			Public Shared Property DestroyedCount As GridColumn

			#End Region
		End Structure

		''' <summary>
		''' Same shared arrangement as the summary structure. The PostSeparator properties hold
		''' separator columns. The numeric suffix is part of each identifier, and the string passed
		''' to that separator's GridColumn repeats the property name exactly, so a rename must
		''' change both.
		''' </summary>
		Friend Structure SalesOrderLine_OperativeSummarySubTotalGrid_Columns

			#Region " Column_Definition "
			''' <summary>
			''' The detail structure repeats the six housekeeping names, each holding its own column
			''' object.
			''' </summary>
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn

			''' <summary>
			''' The ID properties hold hidden columns bound to detail list fields.
			''' </summary>
			Public Shared Property AssetModelID As GridColumn
			Public Shared Property AssetTypeID As GridColumn
			Public Shared Property ConsignmentClientID As GridColumn
			''' <summary>
			''' Holds the hidden operative ID column of the detail grid.
			''' </summary>
			Public Shared Property ProcessedByUID As GridColumn
			Public Shared Property ServiceContractID As GridColumn
			Public Shared Property UserRoleID As GridColumn
			''' <summary>
			''' Initials before role, matching the detail grid's pinned order.
			''' </summary>
			Public Shared Property ProcessedUserInitials As GridColumn
			Public Shared Property UserRoleName As GridColumn
			''' <summary>
			''' Holds the pinned date column.
			''' </summary>
			Public Shared Property ProcessedDate As GridColumn

			''' <summary>
			''' Holds the one pinned separator. It closes the frozen block of initials, role and
			''' date.
			''' </summary>
			Public Shared Property PostSeparator113318 As GridColumn
			''' <summary>
			''' The four name properties exist only in this structure.
			''' </summary>
			Public Shared Property ConsignmentClientName As GridColumn
			Public Shared Property AssetTypeName As GridColumn
			Public Shared Property AssetModelName As GridColumn
			Public Shared Property ServiceContractName As GridColumn
			''' <summary>
			''' The first unpinned separator, placed after the name columns.
			''' </summary>
			Public Shared Property PostSeparator113321 As GridColumn
			''' <summary>
			''' The first of four scan-group properties.
			''' </summary>
			Public Shared Property ExpectedOrAdditionalAssetCheckedInCount As GridColumn
			Public Shared Property ForeignAssetCheckedInCount As GridColumn
			''' <summary>
			''' Holds the caps count bound to NOOFCAPSCOUNT.
			''' </summary>
			Public Shared Property NoOfCapsCount As GridColumn
			''' <summary>
			''' The scan total comes last within its group.
			''' </summary>
			Public Shared Property AssetCheckedInCount As GridColumn
			''' <summary>
			''' The separator after the scan group.
			''' </summary>
			Public Shared Property PostSeparator113286 As GridColumn
			Public Shared Property CheckInPhotoCount As GridColumn
			''' <summary>
			''' The separator after the photo count.
			''' </summary>
			Public Shared Property PostSeparator119064 As GridColumn
			Public Shared Property StocktakeAssetCount As GridColumn
			''' <summary>
			''' The separator after the stocktake count.
			''' </summary>
			Public Shared Property PostSeparator116067 As GridColumn
			''' <summary>
			''' Carries the Count suffix, unlike the summary structure's DispatchOrderPick.
			''' </summary>
			Public Shared Property DispatchOrderPickCount As GridColumn
			''' <summary>
			''' The separator before the stage groups. It stays visible on every instance.
			''' </summary>
			Public Shared Property PostSeparator128704 As GridColumn
			''' <summary>
			''' The visual group's five properties begin here.
			''' </summary>
			Public Shared Property VisualTestPassedWithoutRepairCount As GridColumn
			Public Shared Property VisualTestPassedWithRepairCount As GridColumn
			Public Shared Property VisualTestNonCriticalFailCount As GridColumn
			Public Shared Property VisualTestCriticalFailCount As GridColumn
			''' <summary>
			''' The visual processed count, last of its group.
			''' </summary>
			Public Shared Property VisualTestCount As GridColumn
			''' <summary>
			''' The separator between the visual and functional groups.
			''' </summary>
			Public Shared Property PostSeparator113322 As GridColumn
			''' <summary>
			''' The functional group's five properties begin here.
			''' </summary>
			Public Shared Property FunctionalTestPassedWithoutRepairCount As GridColumn
			Public Shared Property FunctionalTestPassedWithRepairCount As GridColumn
			Public Shared Property FunctionalTestNonCriticalFailCount As GridColumn
			Public Shared Property FunctionalTestCriticalFailCount As GridColumn
			Public Shared Property FunctionalTestCount As GridColumn
			''' <summary>
			''' The separator between the functional and load groups.
			''' </summary>
			Public Shared Property PostSeparator113296 As GridColumn
			''' <summary>
			''' The load group's five properties begin here.
			''' </summary>
			Public Shared Property LoadTestPassedWithoutRepairCount As GridColumn
			Public Shared Property LoadTestPassedWithRepairCount As GridColumn
			Public Shared Property LoadTestNonCriticalFailCount As GridColumn
			Public Shared Property LoadTestCriticalFailCount As GridColumn
			Public Shared Property LoadTestCount As GridColumn
			''' <summary>
			''' The separator between the load and cleaning groups.
			''' </summary>
			Public Shared Property PostSeparator113301 As GridColumn
			''' <summary>
			''' The cleaning group's properties use the PaintCheck prefix.
			''' </summary>
			Public Shared Property PaintCheckPassedWithoutRepairCount As GridColumn
			Public Shared Property PaintCheckPassedWithRepairCount As GridColumn
			Public Shared Property PaintCheckNonCriticalFailCount As GridColumn
			Public Shared Property PaintCheckCriticalFailCount As GridColumn
			Public Shared Property PaintCheckCount As GridColumn
			''' <summary>
			''' The separator between the cleaning and packing groups.
			''' </summary>
			Public Shared Property PostSeparator113312 As GridColumn
			''' <summary>
			''' The packing group's five properties begin here.
			''' </summary>
			Public Shared Property PackingPassedWithoutRepairCount As GridColumn
			Public Shared Property PackingPassedWithRepairCount As GridColumn
			Public Shared Property PackingNonCriticalFailCount As GridColumn
			Public Shared Property PackingCriticalFailCount As GridColumn
			Public Shared Property PackingCount As GridColumn
			''' <summary>
			''' The separator before Destroyed.
			''' </summary>
			Public Shared Property PostSeparator113307 As GridColumn
			''' <summary>
			''' The last property of the detail structure, holding the Destroyed column.
			''' </summary>
			Public Shared Property DestroyedCount As GridColumn

			#End Region
		End Structure


	End Class

End Namespace
