' Declares the state of a service contract detail screen. It holds the screen's header labels, tab
' strip and tabs, per-tab buttons, filter controls, label-and-control pairs for the main record, a
' file list, grids, and nullable values describing the loaded record. Apart from the read-only
' configuration field, every member is an auto-property with no logic. Each therefore starts as
' Nothing until it is assigned, except the two plain Boolean filter flags, which start as False.
' Anything that reads a control property before it is assigned gets a NullReferenceException.
Imports RalnoRo.Reporting.ReportGenerator
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ListBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Menus
Imports RalnoRo.WinForms.Controls.Panels
Imports RalnoRo.WinForms.Controls.PictureBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Splitters

Namespace ServiceContract.Details

    Partial Public Class Fields
        Implements IFields

#Region " Private Fields "

        ''' <summary>
        ''' Being ReadOnly with no initializer, it can only be given a value inside a constructor of
        ''' this class. After construction it cannot be replaced.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Friend limits access to code in the same assembly, so it is not part of what IFields
        ''' exposes publicly.
        ''' </summary>
        Friend Property DragDropHelper As ListBoxDragDropHelper

        ''' <summary>
        ''' Starts as Nothing, so a List must be assigned before any message is added. Calling Add
        ''' on the unassigned property throws.
        ''' </summary>
        Friend Property UpdateErrorList As List(Of String)

#End Region

#Region " Header Panel "

        Public Property HeaderPanelTitleLabel() As Label
        Public Property HeaderPanelSubTitleLabel() As Label
        Public Property HeaderPanelUserInfoLabel() As Label

#End Region

        ''' <summary>
        ''' Nullable, so an unset screen ID (Nothing) stays distinct from a real ID of 0.
        ''' </summary>
        Public Property AppScreenID As Integer?

        ''' <summary>
        ''' The eight tab properties below are independent references. Nothing here ties them to
        ''' this TabStrip, so each must be assigned separately.
        ''' </summary>
        Public Property Tabs As TabStrip
        Public Property MainTab As Tab
        Public Property ServiceContract_CheckInTab As Tab
        Public Property ServiceContractModelTab As Tab
        Public Property ModelGroupTab As Tab
        Public Property ModelGroupItemTab As Tab
        Public Property ServiceItemTab As Tab
        Public Property ServiceContractItemTab As Tab
        Public Property ServiceContractFileTab As Tab

#Region " Header Panel Fields "

        ''' <summary>
        ''' Save/Cancel pairs exist for seven of the eight tabs, with no pair for
        ''' ServiceContractItemTab. The ServiceContractItem_ buttons further down are the only
        ''' buttons named for that tab.
        ''' </summary>
        Public Property MainSaveButton() As Button
        Public Property MainCancelButton() As Button

        Public Property ServiceContract_CheckInSaveButton() As Button
        Public Property ServiceContract_CheckInCancelButton() As Button

        Public Property ServiceContractModelSaveButton() As Button
        Public Property ServiceContractModelCancelButton() As Button

        Public Property ModelGroupSaveButton() As Button
        Public Property ModelGroupCancelButton() As Button

        Public Property ModelGroupItemSaveButton() As Button
        Public Property ModelGroupItemCancelButton() As Button

        Public Property ServiceItemSaveButton() As Button
        Public Property ServiceItemCancelButton() As Button

        Public Property ServiceContractFileSaveButton() As Button
        Public Property ServiceContractFileCancelButton() As Button

        ''' <summary>
        ''' Only one delete button is declared for all tabs, unlike the per-tab save and cancel
        ''' buttons.
        ''' </summary>
        Public Property DeleteButton() As Button

        Public Property ConfirmServiceContractButton() As Button

        Public Property ExportServiceItemReportButton() As Button

        Public Property Main_ViewServiceContractAssignmentButton() As Button
        Public Property Main_ViewAssetButton() As Button

        Public Property ServiceItem_AddServiceItemButton() As Button
        Public Property ServiceItem_EditServiceItem_CopyButton() As Button

        Public Property ServiceContractItem_EditExcelImport_ServiceContractItemButton() As Button
        Public Property ServiceContractItem_EditExcelImport_ServiceContractItem_RemoveButton() As Button
        Public Property ServiceContractItem_EditServiceContractItemImportButton() As Button
        Public Property ServiceContractItem_ExportServiceContractItemButton() As Button

#End Region

#Region  " Filter Fields " 

#Region "' ModelGroup Filter Fields "

        ''' <summary>
        ''' A plain Boolean, not a control, so it defaults to False and holds no value a user can
        ''' toggle directly. The same holds for ModelGroupItem_IsServiceContractModelGroupFilter.
        ''' </summary>
        Public Property ModelGroup_IsServiceContractModelGroupFilter As Boolean
        Public Property ModelGroup_IsActiveFilterCheckBox() As CheckBox
        Public Property ModelGroup_IsActiveFilterCheckBox_Label() As Label
#End Region

#Region "' ModelGroupItem Filter Fields "

        ''' <summary>
        ''' Each filter control has its own label property, and both must be assigned independently.
        ''' </summary>
        Public Property ModelGroupItem_ModelGroupIDFilterComboBox() As ComboBox
        Public Property ModelGroupItem_ModelGroupIDFilterComboBox_Label() As Label

        Public Property ModelGroupItem_IsServiceContractModelGroupFilter As Boolean
