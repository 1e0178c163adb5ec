' Holds the buttons, filter controls, labelled detail controls and nullable record values that one
' Partial Fields class exposes, all as auto-implemented properties. None of them creates or wires
' a control. Each control property stays Nothing until some other code assigns it, and a read
' before that returns Nothing. Scalar values use Nullable types, so "not set" stays separate from
' False or zero. Because the class is Partial, these members merge with every other Partial Fields
' declaration into one type, and that combined type is what satisfies IFields.
Namespace ServiceContract.Details
    Partial Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields
        ''' <summary>
        ''' A button property is a plain reference. Its setter only stores the object: it attaches
        ''' no handlers and does not add the button to any form.
        ''' </summary>
        Public Property ModelGroupItemCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ServiceItemSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ServiceItemCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ServiceContractFileSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ServiceContractFileCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property DeleteButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ConfirmServiceContractButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ExportServiceItemReportButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Prefixes such as Main_ and ServiceItem_ only group these names. Each one is still an
        ''' independent property with no link to the others.
        ''' </summary>
        Public Property Main_ViewServiceContractAssignmentButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property Main_ViewAssetButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ServiceItem_AddServiceItemButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ServiceItem_EditServiceItem_CopyButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ServiceContractItem_EditExcelImport_ServiceContractItemButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ServiceContractItem_EditExcelImport_ServiceContractItem_RemoveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ServiceContractItem_EditServiceContractItemImportButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ServiceContractItem_ExportServiceContractItemButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Unlike its neighbours, this is a plain Boolean value rather than a control, so it
        ''' defaults to False, not Nothing.
        ''' </summary>
        Public Property ModelGroup_IsServiceContractModelGroupFilter As Boolean
        ''' <summary>
        ''' Filter controls come in pairs named X and X_Label. These are two separate properties, so
        ''' assigning one leaves the other untouched.
        ''' </summary>
        Public Property ModelGroup_IsActiveFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property ModelGroup_IsActiveFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ModelGroupItem_ModelGroupIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ModelGroupItem_ModelGroupIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' This is a plain Boolean too, and it is independent of
        ''' ModelGroup_IsServiceContractModelGroupFilter above. Setting one never changes the other.
        ''' </summary>
        Public Property ModelGroupItem_IsServiceContractModelGroupFilter As Boolean
        Public Property ServiceItem_ServiceItemTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ServiceItem_ServiceItemTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ServiceItem_IsActiveFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property ServiceItem_IsActiveFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ServiceContractItem_IsActiveFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property ServiceContractItem_IsActiveFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The active and not-active checkboxes are separate properties. Nothing in this class ties
        ''' their Checked states together, so both can be checked at once.
        ''' </summary>
        Public Property ServiceContractItem_IsNotActiveFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property ServiceContractItem_IsNotActiveFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' An Integer? starts as Nothing. When ClientID is unset, ClientID = 5 evaluates to
        ''' Nothing, and an If statement treats that as False. ClientID = 0, by contrast, has
        ''' HasValue True.
        ''' </summary>
        Public Property AssetTypeID As Integer?
        Public Property ClientID As Integer?
        ''' <summary>
        ''' Each Boolean? has three states: Nothing, True and False. An If on HasSIM takes the False
        ''' branch for both Nothing and False. Use HasValue to tell "unknown" apart from "no".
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
        ''' These are stored nullable values, not controls. Nothing in this class updates them when
        ''' IsActiveCheckBox or any other control changes.
        ''' </summary>
        Public Property PrevIsActive As Boolean?
        Public Property PrevIsCheckInPhotoReq As Boolean?
        ''' <summary>
        ''' A String auto-property starts as Nothing. String.IsNullOrEmpty catches both the unset
        ''' and the blank case.
        ''' </summary>
        Public Property ServiceContractFullName As String
        Public Property ServiceContractID As Integer?
        Public Property ServiceTypeID As Integer?
        Public Property TrafficLightID As Integer?
        Public Property FileSubTypeID As Integer?
        ''' <summary>
        ''' The detail controls list each label first and then its control. Every pair is two
        ''' independent references.
        ''' </summary>
        Public Property AssetTypeNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property AssetTypeNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ClientNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ClientNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ConfirmedTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ConfirmedTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property IsActiveCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property IsActiveCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsAllAssetModelCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property IsAllAssetModelCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsDefaultCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property IsDefaultCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property NotesTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property NotesTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property SalesOrderLineCountTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The type argument fixes this box's numeric type to Integer. Changing it to another type
        ''' means changing every place that reads the value.
        ''' </summary>
        Public Property SalesOrderLineCountTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property ServiceContractAssignmentCountTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ServiceContractAssignmentCountTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property ServiceContractNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ServiceContractNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ServiceContractRefTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ServiceContractRefTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ServiceContractStatusNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ServiceContractStatusNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ServiceTypeNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ServiceTypeNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property StoreAfterDaysTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Like the count boxes, StoreAfterDaysTextBox is typed to Integer, so it cannot carry a
        ''' fractional number of days.
        ''' </summary>
        Public Property StoreAfterDaysTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property IsAssetModelReqCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property IsAssetModelReqCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        ''' <summary>
        ''' Unlike the Boolean filter flags at the top, these checkboxes keep their Checked state on
        ''' the control itself. There is no separate Boolean property that mirrors it.
        ''' </summary>
        Public Property IsAutoDestructionApprovedOnCheckInCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property IsAutoDestructionApprovedOnCheckInCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        ''' <summary>
        ''' As with every _Label property, the setter only stores the reference. The label's text
        ''' and placement stay as they were.
        ''' </summary>
        Public Property IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    End Class
End Namespace
