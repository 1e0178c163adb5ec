' Builds every control, permission and grid column for a read-only list of confirmed foreign
' assets, one row per sales order line. Seven filters narrow the list: originator, consignment
' client, status, consignment order, asset type, serial number and location. All work happens in
' the constructor, which fills the header and filter panels, assigns security settings, sets the
' shared Grid_Columns definitions, and then builds the grid and its single tab. The rest of the
' screen reaches these objects through the IFields properties. Grid_Columns holds only Shared
' properties, so every new Fields instance replaces the column objects that all earlier instances
' also see.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids.Base
Imports RalnoRo.WinForms.Security
Imports Silo = GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetConfirmedList
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace SalesOrderLine_ForeignAssetConfirmedBreakdown.List

''' <summary>
''' Holds the screen's controls as settable auto-properties and fills them in the constructor; it
''' has no other behaviour.
''' </summary>
Public Class Fields
  Implements IFields

  ''' <summary>
  ''' Kept so the tab strip can install its key handlers; in this class it is read only by the
  ''' UseCustomKeyHandlers call at the end of the constructor.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Runs in a fixed order: header labels, filter panel, tab and export button, filter controls,
  ''' grid columns, and finally the grid and tab strip that depend on what came before.
  ''' </summary>
  Public Sub New(configuration as Configuration)

    ' The property is nullable, but it is set to a fixed number here, so it is never Nothing after
    ' construction.
    AppScreenID = 5580

    ' Must be assigned before the tab strip is created, because UseCustomKeyHandlers reads it at
    ' the end of this constructor.
    _cfg = configuration

    ' Every font in this class comes from StyleHelper.GetFont, so sizes stay in step with the rest
    ' of the application; the title uses 14.
    _HeaderPanelTitleLabel = New Label With {
      .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14),
      .ForeColor = System.Drawing.Color.White,
      .Caption = "Foreign Assets (Confirmed) Breakdown"
    }

    ' No caption is set, so the subtitle shows nothing until something assigns one.
    _HeaderPanelSubTitleLabel = New Label With {
      .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12),
      .ForeColor = System.Drawing.Color.Yellow
    }

    ' The caption is built once, from the current user at construction time, as "DisplayName -
    ' UserRole". Changes to the user afterwards are not reflected. AutoSize is off and alignment
    ' is TopRight, so the text keeps to the right edge of whatever bounds the layout gives it.
    _HeaderPanelUserInfoLabel = New Label With {
      .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
      .AutoSize = False,
      .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25),
      .ForeColor = System.Drawing.Color.White,
      .TextAlignment = System.Drawing.ContentAlignment.TopRight
    }

    ' The expanded and collapsed labels share the caption "Filters" and the 14-point font, and
    ' differ only in orientation.
    _FilterPanelExpandedFilterLabel = New Label With {
      .Caption = "Filters",
      .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14),
      .ForeColor = System.Drawing.Color.White
    }
    ' Vertical text orientation separates this label from the expanded one; the two are separate
    ' objects, so each panel state has its own label.
    _FilterPanelCollapsedFilterLabel = New Label With {
      .Caption = "Filters",
      .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14),
      .ForeColor = System.Drawing.Color.White,
      .TextOrientation = Windows.Forms.Orientation.Vertical
    }
    ' The collapse and expand buttons use "<<" and ">>" as captions and share the 29-pixel height
    ' of the Filter and Clear buttons.
    _FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
    _FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
    ' Filter and Clear are the panel's two action buttons; their height matches the collapse and
    ' expand buttons.
    _FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
    _FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
    ' Starts with an empty caption, so it is blank until a message is written to it. The bold
    ' 8-point font and custom yellow set it apart from the white filter labels.
    _Filter_ValidationLabel = New Label With {
      .Caption = "",
      .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True),
      .ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)
    }

    ' These three panel labels are given the NoAccess design permission type, the same setting
    ' most filter controls below receive.
    _FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
    _FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
    _Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

    ' The tab Name "Grid" must stay equal to the default tab name passed to the TabStrip at the
    ' end of the constructor.
    _GridTab = New Tab With {
      .Name = "Grid",
      .Caption = "Confirmed Foreign Assets"
    }
    ' "Foreign Asset Handling" is the security group string repeated on the export button, every
    ' captioned column and the grid itself, so any rename has to change every occurrence.
    _GridTab.ControlPermissions.SecurityGroup = "Foreign Asset Handling"


    ' IsDataAction is False here, unlike the default the other buttons take; the export button
    ' also gets the shared security group on the next line.
    _ExportReportButton = New Button With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = False}
    _ExportReportButton.ControlPermissions.SecurityGroup = "Foreign Asset Handling"

    ' Originator is the only filter with IsRequired set to True, and its label caption carries a
    ' "*" to match. Every other filter is optional.
    _OriginatorClientIDFilterComboBox = New ComboBox With {.Name = "OriginatorClientIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
    _OriginatorClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
    _OriginatorClientIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Originator: *"}
    _OriginatorClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

    ' The same pattern repeats for each filter combo box: a named ComboBox with IsFilter True and
    ' height 23, a white label flagged IsFilterLabel, and NoAccess as the design permission type
    ' on both.
    _ConsignmentClientIDFilterComboBox = New ComboBox With {.Name = "ConsignmentClientIDFilterComboBox", .IsFilter = True, .Height = 23}
    _ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
    _ConsignmentClientIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Consignment Client:"}
    _ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

    _ForeignAssetStatusIDFilterComboBox = New ComboBox With {.Name = "ForeignAssetStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
    _ForeignAssetStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
    _ForeignAssetStatusIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Foreign Asset Status:"}
    _ForeignAssetStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

    ' The consignment order filter is a text box paired with a ">>" button rather than a combo
    ' box. Both the box and its label get ViewOnly, where the other filters get NoAccess.
    _SalesOrderIDFilterSelector = New NonMaskedTextBox With {.Name = "SalesOrderIDFilterSelector", .IsFilter = True, .Height = 23}
    _SalesOrderIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly

    ' The label caption says "Consignment Order" while the control and its property names use
    ' SalesOrderID; the screen text and the code names differ here.
    _SalesOrderIDFilterSelector_Label = New Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Consignment Order:"}
    _SalesOrderIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
    ' Unlike the other buttons, this one is given no height and no permission settings in this
    ' class.
    _SalesOrderIDFilterSelector_Button = New Button With {.Caption = ">>"}

    _AssetTypeIDFilterComboBox = New ComboBox With {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
    _AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
    _AssetTypeIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Asset Type:"}
    _AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

    ' Serial number is the only free-text filter besides the consignment order box; it uses the
    ' same NonMaskedTextBox type and NoAccess permission as the combo filters.
    _AssetSerialNoFilterTextBox = New NonMaskedTextBox With {.Name = "AssetSerialNoFilterTextBox", .IsFilter = True, .Height = 23}
    _AssetSerialNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
    _AssetSerialNoFilterTextBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Serial No:"}
    _AssetSerialNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

    _LocationIDFilterComboBox = New ComboBox With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}
    _LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
    _LocationIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Location:"}
    _LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

    ' Six bookkeeping columns come first, each with no caption, type Text and FullAccess, named by
    ' plain string literals rather than silo field constants.
    Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The only bookkeeping column with a width (21) and a pin: it is fixed to the left.
    Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' Id columns come next, each named from a Silo.Fields constant with type NumericWhole, no
    ' caption, no width and FullAccess. They carry keys alongside the displayed names.
    Grid_Columns.AssetID = New GridColumn(Silo.Fields.ASSETID, ColumnType.NumericWhole, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.AssetTypeID = New GridColumn(Silo.Fields.ASSETTYPEID, ColumnType.NumericWhole, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ConsignmentClientID = New GridColumn(Silo.Fields.CONSIGNMENTCLIENTID, ColumnType.NumericWhole, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ForeignAssetStatusID = New GridColumn(Silo.Fields.FOREIGNASSETSTATUSID, ColumnType.NumericWhole, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.LocationID = New GridColumn(Silo.Fields.LOCATIONID, ColumnType.NumericWhole, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.OriginatorClientID = New GridColumn(Silo.Fields.ORIGINATORCLIENTID, ColumnType.NumericWhole, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.SalesOrderID = New GridColumn(Silo.Fields.SALESORDERID, ColumnType.NumericWhole, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.SalesOrderLineID = New GridColumn(Silo.Fields.SALESORDERLINEID, ColumnType.NumericWhole, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The traffic light id is defined like the other id columns; no captioned column here shows
    ' it.
    Grid_Columns.TrafficLightID = New GridColumn(Silo.Fields.TRAFFICLIGHTID, ColumnType.NumericWhole, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' The captioned, ViewOnly columns start here and all carry the "Foreign Asset Handling"
    ' security group. Serial No and the separator after it are pinned left, and so is the error
    ' button column, so these stay in place when the grid scrolls horizontally.
    Grid_Columns.AssetSerialNo = New GridColumn(Silo.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, PinnedColumnPosition.Left, PermissionType.ViewOnly, False, False, False, False, 25, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Separator columns have type FieldSeparator, width 5 and no caption. Their numeric name
    ' suffixes are unique keys and must not be reused for another column.
    Grid_Columns.PostSeparator124714 = New GridColumn("PostSeparator124714", ColumnType.FieldSeparator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.LocationName = New GridColumn(Silo.Fields.LOCATIONNAME, ColumnType.Text, "Location", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Captions with vbCrLf split the header over two lines, for example "Foreign Asset" above
    ' "Status".
    Grid_Columns.ForeignAssetStatusName = New GridColumn(Silo.Fields.FOREIGNASSETSTATUSNAME, ColumnType.Text, "Foreign Asset" & vbCrLf & "Status", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 35, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' A date-time value shown in a Text column, width 140 and centred. Both format strings are "dd
    ' MMM yyyy HH:mm": a two-digit day, abbreviated month, four-digit year and 24-hour time.
    Grid_Columns.ForeignAssetOriginatorClientEmailSentDateTime = New GridColumn(Silo.Fields.FOREIGNASSETORIGINATORCLIENTEMAILSENTDATETIME, ColumnType.Text, "Email Sent" & vbCrLf & "Date/Time", 140, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
    Grid_Columns.PreSeparator124721 = New GridColumn("PreSeparator124721", ColumnType.FieldSeparator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ConsignmentClientName = New GridColumn(Silo.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment" & vbCrLf & "Client", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Right-aligned whole numbers with format "################0" and "d0". These print every
    ' digit without grouping separators, so 12345 shows as "12345", and a zero still shows a
    ' single "0" because the last placeholder is mandatory.
    Grid_Columns.SalesOrderNo = New GridColumn(Silo.Fields.SALESORDERNO, ColumnType.NumericWhole, "Consignment" & vbCrLf & "Order No", 60, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
    Grid_Columns.OriginatorClientName = New GridColumn(Silo.Fields.ORIGINATORCLIENTNAME, ColumnType.Text, "Originator", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The composite delivery value is shown under the caption "Arrival Date" with a date-only
    ' format, "dd MMM yyyy", so no time of day is displayed.
    Grid_Columns.CompositeDeliveryDate = New GridColumn(Silo.Fields.COMPOSITEDELIVERYDATE, ColumnType.Text, "Arrival" & vbCrLf & "Date", 90, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
    ' A second 5-wide separator that is not pinned; it separates the order and arrival group from
    ' the asset description columns that follow.
    Grid_Columns.PostSeparator124719 = New GridColumn("PostSeparator124719", ColumnType.FieldSeparator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' From here to the manufacturer serial number, the asset description columns are all Text,
    ' ViewOnly and left-aligned, differing only in caption and the numeric setting passed in the
    ' eleventh argument.
    Grid_Columns.AssetTypeName = New GridColumn(Silo.Fields.ASSETTYPENAME, ColumnType.Text, "Asset Type", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 25, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.AssetModelName = New GridColumn(Silo.Fields.ASSETMODELNAME, ColumnType.Text, "Model", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ManufacturerName = New GridColumn(Silo.Fields.MANUFACTURERNAME, ColumnType.Text, "Manufacturer", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ModuleSerialNo = New GridColumn(Silo.Fields.MODULESERIALNO, ColumnType.Text, "Module" & vbCrLf & "Serial No", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 20, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.BadgeClientName = New GridColumn(Silo.Fields.BADGECLIENTNAME, ColumnType.Text, "Badge", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.LabelClientName = New GridColumn(Silo.Fields.LABELCLIENTNAME, ColumnType.Text, "Label", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ManufacturerSerialNo = New GridColumn(Silo.Fields.MANUFACTURERSERIALNO, ColumnType.Text, "Manufacturer" & vbCrLf & "Serial / GUID", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Uses the same "d0" formatting as the order number, so a year such as 2019 displays as "2019"
    ' rather than with a thousands separator.
    Grid_Columns.ManufactureYear = New GridColumn(Silo.Fields.MANUFACTUREYEAR, ColumnType.NumericWhole, "Manufacture Year", 60, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
    ' Separates the descriptive asset columns from the two approval date-time columns at the end.
    Grid_Columns.PostSeparator124750 = New GridColumn("PostSeparator124750", ColumnType.FieldSeparator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The dispatch and destruction approval columns share the 140 width, centring and "dd MMM yyyy
    ' HH:mm" format used by the email-sent column.
    Grid_Columns.DispatchApprovedDateTime = New GridColumn(Silo.Fields.DISPATCHAPPROVEDDATETIME, ColumnType.Text, "Dispatch" & vbCrLf & "Approved Date/Time", 140, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
    Grid_Columns.DestructionApprovedDateTime = New GridColumn(Silo.Fields.DESTRUCTIONAPPROVEDDATETIME, ColumnType.Text, "Destruction" & vbCrLf & "Approved Date/Time", 140, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)

    ' Pinned right so it stays visible while other columns scroll. Unlike the data columns, it
    ' uses NoAccess with the "Universal Full Access" group. It holds two menu items keyed
    ' "GRID_EDITASSETBUTTON" and "GRID_EDITSALESORDERBUTTON", each naming "GridDropdownButton" as
    ' its parent column; any handler matching on these keys must use the same strings.
    Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropdownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing,
                                                     New List(Of DropDownButtonMenuItem) From {
                                                       New DropDownButtonMenuItem("GRID_EDITASSETBUTTON", "Asset Details >>", Nothing, "GridDropdownButton", "Assets", False, False, DropDownButtonMenuItemType.None, Nothing, Nothing),
                                                       New DropDownButtonMenuItem("GRID_EDITSALESORDERBUTTON", "Consignment Order Details >>", Nothing, "GridDropdownButton", "Consignment Order Details", False, False, DropDownButtonMenuItemType.None, Nothing, Nothing)
                                                     }, Nothing, Nothing, Nothing)

    ' Receives the column structure as a type, GetType(Grid_Columns), not as a list of instances,
    ' along with the sales order line id field name. Every column above is assigned before this
    ' line, so the shared properties are already set when the grid is created.
    _Grid = New Grid("Grid", GetType(Grid_Columns), Silo.Fields.SALESORDERLINEID, PermissionType.NoAccess, False, False, True, False, False, False, "Foreign Asset Handling", False, Nothing, Nothing, Nothing, False, False)

    ' The only tab is the grid tab, and "Grid" as the default must match _GridTab.Name set
    ' earlier.
    _Tabs = New TabStrip(New List(Of Tab) From {_GridTab}, "Grid")
    ' Depends on _cfg having been stored at the start of the constructor.
    _Tabs.UseCustomKeyHandlers(_cfg)
  End Sub

  ''' <summary>
  ''' Nullable in type, but always holds the value set in the constructor unless code replaces it
  ''' later.
  ''' </summary>
  Public Property AppScreenID As Integer?

  ''' <summary>
  ''' These are auto-properties, so the constructor's writes to names such as _HeaderPanelTitleLabel
  ''' go to their compiler-generated backing fields, and callers read the same objects through these
  ''' properties.
  ''' </summary>
  Public Property HeaderPanelTitleLabel As Controls.Labels.Label

  Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label

  Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label

  Public Property FilterPanelClearButton As Controls.Buttons.Button
  Public Property FilterPanelFilterButton As Controls.Buttons.Button

  Public Property FilterPanelExpandedFilterLabel As Controls.Labels.Label

  Public Property FilterPanelCollapsedFilterLabel As Controls.Labels.Label
  Public Property FilterPanelCollapseButton As Controls.Buttons.Button
  Public Property FilterPanelExpandButton As Controls.Buttons.Button

  ''' <summary>
  ''' Holds the blank validation label created in the constructor; anything that shows filter errors
  ''' writes its caption through this property.
  ''' </summary>
  Public Property Filter_ValidationLabel As Controls.Labels.Label

  ''' <summary>
  ''' Wraps only GridTab; the tab strip and the tab are separate properties that refer to the same
  ''' tab object.
  ''' </summary>
  Public Property Tabs As Layout.Tabs.TabStrip

  Public Property GridTab As Layout.Tabs.Tab

  Public Property ExportReportButton As Controls.Buttons.Button

  Public Property OriginatorClientIDFilterComboBox As Controls.ComboBoxes.ComboBox
  Public Property OriginatorClientIDFilterComboBox_Label As Controls.Labels.Label

  Public Property ConsignmentClientIDFilterComboBox As Controls.ComboBoxes.ComboBox
  Public Property ConsignmentClientIDFilterComboBox_Label As Controls.Labels.Label

  Public Property ForeignAssetStatusIDFilterComboBox As Controls.ComboBoxes.ComboBox
  Public Property ForeignAssetStatusIDFilterComboBox_Label As Controls.Labels.Label


  Public Property SalesOrderIDFilterSelector As Controls.TextBoxes.NonMaskedTextBox
  ''' <summary>
  ''' A plain nullable integer beside the consignment order selector; nothing in this class assigns
  ''' it, so it stays Nothing until other code sets it.
  ''' </summary>
  Public Property SalesOrderID As Integer?
  Public Property SalesOrderIDFilterSelector_Button As Controls.Buttons.Button
  Public Property SalesOrderIDFilterSelector_Label As Controls.Labels.Label

  Public Property AssetTypeIDFilterComboBox As Controls.ComboBoxes.ComboBox
  Public Property AssetTypeIDFilterComboBox_Label As Controls.Labels.Label

  Public Property AssetSerialNoFilterTextBox As Controls.TextBoxes.NonMaskedTextBox
  Public Property AssetSerialNoFilterTextBox_Label As Controls.Labels.Label

  Public Property LocationIDFilterComboBox As Controls.ComboBoxes.ComboBox
  Public Property LocationIDFilterComboBox_Label As Controls.Labels.Label

  ''' <summary>
  ''' Set once by the constructor from the shared Grid_Columns definitions.
  ''' </summary>
  Public Property Grid As Controls.Grids.Grid

  ''' <summary>
  ''' A Friend Structure with only Shared properties, so instances carry no state and the values
  ''' live at type level. Each Fields constructor overwrites them, and every grid built from this
  ''' type sees the latest assignment.
  ''' </summary>
  Friend Structure Grid_Columns

    ''' <summary>
    ''' Bookkeeping columns, set from string literals rather than silo field names.
    ''' </summary>
    Public Shared Property COLUMN_ISVALID As GridColumn
    Public Shared Property COLUMN_HASCHANGED As GridColumn
    Public Shared Property COLUMN_ISDELETED As GridColumn
    Public Shared Property COLUMN_ERRORFLAG As GridColumn
    Public Shared Property COLUMN_ERRORBUTTON As GridColumn
    Public Shared Property COLUMN_ERRORTEXT As GridColumn

    ''' <summary>
    ''' Id columns, each named from a Silo.Fields constant and given no caption.
    ''' </summary>
    Public Shared Property AssetID As GridColumn
    Public Shared Property AssetTypeID As GridColumn
    Public Shared Property ConsignmentClientID As GridColumn
    Public Shared Property ForeignAssetStatusID As GridColumn
    Public Shared Property LocationID As GridColumn
    Public Shared Property OriginatorClientID As GridColumn
    Public Shared Property SalesOrderID As GridColumn
    Public Shared Property SalesOrderLineID As GridColumn
    Public Shared Property TrafficLightID As GridColumn

    ''' <summary>
    ''' Captioned columns in the same order the constructor assigns them, including the three
    ''' separator columns, which are keyed by their numeric-suffixed names.
    ''' </summary>
    Public Shared Property AssetSerialNo As GridColumn
    Public Shared Property PostSeparator124714 As GridColumn
    Public Shared Property LocationName As GridColumn
    Public Shared Property ForeignAssetStatusName As GridColumn
    Public Shared Property ForeignAssetOriginatorClientEmailSentDateTime As GridColumn
    Public Shared Property PreSeparator124721 As GridColumn
    Public Shared Property ConsignmentClientName As GridColumn
    Public Shared Property SalesOrderNo As GridColumn
    Public Shared Property OriginatorClientName As GridColumn
    Public Shared Property CompositeDeliveryDate As GridColumn
    Public Shared Property PostSeparator124719 As GridColumn
    Public Shared Property AssetTypeName As GridColumn
    Public Shared Property AssetModelName As GridColumn
    Public Shared Property ManufacturerName As GridColumn
    Public Shared Property ModuleSerialNo As GridColumn
    Public Shared Property BadgeClientName As GridColumn
    Public Shared Property LabelClientName As GridColumn
    Public Shared Property ManufacturerSerialNo As GridColumn
    Public Shared Property ManufactureYear As GridColumn
    Public Shared Property PostSeparator124750 As GridColumn
    Public Shared Property DispatchApprovedDateTime As GridColumn
    Public Shared Property DestructionApprovedDateTime As GridColumn


    ''' <summary>
    ''' The dropdown column is assigned last in the constructor, immediately before the grid is
    ''' built.
    ''' </summary>
    Public Shared Property GridDropdownButton As GridColumn
  End Structure

End Class
End Namespace