#End Region

#Region "' ServiceItem Filter Fields "

        Public Property ServiceItem_ServiceItemTypeIDFilterComboBox() As ComboBox
        Public Property ServiceItem_ServiceItemTypeIDFilterComboBox_Label() As Label

        Public Property ServiceItem_IsActiveFilterCheckBox() As CheckBox
        Public Property ServiceItem_IsActiveFilterCheckBox_Label() As Label

#End Region

#Region "' ServiceContractItem Filter Fields "

        ''' <summary>
        ''' Active and not-active are two separate check boxes rather than one control. Code reading
        ''' them sees two independent flags, and both can be True or both False at once.
        ''' </summary>
        Public Property ServiceContractItem_IsActiveFilterCheckBox() As CheckBox
        Public Property ServiceContractItem_IsActiveFilterCheckBox_Label() As Label

        Public Property ServiceContractItem_IsNotActiveFilterCheckBox() As CheckBox
        Public Property ServiceContractItem_IsNotActiveFilterCheckBox_Label() As Label

#End Region

#End Region

        ''' <summary>
        ''' Nullable Integer values let a missing ID (Nothing) be told apart from 0.
        ''' </summary>
        Public Property AssetTypeID As Integer?
        Public Property ClientID As Integer?
        ''' <summary>
        ''' For these Boolean? values, VB comparisons propagate Nothing. If HasSIM is Nothing, then
        ''' HasSIM = True evaluates to Nothing, and an If statement treats that as False, the same
        ''' as when HasSIM is False. Testing HasValue first is the only way to tell "unknown" from
        ''' "no".
        ''' </summary>
        Public Property HasModuleSerialNo As Boolean?
        Public Property HasNoServiceContractItemImport As Boolean?
        Public Property HasSalesOrderLine As Boolean?
        Public Property HasServiceContractAssignment As Boolean?
        Public Property HasServiceContractItem As Boolean?
        Public Property HasServiceContractItemImport As Boolean?
        Public Property HasSIM As Boolean?
        Public Property IsAssetTypeCheckInPhotoReq As Boolean?
        Public Property IsConfirmed As Boolean?
        Public Property IsDisposal As Boolean?
        Public Property IsGasRegulator As Boolean?
        Public Property IsPending As Boolean?
        Public Property IsQuarantine As Boolean?
        Public Property IsRepatriation As Boolean?
        Public Property IsStorage As Boolean?
        Public Property IsTriageRefurbishment As Boolean?
        ''' <summary>
        ''' Hold Boolean? values separate from IsActiveCheckBox and IsCheckInPhotoReqCheckBox.
        ''' Changing either check box does not update these properties.
        ''' </summary>
        Public Property PrevIsActive As Boolean?
        Public Property PrevIsCheckInPhotoReq As Boolean?
        ''' <summary>
        ''' A plain String, so unlike the nullable members above it has no HasValue. Nothing and an
        ''' empty string are different values here.
        ''' </summary>
        Public Property ServiceContractFullName As String
        Public Property ServiceContractID As Integer?
        Public Property ServiceTypeID As Integer?
        Public Property TrafficLightID As Integer?
        Public Property FileSubTypeID As Integer?

#Region " Form Fields: "

#Region " Main Detail Field(s): "

        ''' <summary>
        ''' Each field is a pair: a Label property followed by the control it captions. Text values
        ''' use NonMaskedTextBox.
        ''' </summary>
        Public Property AssetTypeNameTextBox_Label() As Label
        Public Property AssetTypeNameTextBox() As NonMaskedTextBox

        Public Property ClientNameTextBox_Label() As Label
        Public Property ClientNameTextBox() As NonMaskedTextBox

        Public Property ConfirmedTextTextBox_Label() As Label
        Public Property ConfirmedTextTextBox() As NonMaskedTextBox

        Public Property IsActiveCheckBox_Label() As Label
        Public Property IsActiveCheckBox() As CheckBox

        Public Property IsAllAssetModelCheckBox_Label() As Label
        Public Property IsAllAssetModelCheckBox() As CheckBox

        Public Property IsDefaultCheckBox_Label() As Label
        Public Property IsDefaultCheckBox() As CheckBox

        Public Property NotesTextBox_Label() As Label
        Public Property NotesTextBox() As NonMaskedTextBox

        Public Property SalesOrderLineCountTextBox_Label() As Label
        ''' <summary>
        ''' The two counts and StoreAfterDaysTextBox are typed as MaskedNumericTextBox(Of Integer),
        ''' so their content is meant to be read as a whole number rather than free text.
        ''' </summary>
        Public Property SalesOrderLineCountTextBox() As MaskedNumericTextBox(Of Integer)

        Public Property ServiceContractAssignmentCountTextBox_Label() As Label
        Public Property ServiceContractAssignmentCountTextBox() As MaskedNumericTextBox(Of Integer)

        Public Property ServiceContractNameTextBox_Label() As Label
        Public Property ServiceContractNameTextBox() As NonMaskedTextBox

        Public Property ServiceContractRefTextBox_Label() As Label
        Public Property ServiceContractRefTextBox() As NonMaskedTextBox

        Public Property ServiceContractStatusNameTextBox_Label() As Label
        Public Property ServiceContractStatusNameTextBox() As NonMaskedTextBox

        Public Property ServiceTypeNameTextBox_Label() As Label
        Public Property ServiceTypeNameTextBox() As NonMaskedTextBox

        Public Property StoreAfterDaysTextBox_Label() As Label
        Public Property StoreAfterDaysTextBox() As MaskedNumericTextBox(Of Integer)

        Public Property IsAssetModelReqCheckBox_Label() As Label
        Public Property IsAssetModelReqCheckBox() As CheckBox

        Public Property IsAutoDestructionApprovedOnCheckInCheckBox_Label() As Label
        Public Property IsAutoDestructionApprovedOnCheckInCheckBox() As CheckBox

        Public Property IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox_Label() As Label
        Public Property IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox() As CheckBox

        Public Property IsBadgeClientReqCheckBox_Label() As Label
        Public Property IsBadgeClientReqCheckBox() As CheckBox

        Public Property IsCannibalisePartsCheckBox_Label() As Label
        Public Property IsCannibalisePartsCheckBox() As CheckBox

        Public Property IsCheckInPhotoReqCheckBox_Label() As Label
        Public Property IsCheckInPhotoReqCheckBox() As CheckBox

        Public Property IsDestructionApprovalDuringProcessingCheckBox_Label() As Label
        Public Property IsDestructionApprovalDuringProcessingCheckBox() As CheckBox

        Public Property IsInServiceTestingCheckBox_Label() As Label
        Public Property IsInServiceTestingCheckBox() As CheckBox

        Public Property IsLabelClientReqCheckBox_Label() As Label
        Public Property IsLabelClientReqCheckBox() As CheckBox

        Public Property IsManufacturerReqCheckBox_Label() As Label
        Public Property IsManufacturerReqCheckBox() As CheckBox

        Public Property IsManufacturerSerialNoReqCheckBox_Label() As Label
        Public Property IsManufacturerSerialNoReqCheckBox() As CheckBox

        Public Property IsManufactureYearReqCheckBox_Label() As Label
        Public Property IsManufactureYearReqCheckBox() As CheckBox

        Public Property IsModuleSerialNoReqCheckBox_Label() As Label
        Public Property IsModuleSerialNoReqCheckBox() As CheckBox

        ''' <summary>
        ''' These four are declared without empty parentheses. In VB this is the same kind of
        ''' auto-property as the forms above.
        ''' </summary>
        Public Property IsRHDCheckBox_Label As Label
        Public Property IsRHDCheckBox As CheckBox

        Public Property IsSIMRecoveryAtDestructionCheckBox_Label As Label
        Public Property IsSIMRecoveryAtDestructionCheckBox As CheckBox

        Public Property IsUseCase4CheckBox_Label As Label
        Public Property IsUseCase4CheckBox As CheckBox


#End Region

#Region " Main Files Detail Field(s): "

        Public Property FileListBox_Label() As Label
        ''' <summary>
        ''' The only ListBox among the members.
        ''' </summary>
        Public Property FileListBox() As ListBox

#End Region

#Region " Grids "

        ''' <summary>
        ''' There are six grids, one for each tab except MainTab and ServiceContract_CheckInTab,
        ''' which have no grid property here.
        ''' </summary>
        Public Property ServiceContractModelGrid() As Grid
        Public Property ModelGroupGrid() As Grid
        Public Property ModelGroupItemGrid() As Grid
        Public Property ServiceItemGrid() As Grid
        Public Property ServiceContractItemGrid() As Grid
        Public Property ServiceContractFileGrid() As Grid

#End Region

#End Region
    End Class

End Namespace
