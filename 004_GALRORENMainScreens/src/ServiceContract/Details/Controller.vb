' Connects the controls on the service contract details screen to handler methods on a business
' logic object, so the handlers do the work and this class only does the wiring. The constructor
' reads the controls from config.Fields and the handlers from config.BusinessLogic, so both must
' be built before a Controller is created. The events are wired in groups: form-level buttons,
' grids, filters, and the record's own fields. Nothing is unhooked here, so the subscriptions stay
' on the controls and keep the business logic object reachable for as long as those controls live.
Namespace ServiceContract.Details
    ''' <summary>
    ''' The class has no fields. Its only effect is the subscriptions made in its constructor, and
    ''' these do not point back at the Controller, so an instance can be discarded once built
    ''' without undoing them.
    ''' </summary>
    Public Class Controller
        ''' <summary>
        ''' Each call adds another copy of every subscription, so creating two Controllers over the
        ''' same Configuration makes each event run its handler twice. AddressOf needs each
        ''' handler's parameters to be compatible with its event's delegate, so renaming or retyping
        ''' a handler breaks compilation here.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            ' Every .Fields and .BusinessLogic below refers to config. If config, Fields,
            ' BusinessLogic or any listed control is Nothing, the constructor throws partway
            ' through, and the handlers attached before that point stay attached.
            With config
                ' wire up form level events
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

                ' wire up form level buttons
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                ' Each save button has its own handler, unlike the cancel buttons below, so save
                ' behaviour can differ per tab without inspecting the sender.
                AddHandler .Fields.ServiceContract_CheckInSaveButton.Click, AddressOf .BusinessLogic.ServiceContract_CheckInSaveButton_Click
                AddHandler .Fields.ServiceContractModelSaveButton.Click, AddressOf .BusinessLogic.ServiceContractModelSaveButton_Click
                AddHandler .Fields.ModelGroupSaveButton.Click, AddressOf .BusinessLogic.ModelGroupSaveButton_Click
                AddHandler .Fields.ModelGroupItemSaveButton.Click, AddressOf .BusinessLogic.ModelGroupItemSaveButton_Click
                AddHandler .Fields.ServiceItemSaveButton.Click, AddressOf .BusinessLogic.ServiceItemSaveButton_Click
                AddHandler .Fields.ServiceContractFileSaveButton.Click, AddressOf .BusinessLogic.ServiceContractFileSaveButton_Click
                ' All seven cancel buttons share one handler, so anything that must differ between
                ' them has to be decided inside CancelButton_Click, for example from the sender.
                ' Giving one of them its own behaviour means pointing its line at a new method.
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.ServiceContract_CheckInCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.ServiceContractModelCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.ModelGroupCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.ModelGroupItemCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.ServiceItemCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.ServiceContractFileCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                ' A single delete button and handler serve the whole screen, and nothing here ties
                ' them to a tab, so the handler itself works out what is being deleted.
                AddHandler .Fields.DeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                AddHandler .Fields.ConfirmServiceContractButton.Click, AddressOf .BusinessLogic.ConfirmServiceContractButton_Click
                AddHandler .Fields.ExportServiceItemReportButton.Click, AddressOf .BusinessLogic.ExportServiceItemReportButton_Click
                ' Visual Basic matches names without regard to case, so these upper-case handler
                ' names bind to their methods however those methods are cased where they are
                ' declared.
                AddHandler .Fields.Main_ViewServiceContractAssignmentButton.Click, AddressOf .BusinessLogic.MAIN_VIEWSERVICECONTRACTASSIGNMENTBUTTON_Click
                AddHandler .Fields.Main_ViewAssetButton.Click, AddressOf .BusinessLogic.MAIN_VIEWASSETBUTTON_Click
                AddHandler .Fields.ServiceItem_AddServiceItemButton.Click, AddressOf .BusinessLogic.SERVICEITEM_ADDSERVICEITEMBUTTON_Click
                AddHandler .Fields.ServiceItem_EditServiceItem_CopyButton.Click, AddressOf .BusinessLogic.SERVICEITEM_EDITSERVICEITEM_COPYBUTTON_Click

                ' Each of these four service contract item buttons has a dedicated handler, and
                ' the handler names mirror the control names, so renaming a control means updating
                ' both sides of its line.
                AddHandler .Fields.ServiceContractItem_EditExcelImport_ServiceContractItemButton.Click, AddressOf .BusinessLogic.SERVICECONTRACTITEM_EDITEXCELIMPORT_SERVICECONTRACTITEMBUTTON_Click
                AddHandler .Fields.ServiceContractItem_EditExcelImport_ServiceContractItem_RemoveButton.Click, AddressOf .BusinessLogic.SERVICECONTRACTITEM_EDITEXCELIMPORT_SERVICECONTRACTITEM_REMOVEBUTTON_Click
                AddHandler .Fields.ServiceContractItem_EditServiceContractItemImportButton.Click, AddressOf .BusinessLogic.SERVICECONTRACTITEM_EDITSERVICECONTRACTITEMIMPORTBUTTON_Click
                AddHandler .Fields.ServiceContractItem_ExportServiceContractItemButton.Click, AddressOf .BusinessLogic.ServiceContractItem_ExportServiceContractItemButton_Click

                ' wire up grid events
                AddHandler .Fields.ServiceContractModelGrid.ButtonClick, AddressOf .BusinessLogic.ServiceContractModelGrid_ButtonClick
                ' The first three grids share one pattern of five events: button click, grid
                ' change, leaving the grid, cell editor set-up and row click. Adding a grid on the
                ' same pattern means adding all five lines with matching handlers.
                AddHandler .Fields.ServiceContractModelGrid.GridChanged, AddressOf .BusinessLogic.ServiceContractModelGrid_GridChanged
                AddHandler .Fields.ServiceContractModelGrid.Leave, AddressOf .BusinessLogic.ServiceContractModelGrid_Leave
                ' CellEditorInitialised is wired only for the three model grids. The service item
                ' and file grids below never route it to the business logic.
                AddHandler .Fields.ServiceContractModelGrid.CellEditorInitialised, AddressOf .BusinessLogic.ServiceContractModelGrid_CellEditorInitialised
                AddHandler .Fields.ServiceContractModelGrid.RowClick, AddressOf .BusinessLogic.ServiceContractModelGrid_RowClick

                AddHandler .Fields.ModelGroupGrid.ButtonClick, AddressOf .BusinessLogic.ModelGroupGrid_ButtonClick
                AddHandler .Fields.ModelGroupGrid.GridChanged, AddressOf .BusinessLogic.ModelGroupGrid_GridChanged
                AddHandler .Fields.ModelGroupGrid.Leave, AddressOf .BusinessLogic.ModelGroupGrid_Leave
                AddHandler .Fields.ModelGroupGrid.CellEditorInitialised, AddressOf .BusinessLogic.ModelGroupGrid_CellEditorInitialised
                AddHandler .Fields.ModelGroupGrid.RowClick, AddressOf .BusinessLogic.ModelGroupGrid_RowClick

                AddHandler .Fields.ModelGroupItemGrid.ButtonClick, AddressOf .BusinessLogic.ModelGroupItemGrid_ButtonClick
                AddHandler .Fields.ModelGroupItemGrid.GridChanged, AddressOf .BusinessLogic.ModelGroupItemGrid_GridChanged
                AddHandler .Fields.ModelGroupItemGrid.Leave, AddressOf .BusinessLogic.ModelGroupItemGrid_Leave
                AddHandler .Fields.ModelGroupItemGrid.CellEditorInitialised, AddressOf .BusinessLogic.ModelGroupItemGrid_CellEditorInitialised
                AddHandler .Fields.ModelGroupItemGrid.RowClick, AddressOf .BusinessLogic.ModelGroupItemGrid_RowClick

                ' The service item grid has no cell editor set-up but adds row and child-row
                ' double clicks. ChildRowDoubleClick is wired only here, so a double click on a
                ' nested row of any other grid reaches no handler from this class.
                AddHandler .Fields.ServiceItemGrid.ButtonClick, AddressOf .BusinessLogic.ServiceItemGrid_ButtonClick
                AddHandler .Fields.ServiceItemGrid.GridChanged, AddressOf .BusinessLogic.ServiceItemGrid_GridChanged
                AddHandler .Fields.ServiceItemGrid.Leave, AddressOf .BusinessLogic.ServiceItemGrid_Leave
                AddHandler .Fields.ServiceItemGrid.RowClick, AddressOf .BusinessLogic.ServiceItemGrid_RowClick
                AddHandler .Fields.ServiceItemGrid.RowDoubleClick, AddressOf .BusinessLogic.ServiceItemGrid_RowDoubleClick
                AddHandler .Fields.ServiceItemGrid.ChildRowDoubleClick, AddressOf .BusinessLogic.ServiceItemGrid_ChildRowDoubleClick

                ' The file grid takes the same events as the service item grid except
                ' ChildRowDoubleClick.
                AddHandler .Fields.ServiceContractFileGrid.ButtonClick, AddressOf .BusinessLogic.ServiceContractFileGrid_ButtonClick
                AddHandler .Fields.ServiceContractFileGrid.GridChanged, AddressOf .BusinessLogic.ServiceContractFileGrid_GridChanged
                AddHandler .Fields.ServiceContractFileGrid.Leave, AddressOf .BusinessLogic.ServiceContractFileGrid_Leave
                AddHandler .Fields.ServiceContractFileGrid.RowClick, AddressOf .BusinessLogic.ServiceContractFileGrid_RowClick
                AddHandler .Fields.ServiceContractFileGrid.RowDoubleClick, AddressOf .BusinessLogic.ServiceContractFileGrid_RowDoubleClick

                ' wire up filter events
                AddHandler .Fields.ModelGroup_IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.ModelGroup_IsActiveFilterCheckBox_ToggleStateChanged
                ' The check boxes report through ToggleStateChanged and the combo boxes through
                ' SelectedValueChanged, so each filter handler runs once per toggle or selection
                ' change.
                AddHandler .Fields.ModelGroupItem_ModelGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ModelGroupItem_ModelGroupIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ServiceItem_ServiceItemTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ServiceItem_ServiceItemTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ServiceItem_IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.ServiceItem_IsActiveFilterCheckBox_ToggleStateChanged
                ' The active and not-active filters for service contract items are separate check
                ' boxes with separate handlers, so any rule linking the two lives in those
                ' handlers.
                AddHandler .Fields.ServiceContractItem_IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.ServiceContractItem_IsActiveFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.ServiceContractItem_IsNotActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.ServiceContractItem_IsNotActiveFilterCheckBox_ToggleStateChanged

                ' wire up tab strip
                AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
                ' Each editable field of the record has its own handler, one per control. Adding a
                ' field to the form therefore needs a matching line here and a matching method on
                ' the business logic object.
                AddHandler .Fields.IsAllAssetModelCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAllAssetModelCheckBox_ToggleStateChanged
                AddHandler .Fields.IsDefaultCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsDefaultCheckBox_ToggleStateChanged
                ' TextChanged is raised on each change to the text, so these three handlers run
                ' once per keystroke rather than once per finished edit.
                AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
                AddHandler .Fields.ServiceContractNameTextBox.TextChanged, AddressOf .BusinessLogic.ServiceContractNameTextBox_TextChanged
                AddHandler .Fields.StoreAfterDaysTextBox.TextChanged, AddressOf .BusinessLogic.StoreAfterDaysTextBox_TextChanged
                AddHandler .Fields.IsAssetModelReqCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAssetModelReqCheckBox_ToggleStateChanged
                AddHandler .Fields.IsAutoDestructionApprovedOnCheckInCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAutoDestructionApprovedOnCheckInCheckBox_ToggleStateChanged
                AddHandler .Fields.IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox_ToggleStateChanged
                AddHandler .Fields.IsBadgeClientReqCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsBadgeClientReqCheckBox_ToggleStateChanged
                AddHandler .Fields.IsCannibalisePartsCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsCannibalisePartsCheckBox_ToggleStateChanged
                AddHandler .Fields.IsCheckInPhotoReqCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsCheckInPhotoReqCheckBox_ToggleStateChanged
                AddHandler .Fields.IsDestructionApprovalDuringProcessingCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsDestructionApprovalDuringProcessingCheckBox_ToggleStateChanged
                AddHandler .Fields.IsInServiceTestingCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsInServiceTestingCheckBox_ToggleStateChanged
                AddHandler .Fields.IsLabelClientReqCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsLabelClientReqCheckBox_ToggleStateChanged
                AddHandler .Fields.IsManufacturerReqCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsManufacturerReqCheckBox_ToggleStateChanged
                AddHandler .Fields.IsManufacturerSerialNoReqCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsManufacturerSerialNoReqCheckBox_ToggleStateChanged
                AddHandler .Fields.IsManufactureYearReqCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsManufactureYearReqCheckBox_ToggleStateChanged
                AddHandler .Fields.IsModuleSerialNoReqCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsModuleSerialNoReqCheckBox_ToggleStateChanged
                AddHandler .Fields.IsRHDCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsRHDCheckBox_ToggleStateChanged
                AddHandler .Fields.IsSIMRecoveryAtDestructionCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsSIMRecoveryAtDestructionCheckBox_ToggleStateChanged
                AddHandler .Fields.IsUseCase4CheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsUseCase4CheckBox_ToggleStateChanged

                'IR 83191
                AddHandler .Fields.FileListBox.DragDrop, AddressOf .BusinessLogic.FileListBox_DragDrop
            End With 'config
        End Sub 'New
    End Class 'Controller
End Namespace 'GALROREN.Main.Screens.ServiceContract.Details
