' Builds, in one constructor pass, every control object for a list screen captioned "Check In
' Photo Req". These are header labels, a filter panel with collapse and expand buttons, twelve
' labelled filter inputs, one action button, a grid and the single-tab strip that holds the grid.
' Callers reach the controls through public properties. The grid's column definitions live as
' Shared properties of the nested Grid_Columns structure, and the grid receives them by type.
' Order matters: every column is assigned before the grid is created, and the grid tab exists
' before the tab strip is built around it.
Namespace SalesOrderLine_MissingFileRefID.List
''' <summary>
''' Each instance owns its own labels, buttons, filters, grid and tabs. The column definitions in
''' Grid_Columns are Shared, so one set is common to every instance in the application domain.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Holds the configuration passed to the constructor, and being ReadOnly it cannot be
    ''' reassigned after construction. In the shown code it is read once, when the tab strip's
    ''' custom key handlers are attached as the constructor's last step.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region " Header Panel "
    ''' <summary>
    ''' The header labels are auto-properties with public setters, so a caller may replace any of
    ''' them after construction; the constructor only supplies the initial objects.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Starts without a caption, unlike the title and user-info labels beside it.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Its caption is filled from the current user at construction time; see the constructor.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
#End Region

#Region " Filter Panel "
    ''' <summary>
    ''' The Filter and Clear buttons, the two "Filters" captions, the "&lt;&lt;" and "&gt;&gt;"
    ''' buttons and the validation label are all created in the constructor. Each also gets its
    ''' styling there, so a replacement object assigned later has none of those settings.
    ''' </summary>
    Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' The expanded and collapsed captions share the same text and font and differ only in
    ''' TextOrientation.
    ''' </summary>
    Public Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' Created with an empty caption and a colour of its own, distinct from the white and yellow
    ''' used by the other labels.
    ''' </summary>
    Public Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label
#End Region

    ''' <summary>
    ''' Set to 5043 by the property initializer, which runs before the constructor body. Being
    ''' Integer?, it can also be set to Nothing by a caller.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5043

    ''' <summary>
    ''' Assigned as the constructor's final object, from a list holding only GridTab, so it stays
    ''' Nothing until construction has finished.
    ''' </summary>
    Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip


    ''' <summary>
    ''' The only tab placed in the strip. Its Name "Grid" is the same string later passed to the
    ''' TabStrip constructor together with the tab list.
    ''' </summary>
    Public Property GridTab As RalnoRo.WinForms.Layout.Tabs.Tab
    ''' <summary>
    ''' The only button flagged IsDataAction and the only one given both a Name and a SecurityGroup;
    ''' the four filter panel buttons get neither.
    ''' </summary>
    Public Property AddSalesOrderLine_CheckInPhotoButton As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' Filter inputs come in pairs, each control with a matching _Label property. The constructor
    ''' builds every pair the same way: it names the input after its property, marks the input
    ''' IsFilter with Height 23, and creates a white IsFilterLabel label.
    ''' </summary>
    Public Property LocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property LocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property StockCageStockLocationNameFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property StockCageStockLocationNameFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property StockLayerStockLocationNameFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property StockLayerStockLocationNameFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The From and To pickers are separate objects built with identical format and bounds.
    ''' </summary>
    Public Property CheckedInDateFromFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Property CheckedInDateFromFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property CheckedInDateToFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Property CheckedInDateToFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The six combo box filters from here to Manufacturer, together with Location above, are the
    ''' seven combo boxes on the screen; the other five filters are three text boxes and two date
    ''' pickers.
    ''' </summary>
    Public Property ConsignmentClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ConsignmentClientIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property AssetStatusIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property AssetStatusIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property OwnerClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property OwnerClientIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property AssetTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property AssetTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property AssetModelIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property AssetModelIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ManufacturerIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ManufacturerIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Its name pairs with the AssetSerialNo grid column, which is one of the visible ReadOnly
    ''' columns.
    ''' </summary>
    Public Property AssetSerialNoFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property AssetSerialNoFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Built only after every Grid_Columns property has been assigned; the reason is given where it
    ''' is constructed.
    ''' </summary>
    Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

    ''' <summary>
    ''' Has no instance members: every property is Shared, so the structure acts as a named set of
    ''' column definitions that the grid receives as GetType(Grid_Columns). Friend limits its
    ''' visibility to this assembly. Because the properties are Shared, each new Fields instance
    ''' overwrites all 31 of them, and any earlier instance then sees the new column objects.
    ''' </summary>
    Friend Structure Grid_Columns

        ''' <summary>
        ''' Six bookkeeping columns named by literal strings rather than data-layer constants. All
        ''' six are Text columns created with PermissionType.Hidden.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Mixes the nine Integer ID columns, which are all Hidden, with two Hidden Text
        ''' location-name columns and two ReadOnly Text columns, AssetSerialNo and
        ''' StockLayerStockLocationFullName.
        ''' </summary>
        Public Shared Property AssetModelID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AssetStatusID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AssetTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ConsignmentClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property LocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ManufacturerID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property OwnerClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Its name constant is also the third argument of the Grid constructor, which ties this
        ''' hidden column to the grid itself.
        ''' </summary>
        Public Shared Property SalesOrderLineID As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' These two Hidden columns share their names with the Stock Cage Ref and Stock Cage Layer
        ''' filter text boxes. The visible location text comes from StockLayerStockLocationFullName
        ''' instead.
        ''' </summary>
        Public Shared Property StockCageStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property StockLayerStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AssetSerialNo As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' ReadOnly and captioned on two lines, unlike the two hidden location-name columns above
        ''' it.
        ''' </summary>
        Public Shared Property StockLayerStockLocationFullName As RalnoRo.WinForms.Controls.Grids.GridColumn


        ''' <summary>
        ''' Display-name columns. Every one is a ReadOnly Text column built with a caption in the
        ''' third position and "Check In" in the fourteenth.
        ''' </summary>
        Public Shared Property ServiceContractName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AssetMatchTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AssetStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ConsignmentClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property WeighbridgeTicketName As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' The only column in the structure built with MiddleCenter alignment and explicit format
        ''' strings.
        ''' </summary>
        Public Shared Property CheckedInDate As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property OwnerClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AssetTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AssetModelName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ManufacturerName As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Badge and Label close the list of client-name display columns that begin with
        ''' ConsignmentClientName and OwnerClientName.
        ''' </summary>
        Public Shared Property BadgeClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property LabelClientName As RalnoRo.WinForms.Controls.Grids.GridColumn


    End Structure

    ''' <summary>
    ''' WFSV.CurrentUser must be available when this runs, because the user-info caption reads
    ''' DisplayName and UserRole from it at once. If it is a reference that is Nothing, that member
    ''' access throws a NullReferenceException and no Fields object is produced.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        ' Stored before anything else, although its only use is the key-handler call at the very
        ' end.
        _cfg = configuration

        ' The header labels receive only captions, fonts and colours here. No size, location or
        ' docking is set for them in this class.
        Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Check In Photo Req"
        }

        ' Built without a caption and coloured Yellow, while the title and user-info labels are
        ' White.
        Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
            .ForeColor = System.Drawing.Color.Yellow
            }

        ' The caption is a one-time snapshot joined with " - ", so a display name "Name" and role
        ' "Role" give "Name - Role". It is not refreshed if the current user changes later. With
        ' AutoSize off and TopRight alignment, the label keeps whatever size it is given and its
        ' text sits in the upper-right corner.
        Me.HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
            .Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False),
            .ForeColor = System.Drawing.Color.White,
            .TextAlignment = System.Drawing.ContentAlignment.TopRight
        }

        ' The first of two labels with the same "Filters" caption, font and colour; this one keeps
        ' the default horizontal orientation.
        Me.FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
            .Caption = "Filters",
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
           .ForeColor = System.Drawing.Color.White
        }


        ' Orientation.Vertical from WinForms is the only setting that separates this label from
        ' the expanded one above.
        Me.FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
            .Caption = "Filters",
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = System.Drawing.Color.White,
            .TextOrientation = System.Windows.Forms.Orientation.Vertical
        }

        ' The four filter panel buttons are each given Height 29, taller than the 23 used by every
        ' filter input.
        Me.FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "<<"}
        ' Assigning through the BaseControl cast binds to the Height member declared on
        ' BaseControl, whatever a member of that name on the derived type does. The same cast is
        ' used for every Height, IsFilter and IsRequired assignment here, and for most
        ' ControlPermissions assignments.
        CType(Me.FilterPanelCollapseButton, RalnoRo.WinForms.Controls.Base.BaseControl).Height = 29

        ' Mirrors the collapse button except for its ">>" caption.
        Me.FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = ">>"}
        CType(Me.FilterPanelExpandButton, RalnoRo.WinForms.Controls.Base.BaseControl).Height = 29

        ' In the WinForms caption convention the ampersand marks the next letter as the access
        ' key: F here, l in C&lear, and P on the check-in photo button.
        Me.FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "&Filter"}
        CType(Me.FilterPanelFilterButton, RalnoRo.WinForms.Controls.Base.BaseControl).Height = 29

        ' Configured exactly like the Filter button apart from its caption.
        Me.FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "C&lear"}
        CType(Me.FilterPanelClearButton, RalnoRo.WinForms.Controls.Base.BaseControl).Height = 29

        ' Starts with an empty caption and is the only label built with True as the second GetFont
        ' argument. The three-argument FromArgb takes red, green and blue at full opacity, so 255,
        ' 247, 91 is a pale yellow. That sets it apart from the named Yellow of the subtitle.
        Me.Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
          .Caption = "",
          .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True, False),
          .ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)
      }

        ' The two Filters captions and the validation label get DesignPermissionType None, and so
        ' does every filter input and filter label below. The header labels and the four panel
        ' buttons are not given this setting.
        CType(Me.FilterPanelExpandedFilterLabel, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        CType(Me.FilterPanelCollapsedFilterLabel, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        CType(Me.Filter_ValidationLabel, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

        ' Created before the action button and filters but used only at the end, when it becomes
        ' the sole entry in the tab strip's list.
        Me.GridTab = New RalnoRo.WinForms.Layout.Tabs.Tab() With {
                .Name = "Grid",
                .Caption = "Check In Photo Req"
        }
        ' Set directly, without the BaseControl cast used elsewhere. "Check In" is the same string
        ' given to the photo button, the grid and every ReadOnly column, so all of them share one
        ' group name.
        Me.GridTab.ControlPermissions.SecurityGroup = "Check In"

        ' The caption text names F1, but this class binds no key to the button itself.
        Me.AddSalesOrderLine_CheckInPhotoButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
            .Caption = "Take Check In &Photo (F1)",
            .Name = "AddSalesOrderLine_CheckInPhoto"
        }
        ' Same Height 29 as the filter panel buttons, applied through the same BaseControl cast.
        CType(Me.AddSalesOrderLine_CheckInPhotoButton, RalnoRo.WinForms.Controls.Base.BaseControl).Height = 29
        ' Set directly on the button type without a cast, unlike the Height and SecurityGroup
        ' assignments around it.
        Me.AddSalesOrderLine_CheckInPhotoButton.IsDataAction = True
        ' Reached through the BaseControl cast, whereas GridTab's SecurityGroup is set without
        ' one; both use the "Check In" string.
        CType(Me.AddSalesOrderLine_CheckInPhotoButton, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.SecurityGroup = "Check In"

        ' Location is the only required filter. Only this combo box gets IsRequired = True, and
        ' its label is the only one whose caption ends in " *".
        Me.LocationIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {
          .Name = "LocationIDFilterComboBox"
      }
        CType(Me.LocationIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).IsRequired = True
        CType(Me.LocationIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).IsFilter = True
        ' All twelve filter inputs share Height 23, set right after IsFilter.
        CType(Me.LocationIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).Height = 23


        ' Filter labels are white and flagged IsFilterLabel and carry no Name; only the inputs are
        ' named.
        Me.LocationIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
          .IsFilterLabel = True,
          .ForeColor = System.Drawing.Color.White,
          .Caption = "Location: *"
      }

        ' Each filter pair ends with DesignPermissionType None applied to both the input and its
        ' label, in that order.
        CType(Me.LocationIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        CType(Me.LocationIDFilterComboBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

        ' Its Name equals its property name, as for every filter input in this constructor.
        Me.StockCageStockLocationNameFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
            .Name = "StockCageStockLocationNameFilterTextBox"
        }
        CType(Me.StockCageStockLocationNameFilterTextBox, RalnoRo.WinForms.Controls.Base.BaseControl).IsFilter = True
        CType(Me.StockCageStockLocationNameFilterTextBox, RalnoRo.WinForms.Controls.Base.BaseControl).Height = 23


        ' Caption "Stock Cage Ref:" belongs to the cage-name text box and has no required marker.
        Me.StockCageStockLocationNameFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
            .IsFilterLabel = True,
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Stock Cage Ref:"
        }

        CType(Me.StockCageStockLocationNameFilterTextBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        CType(Me.StockCageStockLocationNameFilterTextBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

        ' Built exactly like the cage text box, differing only in Name.
        Me.StockLayerStockLocationNameFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
            .Name = "StockLayerStockLocationNameFilterTextBox"
        }
        CType(Me.StockLayerStockLocationNameFilterTextBox, RalnoRo.WinForms.Controls.Base.BaseControl).IsFilter = True
        CType(Me.StockLayerStockLocationNameFilterTextBox, RalnoRo.WinForms.Controls.Base.BaseControl).Height = 23


        ' Caption "Stock Cage Layer:" belongs to the layer-name text box, keeping it distinct from
        ' the cage filter above.
        Me.StockLayerStockLocationNameFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
            .IsFilterLabel = True,
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Stock Cage Layer:"
        }

        CType(Me.StockLayerStockLocationNameFilterTextBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        CType(Me.StockLayerStockLocationNameFilterTextBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

        ' Uses the day-first display format dd/MM/yyyy with a four-digit year. The MinValue and
        ' MaxValue strings both have 01 for day and month, so CDate gives the same value whichever
        ' order the current culture reads day and month in.
        Me.CheckedInDateFromFilterDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker() With {
                .Name = "CheckedInDateFromFilterDatePicker",
                .FormatString = "dd/MM/yyyy",
                .MinValue = CDate("01/01/1900"),
                .MaxValue = CDate("01/01/2050")
            }
            ' The indentation shifts from here, but these statements are still ordinary
            ' constructor statements and run in sequence.
            CType(Me.CheckedInDateFromFilterDatePicker, RalnoRo.WinForms.Controls.Base.BaseControl).IsFilter = True
            CType(Me.CheckedInDateFromFilterDatePicker, RalnoRo.WinForms.Controls.Base.BaseControl).Height = 23

            ' Caption "Checked In Date From:"; like every filter label, it has no Name and is not
            ' marked IsFilter.
            Me.CheckedInDateFromFilterDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
            .IsFilterLabel = True,
            .ForeColor = System.Drawing.Color.White,
                .Caption = "Checked In Date From:"
            }

            CType(Me.CheckedInDateFromFilterDatePicker, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
            CType(Me.CheckedInDateFromFilterDatePicker_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

            ' Built with the same Name pattern, format string and bounds as the From picker.
            Me.CheckedInDateToFilterDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker() With {
                .Name = "CheckedInDateToFilterDatePicker",
                .FormatString = "dd/MM/yyyy",
                .MinValue = CDate("01/01/1900"),
                .MaxValue = CDate("01/01/2050")
            }
            CType(Me.CheckedInDateToFilterDatePicker, RalnoRo.WinForms.Controls.Base.BaseControl).IsFilter = True
            CType(Me.CheckedInDateToFilterDatePicker, RalnoRo.WinForms.Controls.Base.BaseControl).Height = 23

        ' Completes the date pair; the To label uses the same white filter-label settings as the
        ' rest.
        Me.CheckedInDateToFilterDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
            .IsFilterLabel = True,
            .ForeColor = System.Drawing.Color.White,
                .Caption = "Checked In Date To:"
            }

            CType(Me.CheckedInDateToFilterDatePicker, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
            CType(Me.CheckedInDateToFilterDatePicker_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

        ' The remaining combo box filters (Consignment Client, Asset Status, Owner, Asset Type,
        ' Model and Manufacturer) each repeat the same five steps. Each sets its Name, sets
        ' IsFilter and Height 23, adds a white filter label, then applies DesignPermissionType
        ' None to both.
        Me.ConsignmentClientIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {
            .Name = "ConsignmentClientIDFilterComboBox"
        }
        CType(Me.ConsignmentClientIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).IsFilter = True
        CType(Me.ConsignmentClientIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).Height = 23


        Me.ConsignmentClientIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
            .IsFilterLabel = True,
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Consignment Client:"
        }

        CType(Me.ConsignmentClientIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        CType(Me.ConsignmentClientIDFilterComboBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

        ' The asset status filter; the grid shows the matching status as the ReadOnly
        ' AssetStatusName column and holds the ID in a Hidden column.
        Me.AssetStatusIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {
            .Name = "AssetStatusIDFilterComboBox"
        }
        CType(Me.AssetStatusIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).IsFilter = True
        CType(Me.AssetStatusIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).Height = 23


        Me.AssetStatusIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
            .IsFilterLabel = True,
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Asset Status:"
        }

        CType(Me.AssetStatusIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        CType(Me.AssetStatusIDFilterComboBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

        ' The label reads "Owner:", the same caption given to the OwnerClientName grid column.
        Me.OwnerClientIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {
            .Name = "OwnerClientIDFilterComboBox"
        }
        CType(Me.OwnerClientIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).IsFilter = True
        CType(Me.OwnerClientIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).Height = 23


        Me.OwnerClientIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
            .IsFilterLabel = True,
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Owner:"
        }

        CType(Me.OwnerClientIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        CType(Me.OwnerClientIDFilterComboBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

        ' Its label "Asset Type:" matches the caption of the AssetTypeName column.
        Me.AssetTypeIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {
            .Name = "AssetTypeIDFilterComboBox"
        }
        CType(Me.AssetTypeIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).IsFilter = True
        CType(Me.AssetTypeIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).Height = 23


        Me.AssetTypeIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
            .IsFilterLabel = True,
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Asset Type:"
        }

        CType(Me.AssetTypeIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        CType(Me.AssetTypeIDFilterComboBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

        ' Its label is "Model:", the same short caption as the AssetModelName column.
        Me.AssetModelIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {
            .Name = "AssetModelIDFilterComboBox"
        }
        CType(Me.AssetModelIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).IsFilter = True
        CType(Me.AssetModelIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).Height = 23


        Me.AssetModelIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
            .IsFilterLabel = True,
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Model:"
        }

        CType(Me.AssetModelIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        CType(Me.AssetModelIDFilterComboBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

        ' The last combo box filter; its label matches the caption of the ManufacturerName column.
        Me.ManufacturerIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {
            .Name = "ManufacturerIDFilterComboBox"
        }
        CType(Me.ManufacturerIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).IsFilter = True
        CType(Me.ManufacturerIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).Height = 23


        Me.ManufacturerIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
            .IsFilterLabel = True,
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Manufacturer:"
        }

        CType(Me.ManufacturerIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        CType(Me.ManufacturerIDFilterComboBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

        ' The last filter pair and the third text box filter; its label "Serial No:" echoes the
        ' AssetSerialNo column caption.
        Me.AssetSerialNoFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
            .Name = "AssetSerialNoFilterTextBox"
        }
        CType(Me.AssetSerialNoFilterTextBox, RalnoRo.WinForms.Controls.Base.BaseControl).IsFilter = True
        CType(Me.AssetSerialNoFilterTextBox, RalnoRo.WinForms.Controls.Base.BaseControl).Height = 23


        Me.AssetSerialNoFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
            .IsFilterLabel = True,
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Serial No:"
        }

        CType(Me.AssetSerialNoFilterTextBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        CType(Me.AssetSerialNoFilterTextBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

        ' GridColumn takes 25 positional arguments, so an edit must keep every position in place.
        ' The bookkeeping columns all use ColumnType.Text, PermissionType.Hidden, no pinning,
        ' MiddleLeft alignment and Nothing or False in the remaining slots.
        Grid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Differs from the other bookkeeping columns in two positions: 21 in the fourth argument,
        ' and PinnedColumnPosition.Left, which in the Telerik grid pins the column to the left
        ' edge.
        Grid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Names come from the data layer's Fields constants. They are fully qualified because
        ' inside this class the bare name Fields resolves to this class itself.
        Grid_Columns.AssetModelID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.Fields.ASSETMODELID, RalnoRo.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetStatusID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.Fields.ASSETSTATUSID, RalnoRo.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetTypeID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.Fields.ASSETTYPEID, RalnoRo.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ConsignmentClientID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.Fields.CONSIGNMENTCLIENTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.LocationID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.Fields.LOCATIONID, RalnoRo.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ManufacturerID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.Fields.MANUFACTURERID, RalnoRo.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.OwnerClientID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.Fields.OWNERCLIENTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SalesOrderLineID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.Fields.SALESORDERLINEID, RalnoRo.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Hidden Text columns, unlike the Integer ID columns built around them.
        Grid_Columns.StockCageStockLocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.Fields.STOCKCAGESTOCKLOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StockLayerStockLocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.Fields.STOCKLAYERSTOCKLOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The ninth and last Integer ID column; every ID column is Hidden.
        Grid_Columns.TrafficLightID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.Fields.TRAFFICLIGHTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The first visible column switches to PermissionType.ReadOnly, a caption in the third
        ' position, a number in the eleventh and "Check In" in the fourteenth. The number varies
        ' between columns, for example 25 here, 152 for the full location name and 20 for the
        ' receipt reference.
        Grid_Columns.AssetSerialNo = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.Fields.ASSETSERIALNO, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Check In", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' vbCrLf splits the caption into two lines, "Stock Cage" and "Ref & Layer".
        Grid_Columns.StockLayerStockLocationFullName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.Fields.STOCKLAYERSTOCKLOCATIONFULLNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Stock Cage" & vbCrLf & "Ref & Layer", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 152, Nothing, Nothing, "Check In", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Captions built with vbCrLf, as here, appear on two lines wherever the text is drawn;
        ' single-word captions such as "Owner" stay on one.
        Grid_Columns.ServiceContractName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.Fields.SERVICECONTRACTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Service" & vbCrLf & "Contract", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Check In", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Captioned "Check In Status" while bound to the asset match type name field constant.
        Grid_Columns.AssetMatchTypeName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.Fields.ASSETMATCHTYPENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Check In" & vbCrLf & "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 40, Nothing, Nothing, "Check In", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetStatusName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.Fields.ASSETSTATUSNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Asset Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Check In", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ConsignmentClientName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.Fields.CONSIGNMENTCLIENTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Consignment" & vbCrLf & "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Check In", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Captioned "Receipt Ref No" while bound to the weighbridge ticket name field constant.
        Grid_Columns.WeighbridgeTicketName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.Fields.WEIGHBRIDGETICKETNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Receipt" & vbCrLf & "Ref No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 20, Nothing, Nothing, "Check In", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only visible column with a number in the fourth position (90) rather than the
        ' eleventh, and the only one aligned MiddleCenter. The same "dd MMM yyyy" string fills two
        ' positions, giving a two-digit day, an abbreviated month name and a four-digit year.
        Grid_Columns.CheckedInDate = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.Fields.CHECKEDINDATE, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Checked In" & vbCrLf & "Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Check In", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        Grid_Columns.OwnerClientName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.Fields.OWNERCLIENTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Owner", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Check In", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetTypeName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.Fields.ASSETTYPENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Asset Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Check In", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetModelName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.Fields.ASSETMODELNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Model", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Check In", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ManufacturerName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.Fields.MANUFACTURERNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Manufacturer", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Check In", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Badge and Label follow the same ReadOnly Text pattern with 50 in the eleventh position.
        Grid_Columns.BadgeClientName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.Fields.BADGECLIENTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Badge", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Check In", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.LabelClientName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.Fields.LABELCLIENTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Label", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Check In", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Created only after all 31 Grid_Columns properties are set, because the grid receives the
        ' structure's Type rather than the column objects, and the Shared properties are all that
        ' type holds. If this line moved above the column assignments and the grid read them while
        ' being constructed, it would find Nothing or columns left from a previous instance. The
        ' third argument is the SALESORDERLINEID constant, and "Check In" matches the group string
        ' used above.
        Me.Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.Fields.SALESORDERLINEID, RalnoRo.WinForms.Security.PermissionType.None, False, False, True, False, False, False, "Check In", False, Nothing, Nothing, Nothing, False, False)
        ' Wraps the single GridTab in a new list; the second argument "Grid" is the same string as
        ' GridTab.Name. GridTab is assigned earlier in the constructor, so the list holds a real
        ' tab rather than Nothing.
        Me.Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab) From {Me.GridTab},
"Grid")
        ' Runs last, once the strip exists, and is the only place the stored configuration is used
        ' in the shown code.
        Me.Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

End Class
End Namespace
