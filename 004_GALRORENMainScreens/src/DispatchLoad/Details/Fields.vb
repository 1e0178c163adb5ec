' Builds the controls of a dispatch load details screen in a single constructor: header labels,
' four tabs, Save, Cancel, action and export buttons, filter combo boxes, the main-tab input
' fields, and three grids whose columns sit in Shared properties of nested structures. Each
' control is created with its caption, name, height and permission settings, then stored in a
' read/write property so the code that consumes this object can reach it or replace it. The
' constructor's order matters. The Configuration is stored first. Each grid's columns are assigned
' before the Grid that takes the column structure's type. The TabStrip is built last, from the
' four tabs already created.
Imports RalnoRo.WinForms.Layout.Tabs

Namespace DispatchLoad.Details
    ''' <summary>
    ''' Holds the controls as separate properties rather than placing them on a form. Nothing here
    ''' sets a parent, location, docking or tab membership, so arranging the controls is left to
    ''' whatever uses this object through the IFields interface it implements.
    ''' </summary>
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Configuration received by the constructor. Its only use is wiring the TabStrip's custom
        ''' key handlers at the end of construction. It is ReadOnly, so it cannot be replaced after
        ''' New returns.
        ''' </summary>
        Private ReadOnly _cfg As Configuration


#Region " Header Panel "
        ''' <summary>
        ''' Every control property below has the same shape: an explicit Get and Set over a private
        ''' backing field declared just after it. The setter does no checking and no event rewiring.
        ''' Assigning a new control swaps the reference held here, while any code that already took
        ''' the old control keeps using it.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _HeaderPanelTitleLabel
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _HeaderPanelTitleLabel = value
            End Set
        End Property
        ''' <summary>
        ''' Backing field for the title label. It stays Nothing until the constructor assigns a new
        ''' Label, so reading the property before construction finishes returns Nothing.
        ''' </summary>
        Private _HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Subtitle label. The constructor gives it a font and a yellow fore colour but no caption,
        ''' so its text must come from code outside this class.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _HeaderPanelSubTitleLabel
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _HeaderPanelSubTitleLabel = value
            End Set
        End Property
        Private _HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Label for the signed-in user's name and role, filled once in the constructor from the
        ''' current user settings.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _HeaderPanelUserInfoLabel
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _HeaderPanelUserInfoLabel = value
            End Set
        End Property
        Private _HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' AppScreenID is the only nullable property in this class that starts with a value rather
        ''' than Nothing. The property is still an Integer?, so callers may set it to Nothing, and
        ''' code reading it has to allow for that.
        ''' </summary>
        Public Property AppScreenID As Integer?
            Get
                Return _AppScreenID
            End Get
            Set(value As Integer?)
                _AppScreenID = value
            End Set
        End Property
        ''' <summary>
        ''' Field initializers run before the constructor body, so this value is already present
        ''' when New starts, even though New never touches the property.
        ''' </summary>
        Private _AppScreenID As Integer? = 5652

#End Region

