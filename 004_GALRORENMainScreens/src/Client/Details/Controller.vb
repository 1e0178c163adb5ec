' Connects the controls of the client details form to the methods that react to them, and defines
' an immutable set of seven boolean flags. The Controller constructor takes a Configuration, reads
' the controls from its Fields and the handlers from its BusinessLogic, and subscribes each
' handler to one control event. After construction, tab changes, button clicks, grid activity,
' filter changes and edits on the form go straight to BusinessLogic without passing through
' Controller again. Controller keeps no fields, so the event subscriptions are the only link it
' leaves between the controls and the business logic. State is filled once through its constructor
' and cannot be changed afterwards.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Namespace Client.Details
    ''' <summary>
    ''' Value type holding seven read-only flags that are set together in one constructor call.
    ''' Because it is a Structure, a default instance, such as Nothing or New State() with no
    ''' arguments, has every flag False. That means Add, Edit and all five Is/Has flags report False
    ''' until a caller builds the value with the seven-argument constructor.
    ''' </summary>
    Public Structure State
        ''' <summary>
        ''' Read-only auto-properties can be assigned only inside this structure's constructor. A
        ''' copy passed elsewhere therefore keeps the values it had when it was built.
        ''' </summary>
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasNoServiceContract As Boolean
        Public ReadOnly Property HasNoServiceContractAndIsNotManufacturer As Boolean
        Public ReadOnly Property IsNotOwner As Boolean
        Public ReadOnly Property IsNotOwnerOrInstaller As Boolean
        Public ReadOnly Property IsUnknown As Boolean

        ''' <summary>
        ''' Arguments are positional and all Boolean, so the compiler cannot catch two swapped
        ''' flags. For example, passing IsNotOwner in the IsUnknown slot compiles without error, so
        ''' named arguments are the safer way to call this constructor.
        ''' </summary>
        Public Sub New(Add As Boolean, Edit As Boolean, HasNoServiceContract As Boolean, HasNoServiceContractAndIsNotManufacturer As Boolean, IsNotOwner As Boolean, IsNotOwnerOrInstaller As Boolean, IsUnknown As Boolean)
            ' The parameters share the property names, so the Me. qualifier is what makes the left
            ' side the property. An unqualified Add = Add would assign the parameter to itself and
            ' leave the property False.
            Me.Add = Add
            Me.Edit = Edit
            Me.HasNoServiceContract = HasNoServiceContract
            Me.HasNoServiceContractAndIsNotManufacturer = HasNoServiceContractAndIsNotManufacturer
            Me.IsNotOwner = IsNotOwner
            Me.IsNotOwnerOrInstaller = IsNotOwnerOrInstaller
            Me.IsUnknown = IsUnknown
        End Sub
    End Structure
    ''' <summary>
    ''' Carries no state of its own. Its whole effect is the set of event subscriptions made in the
    ''' constructor, which last as long as the controls that raise the events.
    ''' </summary>
    Public Class Controller
        ''' <summary>
        ''' The constructor must run once for each set of controls. Running it twice with the same
        ''' Fields subscribes every handler twice, so each click or change would then reach
        ''' BusinessLogic twice. Nothing here removes the handlers, so they stay attached until the
        ''' controls are discarded.
        ''' </summary>
        Public Sub New(config As Configuration)

            ' With evaluates config once for the whole block. The .Fields and .BusinessLogic
            ' properties are still read again on every statement. If config is Nothing, the first
            ' member access throws and no handlers are attached.
            With config
                ' AddressOf binds each delegate to whatever object BusinessLogic returns at this
                ' moment. If BusinessLogic were later replaced by another instance, the controls
                ' would keep calling the old one.
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

                ' Each save button on its own tab gets its own save handler. Which record set gets
                ' saved therefore depends on which button was pressed, not on the tab that is
                ' currently selected.
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.ContactSaveButton.Click, AddressOf .BusinessLogic.ContactSaveButton_Click
                AddHandler .Fields.InvoiceSettingsSaveButton.Click, AddressOf .BusinessLogic.InvoiceSettingsSaveButton_Click
                AddHandler .Fields.ClientInvoiceLineTypeSaveButton.Click, AddressOf .BusinessLogic.ClientInvoiceLineTypeSaveButton_Click
                AddHandler .Fields.ClientInvoiceGroupSaveButton.Click, AddressOf .BusinessLogic.ClientInvoiceGroupSaveButton_Click
                AddHandler .Fields.ClientAssetModelSaveButton.Click, AddressOf .BusinessLogic.ClientAssetModelSaveButton_Click
                AddHandler .Fields.ClientBadgeLabelSaveButton.Click, AddressOf .BusinessLogic.ClientBadgeLabelSaveButton_Click
                AddHandler .Fields.ClientAssetTypeSaveButton.Click, AddressOf .BusinessLogic.ClientAssetTypeSaveButton_Click
                AddHandler .Fields.ModelGroup_ForeignAssetSaveButton.Click, AddressOf .BusinessLogic.ModelGroup_ForeignAssetSaveButton_Click
                AddHandler .Fields.ModelGroupItem_ForeignAssetSaveButton.Click, AddressOf .BusinessLogic.ModelGroupItem_ForeignAssetSaveButton_Click
                AddHandler .Fields.ModelGroup_RepatAssetSaveButton.Click, AddressOf .BusinessLogic.ModelGroup_RepatAssetSaveButton_Click
                AddHandler .Fields.ModelGroupItem_RepatAssetSaveButton.Click, AddressOf .BusinessLogic.ModelGroupItem_RepatAssetSaveButton_Click
                ' All eleven cancel buttons on the tabs share one CancelButton_Click handler. Any
                ' different behaviour per tab has to come from the sender argument or from state
                ' inside BusinessLogic. Adding a new tab's cancel button needs only another line
                ' like these.
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.ContactCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.InvoiceSettingsCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.ClientInvoiceLineTypeCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.ClientInvoiceGroupCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.ClientAssetModelCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.ClientBadgeLabelCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.ClientAssetTypeCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.ModelGroup_ForeignAssetCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.ModelGroupItem_ForeignAssetCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.ModelGroup_RepatAssetCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.ModelGroupItem_RepatAssetCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                ' Only one delete button is wired here, unlike the separate save and cancel
                ' buttons for each tab.
                AddHandler .Fields.DeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                ' These handler names are in upper case while the control names are mixed case.
                ' Visual Basic identifiers are not case sensitive, so the names still resolve, and
                ' the methods must keep this spelling.
                AddHandler .Fields.Main_EditAddressButton.Click, AddressOf .BusinessLogic.MAIN_EDITADDRESSBUTTON_Click
                AddHandler .Fields.Main_ViewServiceContractButton.Click, AddressOf .BusinessLogic.MAIN_VIEWSERVICECONTRACTBUTTON_Click
                AddHandler .Fields.Contact_AddContactButton.Click, AddressOf .BusinessLogic.CONTACT_ADDCONTACTBUTTON_Click
                ' The select-all and deselect-all pairs exist only for the invoice line type and
                ' asset type grids. Those are also the only editable grids here that are wired
                ' without a ButtonClick handler.
                AddHandler .Fields.ClientInvoiceLineType_SelectAllButton.Click, AddressOf .BusinessLogic.ClientInvoiceLineType_SelectAllButton_Click
                AddHandler .Fields.ClientInvoiceLineType_DeselectAllButton.Click, AddressOf .BusinessLogic.ClientInvoiceLineType_DeselectAllButton_Click
                AddHandler .Fields.ClientAssetType_SelectAllButton.Click, AddressOf .BusinessLogic.ClientAssetType_SelectAllButton_Click
                AddHandler .Fields.ClientAssetType_DeselectAllButton.Click, AddressOf .BusinessLogic.ClientAssetType_DeselectAllButton_Click
                ' Every grid subscribes to GridChanged, Leave and RowClick. ButtonClick,
                ' CellValueChanged, CellEditorInitialised and RowDoubleClick are wired only on the
                ' grids listed for them. A new grid event therefore needs its own AddHandler line
                ' here, or its handler in BusinessLogic will never run.
                AddHandler .Fields.ClientTypeItemGrid.GridChanged, AddressOf .BusinessLogic.ClientTypeItemGrid_GridChanged
                AddHandler .Fields.ClientTypeItemGrid.Leave, AddressOf .BusinessLogic.ClientTypeItemGrid_Leave
                AddHandler .Fields.ClientTypeItemGrid.RowClick, AddressOf .BusinessLogic.ClientTypeItemGrid_RowClick
                ' The contact grid is the only one that also handles RowDoubleClick. It shares
                ' CellValueChanged with the asset model grid and the two model group item grids.
                AddHandler .Fields.ContactGrid.ButtonClick, AddressOf .BusinessLogic.ContactGrid_ButtonClick
                AddHandler .Fields.ContactGrid.GridChanged, AddressOf .BusinessLogic.ContactGrid_GridChanged
                AddHandler .Fields.ContactGrid.Leave, AddressOf .BusinessLogic.ContactGrid_Leave
                AddHandler .Fields.ContactGrid.CellValueChanged, AddressOf .BusinessLogic.ContactGrid_CellValueChanged
                AddHandler .Fields.ContactGrid.RowClick, AddressOf .BusinessLogic.ContactGrid_RowClick
                AddHandler .Fields.ContactGrid.RowDoubleClick, AddressOf .BusinessLogic.ContactGrid_RowDoubleClick
                AddHandler .Fields.ClientInvoiceLineTypeGrid.GridChanged, AddressOf .BusinessLogic.ClientInvoiceLineTypeGrid_GridChanged
                AddHandler .Fields.ClientInvoiceLineTypeGrid.Leave, AddressOf .BusinessLogic.ClientInvoiceLineTypeGrid_Leave
                AddHandler .Fields.ClientInvoiceLineTypeGrid.RowClick, AddressOf .BusinessLogic.ClientInvoiceLineTypeGrid_RowClick
                AddHandler .Fields.ClientInvoiceGroupGrid.ButtonClick, AddressOf .BusinessLogic.ClientInvoiceGroupGrid_ButtonClick
                AddHandler .Fields.ClientInvoiceGroupGrid.GridChanged, AddressOf .BusinessLogic.ClientInvoiceGroupGrid_GridChanged
                AddHandler .Fields.ClientInvoiceGroupGrid.Leave, AddressOf .BusinessLogic.ClientInvoiceGroupGrid_Leave
                ' CellEditorInitialised is wired on the invoice group, asset model, badge label
                ' and all four model group grids. These are the grids whose cell editors
                ' BusinessLogic gets a chance to set up before the user edits a cell.
                AddHandler .Fields.ClientInvoiceGroupGrid.CellEditorInitialised, AddressOf .BusinessLogic.ClientInvoiceGroupGrid_CellEditorInitialised
                AddHandler .Fields.ClientInvoiceGroupGrid.RowClick, AddressOf .BusinessLogic.ClientInvoiceGroupGrid_RowClick
                AddHandler .Fields.ClientAssetModelGrid.ButtonClick, AddressOf .BusinessLogic.ClientAssetModelGrid_ButtonClick
                AddHandler .Fields.ClientAssetModelGrid.GridChanged, AddressOf .BusinessLogic.ClientAssetModelGrid_GridChanged
                AddHandler .Fields.ClientAssetModelGrid.Leave, AddressOf .BusinessLogic.ClientAssetModelGrid_Leave
                AddHandler .Fields.ClientAssetModelGrid.CellValueChanged, AddressOf .BusinessLogic.ClientAssetModelGrid_CellValueChanged
                AddHandler .Fields.ClientAssetModelGrid.CellEditorInitialised, AddressOf .BusinessLogic.ClientAssetModelGrid_CellEditorInitialised
                AddHandler .Fields.ClientAssetModelGrid.RowClick, AddressOf .BusinessLogic.ClientAssetModelGrid_RowClick
                AddHandler .Fields.ClientBadgeLabelGrid.ButtonClick, AddressOf .BusinessLogic.ClientBadgeLabelGrid_ButtonClick
                AddHandler .Fields.ClientBadgeLabelGrid.GridChanged, AddressOf .BusinessLogic.ClientBadgeLabelGrid_GridChanged
                AddHandler .Fields.ClientBadgeLabelGrid.Leave, AddressOf .BusinessLogic.ClientBadgeLabelGrid_Leave
                AddHandler .Fields.ClientBadgeLabelGrid.CellEditorInitialised, AddressOf .BusinessLogic.ClientBadgeLabelGrid_CellEditorInitialised
                AddHandler .Fields.ClientBadgeLabelGrid.RowClick, AddressOf .BusinessLogic.ClientBadgeLabelGrid_RowClick
                AddHandler .Fields.ClientAssetTypeGrid.GridChanged, AddressOf .BusinessLogic.ClientAssetTypeGrid_GridChanged
                AddHandler .Fields.ClientAssetTypeGrid.Leave, AddressOf .BusinessLogic.ClientAssetTypeGrid_Leave
                AddHandler .Fields.ClientAssetTypeGrid.RowClick, AddressOf .BusinessLogic.ClientAssetTypeGrid_RowClick
                ' The foreign asset grids and the repat asset grids are wired in matching blocks.
                ' The group grid gets ButtonClick, GridChanged, Leave, CellEditorInitialised and
                ' RowClick, and the item grid adds CellValueChanged. A change to one block usually
                ' has to be repeated in the other.
                AddHandler .Fields.ModelGroup_ForeignAssetGrid.ButtonClick, AddressOf .BusinessLogic.ModelGroup_ForeignAssetGrid_ButtonClick
                AddHandler .Fields.ModelGroup_ForeignAssetGrid.GridChanged, AddressOf .BusinessLogic.ModelGroup_ForeignAssetGrid_GridChanged
                AddHandler .Fields.ModelGroup_ForeignAssetGrid.Leave, AddressOf .BusinessLogic.ModelGroup_ForeignAssetGrid_Leave
                AddHandler .Fields.ModelGroup_ForeignAssetGrid.CellEditorInitialised, AddressOf .BusinessLogic.ModelGroup_ForeignAssetGrid_CellEditorInitialised
                AddHandler .Fields.ModelGroup_ForeignAssetGrid.RowClick, AddressOf .BusinessLogic.ModelGroup_ForeignAssetGrid_RowClick
                AddHandler .Fields.ModelGroupItem_ForeignAssetGrid.ButtonClick, AddressOf .BusinessLogic.ModelGroupItem_ForeignAssetGrid_ButtonClick
                AddHandler .Fields.ModelGroupItem_ForeignAssetGrid.GridChanged, AddressOf .BusinessLogic.ModelGroupItem_ForeignAssetGrid_GridChanged
                AddHandler .Fields.ModelGroupItem_ForeignAssetGrid.Leave, AddressOf .BusinessLogic.ModelGroupItem_ForeignAssetGrid_Leave
                AddHandler .Fields.ModelGroupItem_ForeignAssetGrid.CellValueChanged, AddressOf .BusinessLogic.ModelGroupItem_ForeignAssetGrid_CellValueChanged
                AddHandler .Fields.ModelGroupItem_ForeignAssetGrid.CellEditorInitialised, AddressOf .BusinessLogic.ModelGroupItem_ForeignAssetGrid_CellEditorInitialised
                AddHandler .Fields.ModelGroupItem_ForeignAssetGrid.RowClick, AddressOf .BusinessLogic.ModelGroupItem_ForeignAssetGrid_RowClick
                AddHandler .Fields.ModelGroup_RepatAssetGrid.ButtonClick, AddressOf .BusinessLogic.ModelGroup_RepatAssetGrid_ButtonClick
                AddHandler .Fields.ModelGroup_RepatAssetGrid.GridChanged, AddressOf .BusinessLogic.ModelGroup_RepatAssetGrid_GridChanged
                AddHandler .Fields.ModelGroup_RepatAssetGrid.Leave, AddressOf .BusinessLogic.ModelGroup_RepatAssetGrid_Leave
                AddHandler .Fields.ModelGroup_RepatAssetGrid.CellEditorInitialised, AddressOf .BusinessLogic.ModelGroup_RepatAssetGrid_CellEditorInitialised
                AddHandler .Fields.ModelGroup_RepatAssetGrid.RowClick, AddressOf .BusinessLogic.ModelGroup_RepatAssetGrid_RowClick
                AddHandler .Fields.ModelGroupItem_RepatAssetGrid.ButtonClick, AddressOf .BusinessLogic.ModelGroupItem_RepatAssetGrid_ButtonClick
                AddHandler .Fields.ModelGroupItem_RepatAssetGrid.GridChanged, AddressOf .BusinessLogic.ModelGroupItem_RepatAssetGrid_GridChanged
                AddHandler .Fields.ModelGroupItem_RepatAssetGrid.Leave, AddressOf .BusinessLogic.ModelGroupItem_RepatAssetGrid_Leave
                AddHandler .Fields.ModelGroupItem_RepatAssetGrid.CellValueChanged, AddressOf .BusinessLogic.ModelGroupItem_RepatAssetGrid_CellValueChanged
                AddHandler .Fields.ModelGroupItem_RepatAssetGrid.CellEditorInitialised, AddressOf .BusinessLogic.ModelGroupItem_RepatAssetGrid_CellEditorInitialised
                AddHandler .Fields.ModelGroupItem_RepatAssetGrid.RowClick, AddressOf .BusinessLogic.ModelGroupItem_RepatAssetGrid_RowClick
                ' Filter checkboxes report changes through ToggleStateChanged rather than Click.
                ' Their handlers therefore run on any change of toggle state, not only on a mouse
                ' click.
                AddHandler .Fields.ClientInvoiceLineType_IsSelectedFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.ClientInvoiceLineType_IsSelectedFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.ClientInvoiceGroup_IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.ClientInvoiceGroup_IsActiveFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.ModelGroup_ForeignAsset_IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.ModelGroup_ForeignAsset_IsActiveFilterCheckBox_ToggleStateChanged
                ' Each item grid has two combo box filters, by asset type and by model group, plus
                ' an is-not-default checkbox. Each filter gets its own handler, so setting both
                ' combos in turn raises two separate SelectedValueChanged calls.
                AddHandler .Fields.ModelGroupItem_ForeignAsset_AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ModelGroupItem_ForeignAsset_AssetTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ModelGroupItem_ForeignAsset_ModelGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ModelGroupItem_ForeignAsset_ModelGroupIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ModelGroupItem_ForeignAsset_IsNotDefaultFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.ModelGroupItem_ForeignAsset_IsNotDefaultFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.ModelGroup_RepatAsset_IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.ModelGroup_RepatAsset_IsActiveFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.ModelGroupItem_RepatAsset_AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ModelGroupItem_RepatAsset_AssetTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ModelGroupItem_RepatAsset_ModelGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ModelGroupItem_RepatAsset_ModelGroupIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ModelGroupItem_RepatAsset_IsNotDefaultFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.ModelGroupItem_RepatAsset_IsNotDefaultFilterCheckBox_ToggleStateChanged
                ' From here on, the field editors of the main and invoice settings tabs are wired.
                ' Text boxes raise TextChanged, checkboxes raise ToggleStateChanged and combo
                ' boxes raise SelectedValueChanged, and each field has its own handler.
                AddHandler .Fields.ClientNameTextBox.TextChanged, AddressOf .BusinessLogic.ClientNameTextBox_TextChanged
                AddHandler .Fields.ClientRefTextBox.TextChanged, AddressOf .BusinessLogic.ClientRefTextBox_TextChanged
                AddHandler .Fields.ClientTextTextBox.TextChanged, AddressOf .BusinessLogic.ClientTextTextBox_TextChanged
                AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
                AddHandler .Fields.IsForeignAssetCheckInPhotoReqCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsForeignAssetCheckInPhotoReqCheckBox_ToggleStateChanged
                AddHandler .Fields.IsMixedRepatStockCageCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsMixedRepatStockCageCheckBox_ToggleStateChanged
                AddHandler .Fields.TrackingCodePrefixTextBox.TextChanged, AddressOf .BusinessLogic.TrackingCodePrefixTextBox_TextChanged
                ' The combo boxes are wired to SelectedValueChanged, so their handlers see changes
                ' in the selected value rather than in the typed text.
                AddHandler .Fields.AccountManagerUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AccountManagerUIDComboBox_SelectedValueChanged
                AddHandler .Fields.CreditDaysTextBox.TextChanged, AddressOf .BusinessLogic.CreditDaysTextBox_TextChanged
                AddHandler .Fields.DefaultClientInvoiceGroupTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DefaultClientInvoiceGroupTypeIDComboBox_SelectedValueChanged
                AddHandler .Fields.InvoiceFooterTextTextBox.TextChanged, AddressOf .BusinessLogic.InvoiceFooterTextTextBox_TextChanged
                AddHandler .Fields.InvoiceFrequencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.InvoiceFrequencyIDComboBox_SelectedValueChanged
                AddHandler .Fields.IsInvoiceByInvoiceTypeCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsInvoiceByInvoiceTypeCheckBox_ToggleStateChanged
                AddHandler .Fields.IsPORefReqCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsPORefReqCheckBox_ToggleStateChanged
                AddHandler .Fields.StatementApprovalFinalLimitDaysTextBox.TextChanged, AddressOf .BusinessLogic.StatementApprovalFinalLimitDaysTextBox_TextChanged
                ' The two statement approval day fields, together with CreditDays, are plain text
                ' boxes. Any check that they hold numbers has to happen inside their TextChanged
                ' handlers or at save time, because nothing here restricts what is typed.
                AddHandler .Fields.StatementApprovalWarningDaysTextBox.TextChanged, AddressOf .BusinessLogic.StatementApprovalWarningDaysTextBox_TextChanged
            End With

        End Sub
    End Class

End Namespace
