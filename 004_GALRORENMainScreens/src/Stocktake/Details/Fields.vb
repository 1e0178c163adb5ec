Imports RalnoRo.WinForms.Layout.Tabs

Namespace Stocktake.Details
    Partial Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Fields holds the screen's control references and loaded state, and nothing else: no
        ''' property here validates, raises events or touches another member. _cfg is ReadOnly, so
        ''' it can be assigned only where it is declared or in a constructor of this class, and
        ''' keeps that reference for the object's lifetime.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The properties that carry an Implements clause are the IFields contract, and the only
        ''' members code holding an IFields reference can see. The setter stores whatever it is
        ''' given, including Nothing, and the getter returns Nothing until something is assigned.
        ''' </summary>
        Private _HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Holds references to a screen's parts: three header labels, a tab strip and its tabs,
        ''' save, cancel and action buttons, five grids, and a nullable screen ID. Every property is
        ''' a bare get/set over its own private backing field, so other code fills the object and
        ''' later reads the same references back. No setter depends on another having run first, and
        ''' a property read before assignment returns Nothing. State lives only in the backing
        ''' fields and the ReadOnly _cfg reference, which no property here reads. Because each
        ''' setter simply overwrites its field, the last assignment to a property always wins.
        ''' </summary>
        Public Property HeaderPanelTitleLabel() As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _HeaderPanelTitleLabel
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _HeaderPanelTitleLabel = value
            End Set
        End Property

        ''' <summary>
        ''' The subtitle and user-info labels follow the same plain pattern as the title label, and
        ''' nothing keeps the three in step, so setting one leaves the other two as they were.
        ''' </summary>
        Private _HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Assigning a different label only swaps the stored reference: this setter does not
        ''' remove, dispose or unhook the control it replaces, so code that swaps labels at runtime
        ''' must deal with the old one itself.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel() As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _HeaderPanelSubTitleLabel
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _HeaderPanelSubTitleLabel = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing stops the same Label instance being stored here and also in the title or
        ''' subtitle property, since no setter compares its value against the other fields.
        ''' </summary>
        Private _HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

        Public Property HeaderPanelUserInfoLabel() As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _HeaderPanelUserInfoLabel
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _HeaderPanelUserInfoLabel = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing here means no screen ID has been set, which is distinct from 0. Callers must
        ''' check HasValue rather than compare against zero.
        ''' </summary>
        Private _AppScreenID As Integer?

        ''' <summary>
        ''' Because the type is Integer?, assigning Nothing clears a stored value: set 5 and then
        ''' Nothing, and HasValue is False, so reading .Value at that point throws
        ''' InvalidOperationException rather than returning 0.
        ''' </summary>
        Public Property AppScreenID() As Integer?
            Get
                Return _AppScreenID
            End Get
            Set(ByVal value As Integer?)
                ' Any integer, including zero or a negative number, is stored exactly as given,
                ' because no range check is made on the way in.
                _AppScreenID = value
            End Set
        End Property

        Private _Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip

        ''' <summary>
        ''' The tab strip and the separate tab properties are independent fields, so replacing Tabs
        ''' neither updates nor clears MainTab or any other stored tab.
        ''' </summary>
        Public Property Tabs() As RalnoRo.WinForms.Layout.Tabs.TabStrip
            Get
                Return _Tabs
            End Get
            Set(ByVal value As RalnoRo.WinForms.Layout.Tabs.TabStrip)
                _Tabs = value
            End Set
        End Property

        Private _MainTab As RalnoRo.WinForms.Layout.Tabs.Tab

        ''' <summary>
        ''' The setter does not check that the assigned tab belongs to the strip held in Tabs, so
        ''' the code that assigns both must keep them consistent.
        ''' </summary>
        Public Property MainTab() As RalnoRo.WinForms.Layout.Tabs.Tab
            Get
                Return _MainTab
            End Get
            Set(ByVal value As RalnoRo.WinForms.Layout.Tabs.Tab)
                _MainTab = value
            End Set
        End Property

        ''' <summary>
        ''' From here the properties are public but not part of IFields. They are reachable only
        ''' through a Fields reference, so code working against the interface cannot see these tabs
        ''' or the buttons below them.
        ''' </summary>
        Private _StocktakeAssetAuditTab As RalnoRo.WinForms.Layout.Tabs.Tab

        ''' <summary>
        ''' Like every tab field here, this one starts as Nothing, so code that reads it before
        ''' setup has assigned it must allow for Nothing.
        ''' </summary>
        Public Property StocktakeAssetAuditTab() As RalnoRo.WinForms.Layout.Tabs.Tab
            Get
                Return _StocktakeAssetAuditTab
            End Get
            Set(ByVal value As RalnoRo.WinForms.Layout.Tabs.Tab)
                _StocktakeAssetAuditTab = value
            End Set
        End Property

        Private _StocktakeStockLocationTab As RalnoRo.WinForms.Layout.Tabs.Tab

        ''' <summary>
        ''' This tab and the two tabs after it are three separate fields, and setting or clearing
        ''' one of them never touches the other two.
        ''' </summary>
        Public Property StocktakeStockLocationTab() As RalnoRo.WinForms.Layout.Tabs.Tab
            Get
                Return _StocktakeStockLocationTab
            End Get
            Set(ByVal value As RalnoRo.WinForms.Layout.Tabs.Tab)
                _StocktakeStockLocationTab = value
            End Set
        End Property

        Private _StocktakeStockLocation_StockCageTab As RalnoRo.WinForms.Layout.Tabs.Tab

        ''' <summary>
        ''' Nothing orders the assignment of these tabs, so a reader cannot assume this one is set
        ''' just because the tab above it is.
        ''' </summary>
        Public Property StocktakeStockLocation_StockCageTab() As RalnoRo.WinForms.Layout.Tabs.Tab
            Get
                Return _StocktakeStockLocation_StockCageTab
            End Get
            Set(ByVal value As RalnoRo.WinForms.Layout.Tabs.Tab)
                _StocktakeStockLocation_StockCageTab = value
            End Set
        End Property

        Private _StocktakeStockLocation_DispatchPalletTab As RalnoRo.WinForms.Layout.Tabs.Tab

        ''' <summary>
        ''' Replacing this tab reference does not affect the dispatch pallet save and cancel buttons
        ''' further down, which keep whatever controls they were given.
        ''' </summary>
        Public Property StocktakeStockLocation_DispatchPalletTab() As RalnoRo.WinForms.Layout.Tabs.Tab
            Get
                Return _StocktakeStockLocation_DispatchPalletTab
            End Get
            Set(ByVal value As RalnoRo.WinForms.Layout.Tabs.Tab)
                _StocktakeStockLocation_DispatchPalletTab = value
            End Set
        End Property

        Private _StocktakeItemTab As RalnoRo.WinForms.Layout.Tabs.Tab

        ''' <summary>
        ''' Storing Nothing here is accepted and simply makes later reads return Nothing again,
        ''' because no setter in this class rejects Nothing.
        ''' </summary>
        Public Property StocktakeItemTab() As RalnoRo.WinForms.Layout.Tabs.Tab
            Get
                Return _StocktakeItemTab
            End Get
            Set(ByVal value As RalnoRo.WinForms.Layout.Tabs.Tab)
                _StocktakeItemTab = value
            End Set
        End Property

        Private _StocktakeAssetTab As RalnoRo.WinForms.Layout.Tabs.Tab

        Public Property StocktakeAssetTab() As RalnoRo.WinForms.Layout.Tabs.Tab
            Get
                Return _StocktakeAssetTab
            End Get
            Set(ByVal value As RalnoRo.WinForms.Layout.Tabs.Tab)
                _StocktakeAssetTab = value
            End Set
        End Property

        Private _MovementTab As RalnoRo.WinForms.Layout.Tabs.Tab

        ''' <summary>
        ''' The getter has no side effect, so reading this property repeatedly, for instance on
        ''' every tab change, returns the same stored reference until a setter replaces it.
        ''' </summary>
        Public Property MovementTab() As RalnoRo.WinForms.Layout.Tabs.Tab
            Get
                Return _MovementTab
            End Get
            Set(ByVal value As RalnoRo.WinForms.Layout.Tabs.Tab)
                _MovementTab = value
            End Set
        End Property

        Private _StockLocationMovementTab As RalnoRo.WinForms.Layout.Tabs.Tab

        ''' <summary>
        ''' Like MovementTab, this property holds whatever Tab object it is given, whether or not
        ''' that tab has been added to any strip.
        ''' </summary>
        Public Property StockLocationMovementTab() As RalnoRo.WinForms.Layout.Tabs.Tab
            Get
                Return _StockLocationMovementTab
            End Get
            Set(ByVal value As RalnoRo.WinForms.Layout.Tabs.Tab)
                _StockLocationMovementTab = value
            End Set
        End Property

        Private _MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Save and cancel buttons are paired by name only: the class never links a save button to
        ''' its cancel button, so assigning one leaves the other untouched and possibly Nothing.
        ''' </summary>
        Public Property MainSaveButton() As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _MainSaveButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _MainSaveButton = value
            End Set
        End Property

        Private _MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' The setter neither adds nor removes event handlers, so any handler attached to the
        ''' previously stored button stays on that control after it is replaced here.
        ''' </summary>
        Public Property MainCancelButton() As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _MainCancelButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _MainCancelButton = value
            End Set
        End Property

        Private _StocktakeStockLocationSaveButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property StocktakeStockLocationSaveButton() As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _StocktakeStockLocationSaveButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _StocktakeStockLocationSaveButton = value
            End Set
        End Property

        Private _StocktakeStockLocationCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' No check prevents the same Button from being assigned to both this property and its
        ''' matching save property; each field keeps what it was given.
        ''' </summary>
        Public Property StocktakeStockLocationCancelButton() As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _StocktakeStockLocationCancelButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _StocktakeStockLocationCancelButton = value
            End Set
        End Property

        Private _StocktakeStockLocation_StockCageSaveButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' The stock cage pair repeats the pattern of the pair above, using its own two fields with
        ''' no link to them.
        ''' </summary>
        Public Property StocktakeStockLocation_StockCageSaveButton() As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _StocktakeStockLocation_StockCageSaveButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _StocktakeStockLocation_StockCageSaveButton = value
            End Set
        End Property

        Private _StocktakeStockLocation_StockCageCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property StocktakeStockLocation_StockCageCancelButton() As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _StocktakeStockLocation_StockCageCancelButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _StocktakeStockLocation_StockCageCancelButton = value
            End Set
        End Property

        Private _StocktakeStockLocation_DispatchPalletSaveButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' The dispatch pallet buttons also need both properties assigned separately, so reading
        ''' the cancel property after setting only this one still yields Nothing.
        ''' </summary>
        Public Property StocktakeStockLocation_DispatchPalletSaveButton() As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _StocktakeStockLocation_DispatchPalletSaveButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _StocktakeStockLocation_DispatchPalletSaveButton = value
            End Set
        End Property

        Private _StocktakeStockLocation_DispatchPalletCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property StocktakeStockLocation_DispatchPalletCancelButton() As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _StocktakeStockLocation_DispatchPalletCancelButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _StocktakeStockLocation_DispatchPalletCancelButton = value
            End Set
        End Property

        ''' <summary>
        ''' Each of these buttons is only stored here. Enabling it against IsComplete or
        ''' IsCancelled, and wiring its click, is left to whoever uses this class.
        ''' </summary>
        Private _CompleteStocktakeButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Setting this property changes neither the button's Enabled state nor any other property
        ''' of the control, since the setter stores the object without touching it.
        ''' </summary>
        Public Property CompleteStocktakeButton() As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _CompleteStocktakeButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _CompleteStocktakeButton = value
            End Set
        End Property

        Private _Stocktake_CancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' This cancel button is distinct from MainCancelButton and from every other cancel
        ''' property, and storing a control here does not register it anywhere else.
        ''' </summary>
        Public Property Stocktake_CancelButton() As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _Stocktake_CancelButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _Stocktake_CancelButton = value
            End Set
        End Property

        Private _StocktakeAssetAudit_EditExcelImport_StocktakeAssetAuditButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Assigning Nothing to an action button property such as this one leaves no trace of the
        ''' earlier button, so code that must restore it later has to keep its own reference.
        ''' </summary>
        Public Property StocktakeAssetAudit_EditExcelImport_StocktakeAssetAuditButton() As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _StocktakeAssetAudit_EditExcelImport_StocktakeAssetAuditButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _StocktakeAssetAudit_EditExcelImport_StocktakeAssetAuditButton = value
            End Set
        End Property

        Private _StocktakeAssetAudit_EditStocktakeAssetAuditButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property StocktakeAssetAudit_EditStocktakeAssetAuditButton() As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _StocktakeAssetAudit_EditStocktakeAssetAuditButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _StocktakeAssetAudit_EditStocktakeAssetAuditButton = value
            End Set
        End Property

        Private _StocktakeStockLocation_StockCage_ViewStocktake_StocktakeStockLocationButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property StocktakeStockLocation_StockCage_ViewStocktake_StocktakeStockLocationButton() As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _StocktakeStockLocation_StockCage_ViewStocktake_StocktakeStockLocationButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _StocktakeStockLocation_StockCage_ViewStocktake_StocktakeStockLocationButton = value
            End Set
        End Property

        Private _StocktakeItem_EditStocktakeItemButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' The item edit and export buttons share a name prefix but are two separate properties,
        ''' and setting one never sets the other.
        ''' </summary>
        Public Property StocktakeItem_EditStocktakeItemButton() As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _StocktakeItem_EditStocktakeItemButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _StocktakeItem_EditStocktakeItemButton = value
            End Set
        End Property

        Private _StocktakeItem_ExportStocktakeItemToExcelButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' The button is only a reference: this class performs no export, and assigning the
        ''' property triggers no action.
        ''' </summary>
        Public Property StocktakeItem_ExportStocktakeItemToExcelButton() As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _StocktakeItem_ExportStocktakeItemToExcelButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _StocktakeItem_ExportStocktakeItemToExcelButton = value
            End Set
        End Property

        Private _StocktakeAsset_EditStocktakeAssetButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property StocktakeAsset_EditStocktakeAssetButton() As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _StocktakeAsset_EditStocktakeAssetButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _StocktakeAsset_EditStocktakeAssetButton = value
            End Set
        End Property

        Private _StocktakeAsset_ExportStocktakeAssetToExcelButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property StocktakeAsset_ExportStocktakeAssetToExcelButton() As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _StocktakeAsset_ExportStocktakeAssetToExcelButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _StocktakeAsset_ExportStocktakeAssetToExcelButton = value
            End Set
        End Property

        ''' <summary>
        ''' These five grid fields are Private and no property in Fields exposes them, so only code
        ''' inside the Fields class can read or assign them.
        ''' </summary>
        Private _StocktakeStockLocation_DispatchPalletGrid As RalnoRo.WinForms.Controls.Grids.Grid

        Private _StocktakeItemGrid As RalnoRo.WinForms.Controls.Grids.Grid

        Private _StocktakeAssetGrid As RalnoRo.WinForms.Controls.Grids.Grid

        Private _MovementGrid As RalnoRo.WinForms.Controls.Grids.Grid

        ''' <summary>
        ''' Like the other fields, each grid reference is Nothing until code inside Fields assigns
        ''' it, so any code reading one must allow for Nothing.
        ''' </summary>
        Private _StockLocationMovementGrid As RalnoRo.WinForms.Controls.Grids.Grid

    End Class
End Namespace