#Region " Tab Properties "
        ''' <summary>
        ''' The TabStrip stays Nothing until the last step of the constructor, after all four Tab
        ''' objects exist. Code that reads Tabs earlier in construction gets Nothing.
        ''' </summary>
        Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
            Get
                ' Returns the TabStrip reference as stored. No copy is made and no lazy creation
                ' happens.
                Return _Tabs
            End Get
            Set(value As RalnoRo.WinForms.Layout.Tabs.TabStrip)
                _Tabs = value
            End Set
        End Property
        Private _Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
        ''' <summary>
        ''' The main tab's Name is the same string passed as the second argument when the TabStrip
        ''' is built. Renaming one without the other breaks that match.
        ''' </summary>
        Public Property MainTab As RalnoRo.WinForms.Layout.Tabs.Tab
            Get
                Return _MainTab
            End Get
            Set(value As RalnoRo.WinForms.Layout.Tabs.Tab)
                _MainTab = value
            End Set
        End Property
        Private _MainTab As RalnoRo.WinForms.Layout.Tabs.Tab
        ''' <summary>
        ''' The three data tab names are StockLocation_DispatchPallet, SalesOrderLine and
        ''' DispatchLoadOrder. These reappear as prefixes in the names of the filter combos, export
        ''' buttons and grids. The pairing of control to tab is by name only, since nothing in this
        ''' class adds a control to a tab.
        ''' </summary>
        Public Property StockLocation_DispatchPalletTab As RalnoRo.WinForms.Layout.Tabs.Tab
            Get
                Return _StockLocation_DispatchPalletTab
            End Get
            Set(value As RalnoRo.WinForms.Layout.Tabs.Tab)
                _StockLocation_DispatchPalletTab = value
            End Set
        End Property
        Private _StockLocation_DispatchPalletTab As RalnoRo.WinForms.Layout.Tabs.Tab
        ''' <summary>
        ''' Tab captioned Assets. Its grid and filters carry the SalesOrderLine prefix.
        ''' </summary>
        Public Property SalesOrderLineTab As RalnoRo.WinForms.Layout.Tabs.Tab
            Get
                Return _SalesOrderLineTab
            End Get
            Set(value As RalnoRo.WinForms.Layout.Tabs.Tab)
                _SalesOrderLineTab = value
            End Set
        End Property
        Private _SalesOrderLineTab As RalnoRo.WinForms.Layout.Tabs.Tab
        ''' <summary>
        ''' Tab captioned Transport Costs. It has its own Save and Cancel pair and the
        ''' DispatchLoadOrder grid.
        ''' </summary>
        Public Property DispatchLoadOrderTab As RalnoRo.WinForms.Layout.Tabs.Tab
            Get
                Return _DispatchLoadOrderTab
            End Get
            Set(value As RalnoRo.WinForms.Layout.Tabs.Tab)
                _DispatchLoadOrderTab = value
            End Set
        End Property
        Private _DispatchLoadOrderTab As RalnoRo.WinForms.Layout.Tabs.Tab

#End Region


#Region " Control Properties "

        ''' <summary>
        ''' There are two Save and Cancel pairs: this one for the main details, and a second one for
        ''' the transport costs. Both Save buttons are data actions in the Dispatch security group.
        ''' Both Cancel buttons get neither the data-action flag nor a security group.
        ''' </summary>
        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _MainSaveButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                _MainSaveButton = value
            End Set
        End Property
        Private _MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Main Cancel button. In the constructor it gets the Name "CancelButton", the same Name
        ''' given to the transport costs Cancel button.
        ''' </summary>
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _MainCancelButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                _MainCancelButton = value
            End Set
        End Property
        Private _MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Save button for the transport costs tab. It is built exactly like the main Save button,
        ''' so the two differ only by which property holds them.
        ''' </summary>
        Public Property DispatchLoadOrderSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _DispatchLoadOrderSaveButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                _DispatchLoadOrderSaveButton = value
            End Set
        End Property
        Private _DispatchLoadOrderSaveButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property DispatchLoadOrderCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _DispatchLoadOrderCancelButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                _DispatchLoadOrderCancelButton = value
            End Set
        End Property
        Private _DispatchLoadOrderCancelButton As RalnoRo.WinForms.Controls.Buttons.Button


        ''' <summary>
        ''' Button captioned to add dispatch pallets. It is the only data-action button whose
        ''' security group is "Dispatch Pallets" rather than "Dispatch".
        ''' </summary>
        Public Property EditStockLocation_AssignDispatchLoadButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _EditStockLocation_AssignDispatchLoadButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                _EditStockLocation_AssignDispatchLoadButton = value
            End Set
        End Property
        Private _EditStockLocation_AssignDispatchLoadButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Dispatch action button. It is a data action in the Dispatch group, with its own access
        ''' letter so it does not clash with Save or Cancel.
        ''' </summary>
        Public Property DispatchButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _DispatchButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                _DispatchButton = value
            End Set
        End Property
        Private _DispatchButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' CancelLoadButton is separate from MainCancelButton. It has IsDataAction set and the
        ''' Dispatch group, while the main Cancel button has neither, and its caption uses a
        ''' different access letter.
        ''' </summary>
        Public Property CancelLoadButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _CancelLoadButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                _CancelLoadButton = value
            End Set
        End Property
        Private _CancelLoadButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Export button for the dispatch pallets data. Its long name is the tab prefix followed by
        ''' the button Name given in the constructor.
        ''' </summary>
        Public Property StockLocation_DispatchPallet_ExportDispatchLoad_StockLocationDispatchPalletButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _StockLocation_DispatchPallet_ExportDispatchLoad_StockLocationDispatchPalletButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                _StockLocation_DispatchPallet_ExportDispatchLoad_StockLocationDispatchPalletButton = value
            End Set
        End Property
        Private _StockLocation_DispatchPallet_ExportDispatchLoad_StockLocationDispatchPalletButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Export button for the assets data, built the same way as the pallet export button apart
        ''' from caption and Name.
        ''' </summary>
        Public Property SalesOrderLine_ExportDispatchLoad_AssetButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _SalesOrderLine_ExportDispatchLoad_AssetButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                _SalesOrderLine_ExportDispatchLoad_AssetButton = value
            End Set
        End Property
        Private _SalesOrderLine_ExportDispatchLoad_AssetButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' The four filter combo boxes are created with IsFilter set. Each has a companion label
        ''' created with IsFilterLabel set. The pallet tab has one filter, for the dispatch-to
        ''' client.
        ''' </summary>
        Public Property StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox = value
            End Set
        End Property
        Private _StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox_Label = value
            End Set
        End Property
        Private _StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' The asset type and model filters exist only for the SalesOrderLine tab. By name they
        ''' match the AssetTypeID and AssetModelID columns of that tab's grid.
        ''' </summary>
        Public Property SalesOrderLine_AssetTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _SalesOrderLine_AssetTypeIDFilterComboBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _SalesOrderLine_AssetTypeIDFilterComboBox = value
            End Set
        End Property
        Private _SalesOrderLine_AssetTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property SalesOrderLine_AssetTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _SalesOrderLine_AssetTypeIDFilterComboBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _SalesOrderLine_AssetTypeIDFilterComboBox_Label = value
            End Set
        End Property
        Private _SalesOrderLine_AssetTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property SalesOrderLine_AssetModelIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _SalesOrderLine_AssetModelIDFilterComboBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _SalesOrderLine_AssetModelIDFilterComboBox = value
            End Set
        End Property
        Private _SalesOrderLine_AssetModelIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property SalesOrderLine_AssetModelIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _SalesOrderLine_AssetModelIDFilterComboBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _SalesOrderLine_AssetModelIDFilterComboBox_Label = value
            End Set
        End Property
        Private _SalesOrderLine_AssetModelIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' The second dispatch-to client filter belongs to the assets tab. It is a separate object
        ''' from the pallet tab's combo, even though both labels read the same.
        ''' </summary>
        Public Property SalesOrderLine_DispatchToClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _SalesOrderLine_DispatchToClientIDFilterComboBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _SalesOrderLine_DispatchToClientIDFilterComboBox = value
            End Set
        End Property
        Private _SalesOrderLine_DispatchToClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property SalesOrderLine_DispatchToClientIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _SalesOrderLine_DispatchToClientIDFilterComboBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _SalesOrderLine_DispatchToClientIDFilterComboBox_Label = value
            End Set
        End Property
        Private _SalesOrderLine_DispatchToClientIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label


        '<TAB - Main>

        Public Property DispatchLoadID As Integer?
            Get
                ' Plain getter over the backing field. No control in this class is bound to this
                ' value.
                Return _DispatchLoadID
            End Get
            Set
                ' This setter, like those of the next three properties, omits the parameter list.
                ' VB then supplies an implicit Value of the property's type, Integer? here, which
                ' behaves the same as the explicit form used for the controls.
                _DispatchLoadID = Value
            End Set
        End Property
        ''' <summary>
        ''' Starts as Nothing, and the constructor does not assign it. Nothing therefore means no
        ''' load ID has been stored in this object yet.
        ''' </summary>
        Private _DispatchLoadID As Integer? = Nothing


        ''' <summary>
        ''' Nullable pallet count. It stays Nothing until outside code sets it. Nothing in this
        ''' class derives it from the pallet grid's rows.
        ''' </summary>
        Public Property DispatchPalletCount As Integer?
            Get
                Return _DispatchPalletCount
            End Get
            Set
                _DispatchPalletCount = Value
            End Set
        End Property
        Private _DispatchPalletCount As Integer? = Nothing


        ''' <summary>
        ''' Tri-state flag. Nothing, True and False are all possible, and Nothing is the starting
        ''' value, so checks against True or False also need to handle the unset case.
        ''' </summary>
        Public Property IsAllOpen As Boolean?
            Get
                Return _IsAllOpen
            End Get
            Set
                _IsAllOpen = Value
            End Set
        End Property
        Private _IsAllOpen As Boolean? = Nothing


        ''' <summary>
        ''' Nullable traffic light ID held on this object. Two of the grids also define a
        ''' TrafficLightID column, but this property is not linked to them here.
        ''' </summary>
        Public Property TrafficLightID As Integer?
            Get
                Return _TrafficLightID
            End Get
            Set
                _TrafficLightID = Value
            End Set
        End Property
        Private _TrafficLightID As Integer? = Nothing


        ''' <summary>
        ''' Each main-tab input has a matching _Label property. In the constructor the label
        ''' receives only the Dispatch security group, while its input control also gets a design
        ''' permission type.
        ''' </summary>
        Public Property AddedTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _AddedTextTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _AddedTextTextBox_Label = value
            End Set
        End Property
        Private _AddedTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' The text boxes for Added, Cancelled, Dispatched, load number and status get DataRead in
        ''' the constructor. Driver, haulier reference, notes and vehicle registration get
        ''' DataUpdate. That split is set at construction, not in these properties.
        ''' </summary>
        Public Property AddedTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Get
                Return _AddedTextTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
                _AddedTextTextBox = value
            End Set
        End Property
        Private _AddedTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property CancelledTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _CancelledTextTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _CancelledTextTextBox_Label = value
            End Set
        End Property
        Private _CancelledTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property CancelledTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Get
                Return _CancelledTextTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
                _CancelledTextTextBox = value
            End Set
        End Property
        Private _CancelledTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property DispatchDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _DispatchDateDatePicker_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _DispatchDateDatePicker_Label = value
            End Set
        End Property
        Private _DispatchDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Date picker for the dispatch date. The constructor sets its minimum and maximum values
        ''' and a day-first display format.
        ''' </summary>
        Public Property DispatchDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
            Get
                Return _DispatchDateDatePicker
            End Get
            Set(value As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker)
                _DispatchDateDatePicker = value
            End Set
        End Property
        Private _DispatchDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker

        Public Property DispatchedTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _DispatchedTextTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _DispatchedTextTextBox_Label = value
            End Set
        End Property
        Private _DispatchedTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property DispatchedTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Get
                Return _DispatchedTextTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
                _DispatchedTextTextBox = value
            End Set
        End Property
        Private _DispatchedTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property DispatchLoadNoTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _DispatchLoadNoTextTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _DispatchLoadNoTextTextBox_Label = value
            End Set
        End Property
        Private _DispatchLoadNoTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property DispatchLoadNoTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Get
                Return _DispatchLoadNoTextTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
                _DispatchLoadNoTextTextBox = value
            End Set
        End Property
        Private _DispatchLoadNoTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property DispatchLoadStatusNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _DispatchLoadStatusNameTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _DispatchLoadStatusNameTextBox_Label = value
            End Set
        End Property
        Private _DispatchLoadStatusNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property DispatchLoadStatusNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Get
                Return _DispatchLoadStatusNameTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
                _DispatchLoadStatusNameTextBox = value
            End Set
        End Property
        Private _DispatchLoadStatusNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property DriverNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _DriverNameTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _DriverNameTextBox_Label = value
            End Set
        End Property
        Private _DriverNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property DriverNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Get
                Return _DriverNameTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
                _DriverNameTextBox = value
            End Set
        End Property
        Private _DriverNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property HaulierBookingRefTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _HaulierBookingRefTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _HaulierBookingRefTextBox_Label = value
            End Set
        End Property
        Private _HaulierBookingRefTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property HaulierBookingRefTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Get
                Return _HaulierBookingRefTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
                _HaulierBookingRefTextBox = value
            End Set
        End Property
        Private _HaulierBookingRefTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property IsChargeableCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _IsChargeableCheckBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _IsChargeableCheckBox_Label = value
            End Set
        End Property
        Private _IsChargeableCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Check box for whether transport is chargeable. It has a label like the text inputs and
        ''' the DataUpdate design permission.
        ''' </summary>
        Public Property IsChargeableCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
            Get
                Return _IsChargeableCheckBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox)
                _IsChargeableCheckBox = value
            End Set
        End Property
        Private _IsChargeableCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox

        Public Property LoadTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _LoadTypeIDComboBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _LoadTypeIDComboBox_Label = value
            End Set
        End Property
        Private _LoadTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Load type combo box. It is one of two main-tab inputs the constructor marks as required.
        ''' </summary>
        Public Property LoadTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _LoadTypeIDComboBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _LoadTypeIDComboBox = value
            End Set
        End Property
        Private _LoadTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Property NotesTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _NotesTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _NotesTextBox_Label = value
            End Set
        End Property
        Private _NotesTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Notes text box. It is the only input set to multi-line.
        ''' </summary>
        Public Property NotesTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Get
                Return _NotesTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
                _NotesTextBox = value
            End Set
        End Property
        Private _NotesTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property VehicleRegTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _VehicleRegTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _VehicleRegTextBox_Label = value
            End Set
        End Property
        Private _VehicleRegTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property VehicleRegTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Get
                Return _VehicleRegTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
                _VehicleRegTextBox = value
            End Set
        End Property
        Private _VehicleRegTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property HaulierIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _HaulierIDComboBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _HaulierIDComboBox_Label = value
            End Set
        End Property
        Private _HaulierIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Haulier combo box. It is the second required main-tab input, alongside the load type.
        ''' </summary>
        Public Property HaulierIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _HaulierIDComboBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _HaulierIDComboBox = value
            End Set
        End Property
        Private _HaulierIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        '<GRID>
        Public Property StockLocation_DispatchPalletGrid As RalnoRo.WinForms.Controls.Grids.Grid
            Get
                Return _StockLocation_DispatchPalletGrid
            End Get
            Set(value As RalnoRo.WinForms.Controls.Grids.Grid)
                _StockLocation_DispatchPalletGrid = value
            End Set
        End Property
        ''' <summary>
        ''' Backing field for the pallet grid. It is assigned near the end of the constructor, after
        ''' all the grid's columns exist.
        ''' </summary>
        Private _StockLocation_DispatchPalletGrid As RalnoRo.WinForms.Controls.Grids.Grid
        '<GRID COLUMNS>
        Friend Structure StockLocation_DispatchPalletGrid_Columns
            ''' <summary>
            ''' Shared properties inside a Friend Structure act as a named set of column slots. The
            ''' structure is never instantiated here; only its type is passed to the Grid. Because
            ''' the slots are Shared, all Fields objects use one set, and constructing another
            ''' Fields replaces the column objects the earlier one stored.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' COLUMN_ERRORFLAG, like the other COLUMN_ names here, is one of six bookkeeping slots
            ''' that open each of the three column structures in the same order.
            ''' </summary>
            Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' DispatchLoadID through TrafficLightID hold IDs. The constructor builds them as
            ''' Numeric columns with no caption and PermissionType.None, the same as the bookkeeping
            ''' columns.
            ''' </summary>
            Public Shared Property DispatchLoadID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DispatchOrderID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DispatchPalletStockLocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DispatchToClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' From DispatchPalletStockLocationName on, the columns get captions, DataRead and the
            ''' Dispatch security group in the constructor.
            ''' </summary>
            Public Shared Property DispatchPalletStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DispatchOrderNo As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property LocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property StockLocationStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ConsignmentClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DispatchToClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DispatchToShortAddress As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property SalesOrderLine_IsInStockCount As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property LayerCount As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property StockLocationStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' ClearButton holds a Button-type column captioned X, named by a literal string rather
            ''' than a DAL field constant.
            ''' </summary>
            Public Shared Property ClearButton As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Dropdown column whose menu lists two related screens, the pallet details and the
            ''' dispatch order details.
            ''' </summary>
            Public Shared Property GridDropdownButton As RalnoRo.WinForms.Controls.Grids.GridColumn
        End Structure
        Public Property SalesOrderLineGrid As RalnoRo.WinForms.Controls.Grids.Grid
            Get
                Return _SalesOrderLineGrid
            End Get
            Set(value As RalnoRo.WinForms.Controls.Grids.Grid)
                _SalesOrderLineGrid = value
            End Set
        End Property
        ''' <summary>
        ''' Backing field for the assets grid. It follows the same order as the pallet grid: its
        ''' columns first, then the grid itself.
        ''' </summary>
        Private _SalesOrderLineGrid As RalnoRo.WinForms.Controls.Grids.Grid
        '<GRID COLUMNS>
        Friend Structure SalesOrderLineGrid_Columns
            ''' <summary>
            ''' Bookkeeping slots for the assets grid, with the same six names and order as in the
            ''' pallet grid structure.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Eight ID columns, from AssetID to TrafficLightID, none of them captioned in the
            ''' constructor. AssetTypeID, AssetModelID and DispatchToClientID share their names with
            ''' the three filter combos on this tab.
            ''' </summary>
            Public Shared Property AssetID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property AssetModelID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property AssetTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DispatchLoadID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DispatchOrderID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DispatchToClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property SalesOrderLineID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Display columns start here. Each is given a caption and DataRead when built.
            ''' </summary>
            Public Shared Property AssetSerialNo As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property LocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property StockLocationStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DispatchLayerStockLocationFullName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DispatchOrderNo As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DispatchToClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ConsignmentClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property OwnerClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property AssetTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property AssetModelName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ModelGroupName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ReturnReasonName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property CriticalFailureCategoryName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property AssetStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DispatchApprovedStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Dropdown column for this grid. Its menu offers asset details and dispatch order
            ''' details.
            ''' </summary>
            Public Shared Property GridDropdownButton As RalnoRo.WinForms.Controls.Grids.GridColumn
        End Structure
        Public Property DispatchLoadOrderGrid As RalnoRo.WinForms.Controls.Grids.Grid
            Get
                Return _DispatchLoadOrderGrid
            End Get
            Set(value As RalnoRo.WinForms.Controls.Grids.Grid)
                _DispatchLoadOrderGrid = value
            End Set
        End Property
        ''' <summary>
        ''' Backing field for the transport costs grid. It is the only grid with editable data
        ''' columns.
        ''' </summary>
        Private _DispatchLoadOrderGrid As RalnoRo.WinForms.Controls.Grids.Grid
        '<GRID COLUMNS>
        Friend Structure DispatchLoadOrderGrid_Columns
            ''' <summary>
            ''' Bookkeeping slots, the third copy of the same six names.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Only two ID columns here, DispatchLoadID and DispatchLoadOrderID. The dispatch order
            ''' ID is a visible, editable combo column instead.
            ''' </summary>
            Public Shared Property DispatchLoadID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DispatchLoadOrderID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DispatchOrderID As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' TransportCost is the only currency column in the file and the only summed column in
            ''' this grid.
            ''' </summary>
            Public Shared Property TransportCost As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property LastUpdatedText As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' EditDispatchOrderButton and DeleteButton are Button-type columns pinned to the right
            ''' when built.
            ''' </summary>
            Public Shared Property EditDispatchOrderButton As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DeleteButton As RalnoRo.WinForms.Controls.Grids.GridColumn
        End Structure

#End Region


        ''' <summary>
        ''' Runs in stages. It stores the configuration, builds the header labels, then the tabs,
        ''' buttons, filters and main-tab inputs, then the three grids with their columns, and
        ''' finally the TabStrip. Each stage only uses objects created in earlier stages.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            ' Stored before any control is built, although only the final TabStrip call uses it. A
            ' Nothing configuration is not checked here and passes straight through to that call.
            _cfg = configuration
#Region " Header Panel "

            ' Fonts come from StyleHelper.GetFont at 14, 12 and 8.25 points for the title,
            ' subtitle and user info. Both Boolean arguments are False in all three calls. The
            ' title is the only header label with a fixed caption.
            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Dispatch Load Details"}

            ' Subtitle gets its font and a yellow fore colour but no caption at construction.
            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}

            ' The caption joins DisplayName and UserRole with " - ", so a user whose role is
            ' Supervisor shows as their name, then " - Supervisor". The string is computed once
            ' here, so a later change of current user is not reflected unless the caption is set
            ' again. AutoSize is off and the text aligns top right.
            HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
                .Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25F, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

#End Region

#Region " Tabs "

            'MAIN
            MainTab = New RalnoRo.WinForms.Layout.Tabs.Tab() With {.Name = "Main", .Caption = "Main Details"}
            ' Each tab is put in the Dispatch security group right after it is created.
            ' ControlPermissions is read, not created, here, so a new Tab must already expose that
            ' object or this line throws NullReferenceException.
            MainTab.ControlPermissions.SecurityGroup = "Dispatch"


            ' Both Cancel buttons are built identically and both get the Name "CancelButton", so
            ' code that finds buttons by Name cannot tell them apart from that value alone.
            ' DefaultTabStop is False on all four Save and Cancel buttons, and all four are 29
            ' high.
            MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}

            ' Save gets no Name, unlike Cancel. The ampersand before S marks S as the access key
            ' in the usual WinForms way, as the ampersand in &Cancel does for C.
            MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "Dispatch"


            '<TAB PAGES>
            'StockLocation DispatchPallets
            StockLocation_DispatchPalletTab = New RalnoRo.WinForms.Layout.Tabs.Tab() With {.Name = "StockLocation_DispatchPallet", .Caption = "Dispatch Pallets"}
            ' The Dispatch Pallets tab gets the same Dispatch security group as the main tab.
            StockLocation_DispatchPalletTab.ControlPermissions.SecurityGroup = "Dispatch"

            'SalesOrderLine Assets
            SalesOrderLineTab = New RalnoRo.WinForms.Layout.Tabs.Tab() With {.Name = "SalesOrderLine", .Caption = "Assets"}
            ' The Assets tab is also placed in the Dispatch group. Permission differences on this
            ' tab come from its columns and filters, not the tab itself.
            SalesOrderLineTab.ControlPermissions.SecurityGroup = "Dispatch"

            'DispatchLoadOrder TransportCosts
            DispatchLoadOrderTab = New RalnoRo.WinForms.Layout.Tabs.Tab() With {.Name = "DispatchLoadOrder", .Caption = "Transport Costs"}
            ' The Transport Costs tab uses the Dispatch group, like the other three tabs.
            DispatchLoadOrderTab.ControlPermissions.SecurityGroup = "Dispatch"

            ' Second Cancel button, identical to the main one, including the Name "CancelButton".
            DispatchLoadOrderCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}

            ' Second Save button. Like the main Save, it is a data action with no Name, tied to
            ' the Dispatch group on the next line.
            DispatchLoadOrderSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            DispatchLoadOrderSaveButton.ControlPermissions.SecurityGroup = "Dispatch"

            ' The action buttons choose distinct access letters: d for the add pallets button, p
            ' for Dispatch and l for the load Cancel. None of them clashes with the C of &Cancel
            ' or the S of &Save.
            EditStockLocation_AssignDispatchLoadButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
                .Caption = "A&dd Dispatch Pallets",
                .Name = "EditStockLocation_AssignDispatchLoad",
                .Height = 29,
                .IsDataAction = True
            }
            ' This is the one data-action button tied to "Dispatch Pallets" instead of "Dispatch",
            ' so its permission is set against a different group from the Save, Dispatch and
            ' Cancel load buttons.
            EditStockLocation_AssignDispatchLoadButton.ControlPermissions.SecurityGroup = "Dispatch Pallets"

            ' Dispatch is marked IsDataAction, as are both Save buttons and the add and cancel
            ' load buttons. The export buttons are the only ones explicitly set False.
            DispatchButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
                .Caption = "Dis&patch",
                .Name = "Dispatch",
                .Height = 29,
                .IsDataAction = True
            }
            DispatchButton.ControlPermissions.SecurityGroup = "Dispatch"

            ' The caption's access letter is l rather than C, because &Cancel already takes C on
            ' the Cancel buttons.
            CancelLoadButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
                .Caption = "Cance&l",
                .Name = "CancelLoad",
                .Height = 29,
                .IsDataAction = True
            }
            CancelLoadButton.ControlPermissions.SecurityGroup = "Dispatch"

            ' Both export buttons are 23 high with IsDataAction False, unlike the 29-high action
            ' buttons. Their Names start with ExportDispatchLoad_ followed by the kind of row
            ' exported, and both use x as the access letter.
            StockLocation_DispatchPallet_ExportDispatchLoad_StockLocationDispatchPalletButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
                .Caption = "E&xport Dispatch Pallets to Excel",
                .Name = "ExportDispatchLoad_StockLocationDispatchPallet",
                .Height = 23,
                .IsDataAction = False
            }
            ' Export rights come from the "Dispatch Load Reports" group, not "Dispatch". A user
            ' can be set up for one of these groups without the other.
            StockLocation_DispatchPallet_ExportDispatchLoad_StockLocationDispatchPalletButton.ControlPermissions.SecurityGroup = "Dispatch Load Reports"

            ' Asset export button, built the same way as the pallet export apart from caption and
            ' Name.
            SalesOrderLine_ExportDispatchLoad_AssetButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
                .Caption = "E&xport Assets to Excel",
                .Name = "ExportDispatchLoad_Asset",
                .Height = 23,
                .IsDataAction = False
            }
            SalesOrderLine_ExportDispatchLoad_AssetButton.ControlPermissions.SecurityGroup = "Dispatch Load Reports"

            ' Each filter combo's Name equals its property name, tab prefix included, which keeps
            ' the name unique even though two combos filter on the dispatch-to client. All filter
            ' combos are 23 high.
            StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox", .IsFilter = True, .Height = 23}
            ' Filter combos and their labels get DesignPermissionType DataUpdate but no
            ' SecurityGroup. The main-tab labels are the opposite: a group but no permission type.
            StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataUpdate

            ' "Dispatch To Client:" is used by two labels, this one for the pallet tab and another
            ' at the end of this block for the assets tab. Each tab keeps its own combo and label
            ' objects.
            StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .Caption = "Dispatch To Client:"}
            StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataUpdate

            ' Asset type filter. It has the same settings as the other filter combos, only the
            ' Name and caption differ.
            SalesOrderLine_AssetTypeIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "SalesOrderLine_AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            SalesOrderLine_AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataUpdate

            SalesOrderLine_AssetTypeIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .Caption = "Asset Type:"}
            SalesOrderLine_AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataUpdate

            ' Model filter on the assets tab. Its label reads "Model:", matching the caption of
            ' the AssetModelName column.
            SalesOrderLine_AssetModelIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "SalesOrderLine_AssetModelIDFilterComboBox", .IsFilter = True, .Height = 23}
            SalesOrderLine_AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataUpdate

            SalesOrderLine_AssetModelIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .Caption = "Model:"}
            SalesOrderLine_AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataUpdate

            ' Dispatch-to client filter for the assets tab, separate from the pallet tab's combo.
            SalesOrderLine_DispatchToClientIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "SalesOrderLine_DispatchToClientIDFilterComboBox", .IsFilter = True, .Height = 23}
            SalesOrderLine_DispatchToClientIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataUpdate

            SalesOrderLine_DispatchToClientIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .Caption = "Dispatch To Client:"}
            SalesOrderLine_DispatchToClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataUpdate


            '<TAB - Main>

            AddedTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "AddedTextTextBox", .Height = 23}
            ' Name matches the property name, as it does for all thirteen main-tab inputs. The
            ' security group and design permission are set on the two lines that follow, so any
            ' further input added here needs both lines as well.
            AddedTextTextBox.ControlPermissions.SecurityGroup = "Dispatch"
            ' DataRead is used on the five display-only boxes: added, cancelled, dispatched, load
            ' number and status. The other main-tab inputs get DataUpdate.
            AddedTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataRead

            AddedTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Added:"}
            AddedTextTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch"

            ' Cancelled text box. It is handled the same way as the added and dispatched boxes and
            ' has no MaxLength set.
            CancelledTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "CancelledTextTextBox", .Height = 23}
            CancelledTextTextBox.ControlPermissions.SecurityGroup = "Dispatch"
            CancelledTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataRead

            CancelledTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Cancelled:"}
            CancelledTextTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch"

            ' CDate parses the MinValue and MaxValue strings using the current culture. Both
            ' strings have 01 as day and month, so they read the same whether the culture puts the
            ' day or the month first. The display format is two-digit day, two-digit month,
            ' four-digit year, day first.
            DispatchDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker() With {.Name = "DispatchDateDatePicker", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd/MM/yyyy", .Height = 23}
            DispatchDateDatePicker.ControlPermissions.SecurityGroup = "Dispatch"
            ' The dispatch date picker is editable under DataUpdate, unlike the dispatched text
            ' box next to it.
            DispatchDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataUpdate

            DispatchDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Dispatch Date:"}
            DispatchDateDatePicker_Label.ControlPermissions.SecurityGroup = "Dispatch"

            DispatchedTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "DispatchedTextTextBox", .Height = 23}
            DispatchedTextTextBox.ControlPermissions.SecurityGroup = "Dispatch"
            DispatchedTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataRead

            DispatchedTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Dispatched:"}
            DispatchedTextTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch"

            ' Load number and status boxes carry no MaxLength and are DataRead, so they show
            ' values rather than collect them.
            DispatchLoadNoTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "DispatchLoadNoTextTextBox", .Height = 23}
            DispatchLoadNoTextTextBox.ControlPermissions.SecurityGroup = "Dispatch"
            DispatchLoadNoTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataRead

            DispatchLoadNoTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Dispatch Load No:"}
            DispatchLoadNoTextTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch"

            DispatchLoadStatusNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "DispatchLoadStatusNameTextBox", .Height = 23}
            DispatchLoadStatusNameTextBox.ControlPermissions.SecurityGroup = "Dispatch"
            DispatchLoadStatusNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataRead

            DispatchLoadStatusNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Status:"}
            DispatchLoadStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch"

            ' Each editable text input sets its own MaxLength: 50 for the driver here, 25 for the
            ' haulier booking reference, 15 for the vehicle registration and 250000 for the notes.
            ' The DataRead boxes set none.
            DriverNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "DriverNameTextBox", .MaxLength = 50, .Height = 23}
            DriverNameTextBox.ControlPermissions.SecurityGroup = "Dispatch"
            DriverNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataUpdate

            DriverNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Driver:"}
            DriverNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch"

            ' Haulier booking reference, limited to 25 characters.
            HaulierBookingRefTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "HaulierBookingRefTextBox", .MaxLength = 25, .Height = 23}
            HaulierBookingRefTextBox.ControlPermissions.SecurityGroup = "Dispatch"
            HaulierBookingRefTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataUpdate

            HaulierBookingRefTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Haulier Booking Ref:"}
            HaulierBookingRefTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch"

            ' The check box has a separate label control, like the text inputs, rather than using
            ' its own caption.
            IsChargeableCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsChargeableCheckBox", .Height = 23}
            IsChargeableCheckBox.ControlPermissions.SecurityGroup = "Dispatch"
            IsChargeableCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataUpdate

            IsChargeableCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Transport Chargeable?:"}
            IsChargeableCheckBox_Label.ControlPermissions.SecurityGroup = "Dispatch"

            ' Load type and haulier are the only main-tab inputs with IsRequired True, and only
            ' their labels end in " *". The on-screen asterisk therefore matches the required
            ' flag, and the two should be changed together.
            LoadTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "LoadTypeIDComboBox", .IsRequired = True, .Height = 23}
            LoadTypeIDComboBox.ControlPermissions.SecurityGroup = "Dispatch"
            LoadTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataUpdate

            ' The trailing " *" marks the required load type field.
            LoadTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Load Type: *"}
            LoadTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Dispatch"

            ' Notes is multi-line with a 250000-character limit, far above the other inputs, yet
            ' it starts at Height 23 like the single-line boxes.
            NotesTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "NotesTextBox", .MaxLength = 250000, .IsMultiLine = True, .Height = 23}
            NotesTextBox.ControlPermissions.SecurityGroup = "Dispatch"
            NotesTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataUpdate

            NotesTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Notes:"}
            NotesTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch"

            ' Vehicle registration, with the smallest length limit of the text inputs, 15
            ' characters.
            VehicleRegTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "VehicleRegTextBox", .MaxLength = 15, .Height = 23}
            VehicleRegTextBox.ControlPermissions.SecurityGroup = "Dispatch"
            VehicleRegTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataUpdate

            VehicleRegTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Vehicle Reg:"}
            VehicleRegTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch"

            ' Second required combo, paired with a starred label on the lines below.
            HaulierIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "HaulierIDComboBox", .IsRequired = True, .Height = 23}
            HaulierIDComboBox.ControlPermissions.SecurityGroup = "Dispatch"
            HaulierIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataUpdate

            ' Label text ends in " *" to match IsRequired on the haulier combo.
            HaulierIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Haulier: *"}
            HaulierIDComboBox_Label.ControlPermissions.SecurityGroup = "Dispatch"


            '</TAB - Main>
            '</TAB PAGES>
            '<GRIDS>

            '<GRID - StockLocation_DispatchPallet>
            StockLocation_DispatchPalletGrid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' With COLUMN_ISVALID above, this starts the six bookkeeping columns that open each
            ' grid. Their names are literal strings rather than DAL field constants, and each is
            ' built as a TextBox column with no caption and PermissionType.None.
            StockLocation_DispatchPalletGrid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            StockLocation_DispatchPalletGrid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            StockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Of the bookkeeping columns, COLUMN_ERRORBUTTON alone has a non-Nothing fourth
            ' argument, and it alone is pinned left using Telerik's PinnedColumnPosition.Left, so
            ' it stays at the left edge while the grid scrolls sideways.
            StockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            StockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Data columns take their names from the StockLocation_DispatchPalletList.Fields
            ' constants, so a column is matched to a DAL field by that constant rather than by a
            ' string typed here.
            StockLocation_DispatchPalletGrid_Columns.DispatchLoadID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DispatchPalletList.Fields.DISPATCHLOADID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            StockLocation_DispatchPalletGrid_Columns.DispatchOrderID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DispatchPalletList.Fields.DISPATCHORDERID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            StockLocation_DispatchPalletGrid_Columns.DispatchPalletStockLocationID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DispatchPalletList.Fields.DISPATCHPALLETSTOCKLOCATIONID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            StockLocation_DispatchPalletGrid_Columns.DispatchToClientID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DispatchPalletList.Fields.DISPATCHTOCLIENTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            StockLocation_DispatchPalletGrid_Columns.TrafficLightID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DispatchPalletList.Fields.TRAFFICLIGHTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' This is the first column with a caption, DataRead and the Dispatch security group.
            ' The ID columns above have none of these.
            StockLocation_DispatchPalletGrid_Columns.DispatchPalletStockLocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DispatchPalletList.Fields.DISPATCHPALLETSTOCKLOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Dispatch Pallet Ref", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataRead, False, False, False, False, 75, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' vbCrLf in the caption splits the header over two lines. The custom format
            ' "################0" prints at least one digit and no group separator, so 12345 shows
            ' as 12345 and 0 shows as 0. "d0" also gives plain digits. All captioned numeric
            ' columns in this file are aligned MiddleRight.
            StockLocation_DispatchPalletGrid_Columns.DispatchOrderNo = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DispatchPalletList.Fields.DISPATCHORDERNO, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, "Dispatch" & vbCrLf & "Order No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataRead, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)

            StockLocation_DispatchPalletGrid_Columns.LocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DispatchPalletList.Fields.LOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataRead, False, False, False, False, 50, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The stock location name column comes from the STOCKLOCATIONSTOCKLOCATIONNAME field.
            ' In the assets grid a column with the same field name is captioned over two lines.
            StockLocation_DispatchPalletGrid_Columns.StockLocationStockLocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DispatchPalletList.Fields.STOCKLOCATIONSTOCKLOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Stock Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataRead, False, False, False, False, 75, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Two-line header, with "Consignment" above "Client".
            StockLocation_DispatchPalletGrid_Columns.ConsignmentClientName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DispatchPalletList.Fields.CONSIGNMENTCLIENTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Consignment" & vbCrLf & "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataRead, False, False, False, False, 50, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            StockLocation_DispatchPalletGrid_Columns.DispatchToClientName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DispatchPalletList.Fields.DISPATCHTOCLIENTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Dispatch To" & vbCrLf & "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataRead, False, False, False, False, 50, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Short dispatch address column, built like the other text columns with DataRead and
            ' the Dispatch group.
            StockLocation_DispatchPalletGrid_Columns.DispatchToShortAddress = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DispatchPalletList.Fields.DISPATCHTOSHORTADDRESS, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Dispatch Address", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataRead, False, False, False, False, 164, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' ColumnSummaryType.Sum with "n0" totals this column. For three pallets holding 4, 10
            ' and 6 assets the summary shows 20. n0 adds the culture's group separator, so 1234
            ' appears as 1,234 in an English culture.
            StockLocation_DispatchPalletGrid_Columns.SalesOrderLine_IsInStockCount = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DispatchPalletList.Fields.SALESORDERLINE_ISINSTOCKCOUNT, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, "No of Assets", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataRead, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

            ' The layer count uses the same n0 formats but ColumnSummaryType.None, so asset counts
            ' are totalled and layer counts are not.
            StockLocation_DispatchPalletGrid_Columns.LayerCount = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DispatchPalletList.Fields.LAYERCOUNT, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, "No of Layers", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataRead, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

            StockLocation_DispatchPalletGrid_Columns.StockLocationStatusName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DispatchPalletList.Fields.STOCKLOCATIONSTATUSNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataRead, False, False, False, False, 50, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' ClearButton is a Button-type column captioned X, pinned right, with DataUpdate and
            ' its second Boolean set True. DispatchLoadOrderGrid's DeleteButton is the only other
            ' column built with that combination.
            StockLocation_DispatchPalletGrid_Columns.ClearButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("STOCKLOCATION_DISPATCHPALLETGRID_CLEARBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.DataUpdate, False, True, False, False, Nothing, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            'New Grid Dropdown
            Dim gridEditStockLocation_DispatchPalletButtonItem As New RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem(
                "STOCKLOCATION_DISPATCHPALLETGRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON",
                "Dispatch Pallet Details >>",
                Nothing,
                "GridDropdownButton",
                "Dispatch Pallets",
                True,
                False,
                RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard,
                Nothing,
                Nothing)

            ' Both menu items repeat the string "GridDropdownButton", the same Name given to the
            ' dropdown column built next. The first item passes True in its sixth argument and
            ' this one passes False. Each item names its own security group: "Dispatch Pallets"
            ' for the one above and "Dispatch Order Detail" here.
            Dim gridEditDispatchOrderButtonItem As New RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem(
                "STOCKLOCATION_DISPATCHPALLETGRID_EDITDISPATCHORDERBUTTON",
                "Dispatch Order Details >>",
                Nothing,
                "GridDropdownButton",
                "Dispatch Order Detail",
                False,
                False,
                RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard,
                Nothing,
                Nothing)

            ' Both menu items must exist before this line, because they are placed in the List
            ' passed to this constructor. The column itself sits in the "Universal Full Access"
            ' group, while its items keep their own groups.
            StockLocation_DispatchPalletGrid_Columns.GridDropdownButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GridDropdownButton", RalnoRo.WinForms.Controls.Grids.ColumnType.DropDownButton, "View Related >>", 100, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.DataUpdate, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem) From {gridEditStockLocation_DispatchPalletButtonItem, gridEditDispatchOrderButtonItem}, Nothing, Nothing, Nothing)

            ' The Grid gets the structure's type, not column instances. Every Shared column above
            ' must already be assigned here; building the Grid earlier would hand it a type whose
            ' properties are still Nothing. The third argument is the same field constant as the
            ' DispatchPalletStockLocationID column. Its Boolean flags differ from
            ' SalesOrderLineGrid's only in the fifth, which is True here.
            StockLocation_DispatchPalletGrid = New RalnoRo.WinForms.Controls.Grids.Grid("StockLocation_DispatchPalletGrid", GetType(StockLocation_DispatchPalletGrid_Columns), GALROREN.Common.DAL.Silos.StockLocation_DispatchPalletList.Fields.DISPATCHPALLETSTOCKLOCATIONID, RalnoRo.WinForms.Security.PermissionType.DataUpdate, False, False, True, False, True, False, "Dispatch", False, Nothing, Nothing, Nothing, False, False)
            '</GRID - StockLocation_DispatchPallet>

            '<GRID - SalesOrderLine>
            SalesOrderLineGrid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The assets grid repeats the bookkeeping set. Its data columns read
            ' SalesOrderLine_ByDispatchLoadID.Fields, a different DAL list from the one behind the
            ' pallet grid.
            SalesOrderLineGrid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLineGrid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLineGrid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Pinned left like the pallet grid's error button, with the same fourth argument.
            SalesOrderLineGrid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLineGrid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The eight ID columns are built as Numeric with no caption and PermissionType.None,
            ' so they differ from the captioned DataRead columns that follow.
            SalesOrderLineGrid_Columns.AssetID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ByDispatchLoadID.Fields.ASSETID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLineGrid_Columns.AssetModelID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ByDispatchLoadID.Fields.ASSETMODELID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLineGrid_Columns.AssetTypeID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ByDispatchLoadID.Fields.ASSETTYPEID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLineGrid_Columns.DispatchLoadID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ByDispatchLoadID.Fields.DISPATCHLOADID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLineGrid_Columns.DispatchOrderID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ByDispatchLoadID.Fields.DISPATCHORDERID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLineGrid_Columns.DispatchToClientID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ByDispatchLoadID.Fields.DISPATCHTOCLIENTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLineGrid_Columns.SalesOrderLineID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ByDispatchLoadID.Fields.SALESORDERLINEID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLineGrid_Columns.TrafficLightID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ByDispatchLoadID.Fields.TRAFFICLIGHTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Serial number is the first captioned column in this grid.
            SalesOrderLineGrid_Columns.AssetSerialNo = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ByDispatchLoadID.Fields.ASSETSERIALNO, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataRead, False, False, False, False, 25, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            SalesOrderLineGrid_Columns.LocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ByDispatchLoadID.Fields.LOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataRead, False, False, False, False, 50, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The same field as the pallet grid's stock location column, but here the header is
            ' split over two lines.
            SalesOrderLineGrid_Columns.StockLocationStockLocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ByDispatchLoadID.Fields.STOCKLOCATIONSTOCKLOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Stock" & vbCrLf & "Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataRead, False, False, False, False, 75, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Combined dispatch pallet reference and layer, with a two-line header.
            SalesOrderLineGrid_Columns.DispatchLayerStockLocationFullName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ByDispatchLoadID.Fields.DISPATCHLAYERSTOCKLOCATIONFULLNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Dispatch Pallet" & vbCrLf & "Ref & Layer", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataRead, False, False, False, False, 152, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Dispatch order number uses the same formats and alignment as in the pallet grid, so
            ' both tabs show order numbers identically.
            SalesOrderLineGrid_Columns.DispatchOrderNo = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ByDispatchLoadID.Fields.DISPATCHORDERNO, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, "Dispatch" & vbCrLf & "Order No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataRead, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)

            SalesOrderLineGrid_Columns.DispatchToClientName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ByDispatchLoadID.Fields.DISPATCHTOCLIENTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Dispatch To Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataRead, False, False, False, False, 50, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            SalesOrderLineGrid_Columns.ConsignmentClientName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ByDispatchLoadID.Fields.CONSIGNMENTCLIENTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Consignment Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataRead, False, False, False, False, 50, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            SalesOrderLineGrid_Columns.OwnerClientName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ByDispatchLoadID.Fields.OWNERCLIENTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Owner", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataRead, False, False, False, False, 50, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            SalesOrderLineGrid_Columns.AssetTypeName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ByDispatchLoadID.Fields.ASSETTYPENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Asset Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataRead, False, False, False, False, 25, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            SalesOrderLineGrid_Columns.AssetModelName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ByDispatchLoadID.Fields.ASSETMODELNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Model", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataRead, False, False, False, False, 50, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            SalesOrderLineGrid_Columns.ModelGroupName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ByDispatchLoadID.Fields.MODELGROUPNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Model Group", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataRead, False, False, False, False, 50, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            SalesOrderLineGrid_Columns.ReturnReasonName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ByDispatchLoadID.Fields.RETURNREASONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Return" & vbCrLf & "Reason", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataRead, False, False, False, False, 25, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' For the Lite app instance only, the return reason column's app-instance permission
            ' type is set to None. Other instances keep whatever the GridColumn constructor
            ' assigned. The check has to follow the column's creation on the line above; otherwise
            ' ControlPermissions would be read from Nothing and throw NullReferenceException.
            If GALROREN.Common.Helpers.APSV.AppInstance = GALROREN.Common.DAL.Constants.Enums.DBAppInstance.Lite Then
                SalesOrderLineGrid_Columns.ReturnReasonName.ControlPermissions.AppInstancePermissionType = RalnoRo.WinForms.Security.PermissionType.None
            End If

            ' Failure category has no app-instance check, so it is built the same way for Lite and
            ' other instances.
            SalesOrderLineGrid_Columns.CriticalFailureCategoryName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ByDispatchLoadID.Fields.CRITICALFAILURECATEGORYNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Failure Category", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataRead, False, False, False, False, 50, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            SalesOrderLineGrid_Columns.AssetStatusName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ByDispatchLoadID.Fields.ASSETSTATUSNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Asset" & vbCrLf & "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataRead, False, False, False, False, 50, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Dispatch approved status, the last display column before the dropdown.
            SalesOrderLineGrid_Columns.DispatchApprovedStatusName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ByDispatchLoadID.Fields.DISPATCHAPPROVEDSTATUSNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Dispatch" & vbCrLf & "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataRead, False, False, False, False, 25, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            'New Grid Dropdown
            Dim gridEditDeliveryButtonItemAsset As New RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem(
                "SALESORDERLINEGRID_EDITASSETBUTTON",
                "Asset Details >>",
                Nothing,
                "GridDropdownButton",
                "Assets",
                True,
                False,
                RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard,
                Nothing,
                Nothing)

            ' Second menu item for this grid, leading to the dispatch order detail. It has the
            ' same group and sixth argument False as the pallet grid's matching item. The item
            ' above, for asset details, uses True and the "Assets" group.
            Dim gridEditToClientButtonItemAsset As New RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem(
                "SALESORDERLINEGRID_EDITDISPATCHORDERBUTTON",
                "Dispatch Order >>",
                Nothing,
                "GridDropdownButton",
                "Dispatch Order Detail",
                False,
                False,
                RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard,
                Nothing,
                Nothing)

            ' The assets dropdown column is built the same way as the pallet one, with this grid's
            ' two menu items in its list.
            SalesOrderLineGrid_Columns.GridDropdownButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GridDropdownButton", RalnoRo.WinForms.Controls.Grids.ColumnType.DropDownButton, "View Related >>", 100, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.DataUpdate, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem) From {gridEditDeliveryButtonItemAsset, gridEditToClientButtonItemAsset}, Nothing, Nothing, Nothing)

            ' The third argument is SALESORDERLINEID, the field of the SalesOrderLineID column. As
            ' with the pallet grid, every column slot is set before this line.
            SalesOrderLineGrid = New RalnoRo.WinForms.Controls.Grids.Grid("SalesOrderLineGrid", GetType(SalesOrderLineGrid_Columns), GALROREN.Common.DAL.Silos.SalesOrderLine_ByDispatchLoadID.Fields.SALESORDERLINEID, RalnoRo.WinForms.Security.PermissionType.DataUpdate, False, False, True, False, False, False, "Dispatch", False, Nothing, Nothing, Nothing, False, False)
            '</GRID - SalesOrderLine>

            '<GRID - DispatchLoadOrder>
            DispatchLoadOrderGrid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The transport costs grid starts with the same six bookkeeping columns, built from
            ' literal names.
            DispatchLoadOrderGrid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DispatchLoadOrderGrid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DispatchLoadOrderGrid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DispatchLoadOrderGrid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DispatchLoadOrderGrid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The ID columns come from DispatchLoadOrder.Fields. Only two are uncaptioned, because
            ' the dispatch order ID is shown as an editable column.
            DispatchLoadOrderGrid_Columns.DispatchLoadID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.DispatchLoadOrder.Fields.DISPATCHLOADID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DispatchLoadOrderGrid_Columns.DispatchLoadOrderID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.DispatchLoadOrder.Fields.DISPATCHLOADORDERID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Dispatch order is a ComboBox column with DataUpdate, and its ninth and tenth
            ' Booleans are True. In slots that the other columns leave Nothing it passes two
            ' DispatchOrder_SimpleList fields, the order ID and the order full name.
            DispatchLoadOrderGrid_Columns.DispatchOrderID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.DispatchLoadOrder.Fields.DISPATCHORDERID, RalnoRo.WinForms.Controls.Grids.ColumnType.ComboBox, "Dispatch Order", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataUpdate, False, False, True, True, Nothing, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, GALROREN.Common.DAL.Silos.DispatchOrder_SimpleList.Fields.DISPATCHORDERID, GALROREN.Common.DAL.Silos.DispatchOrder_SimpleList.Fields.DISPATCHORDERFULLNAME, Nothing, Nothing, Nothing, Nothing)

            ' The cost column passes 0 and 1000000000000L in two slots other columns leave
            ' Nothing. The L suffix makes the second a Long, which it has to be, since it exceeds
            ' Integer's maximum of 2,147,483,647. With Sum and "c2", costs of 120.50 and 79.50
            ' total 200.00, shown with the current culture's currency symbol.
            DispatchLoadOrderGrid_Columns.TransportCost = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.DispatchLoadOrder.Fields.TRANSPORTCOST, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, "Transport" & vbCrLf & "Booking Cost", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataUpdate, False, False, False, True, Nothing, 0, 1000000000000L, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

            ' Last-updated text is the one DataRead column in this grid.
            DispatchLoadOrderGrid_Columns.LastUpdatedText = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.DispatchLoadOrder.Fields.LASTUPDATEDTEXT, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Last Updated By", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DataRead, False, False, False, False, 25, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' This column alone passes True as its first Boolean. It is captioned ">>" and
            ' assigned to the "Dispatch Order Detail" group rather than "Dispatch".
            DispatchLoadOrderGrid_Columns.EditDispatchOrderButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("DISPATCHLOADORDERGRID_EDITDISPATCHORDERBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.DataUpdate, True, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order Detail", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The delete column is built like the pallet grid's ClearButton, an X button pinned
            ' right with its second Boolean True.
            DispatchLoadOrderGrid_Columns.DeleteButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("DISPATCHLOADORDERGRID_DELETEBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.DataUpdate, False, True, False, False, Nothing, Nothing, Nothing, "Dispatch", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The third argument is DISPATCHLOADORDERID. Compared with the other two grids, this
            ' grid's third and fifth Booleans are False and its last Boolean is True.
            DispatchLoadOrderGrid = New RalnoRo.WinForms.Controls.Grids.Grid("DispatchLoadOrderGrid", GetType(DispatchLoadOrderGrid_Columns), GALROREN.Common.DAL.Silos.DispatchLoadOrder.Fields.DISPATCHLOADORDERID, RalnoRo.WinForms.Security.PermissionType.DataUpdate, False, False, False, False, False, False, "Dispatch", True, Nothing, Nothing, Nothing, False, False)
            '</GRID - DispatchLoadOrder>

            '</GRIDS>

            Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab)({MainTab, StockLocation_DispatchPalletTab, SalesOrderLineTab, DispatchLoadOrderTab}), "Main")
            ' The list order sets the tab order: Main, Dispatch Pallets, Assets, Transport Costs.
            ' The second argument, "Main", equals MainTab.Name. UseCustomKeyHandlers runs only
            ' after Tabs is assigned and is the sole use of the stored configuration.
            Tabs.UseCustomKeyHandlers(_cfg)
#End Region
        End Sub


    End Class
End Namespace
