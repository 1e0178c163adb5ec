' Declares the parts of the client details Fields class that hold its state: the screen's buttons,
' filter check boxes, filter combo boxes and their labels, text boxes, and a few nullable and
' Boolean values. Every member is an auto-implemented property with no logic of its own, so
' setting or reading one has no side effects. Each control property and each nullable value starts
' as Nothing until it is assigned. The plain Boolean filter flags start as False. Because nothing
' in these properties links one to another, any pairing between a control and its label, or
' between a save and a cancel button, is kept only by the code that assigns and uses them.
Imports RalnoRo.WinForms.Interfaces

Namespace Client.Details
    Partial Public Class Fields
        Implements IFields

#Region " Buttons"

        ''' <summary>
        ''' Save and cancel buttons come in pairs, one pair per editable section. Each starts as
        ''' Nothing, so reading its members or attaching a handler before it is assigned throws a
        ''' NullReferenceException.
        ''' </summary>
        Public Property InvoiceSettingsSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property InvoiceSettingsCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ClientInvoiceLineTypeSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ClientInvoiceLineTypeCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ClientInvoiceGroupSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ClientInvoiceGroupCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ClientAssetModelSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ClientAssetModelCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ClientBadgeLabelSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ClientBadgeLabelCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ClientAssetTypeSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ClientAssetTypeCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' The foreign asset and repat asset blocks below mirror each other member for member, so a
        ''' change to one block usually needs the same change in the other.
        ''' </summary>
        Public Property ModelGroup_ForeignAssetSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ModelGroup_ForeignAssetCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property ModelGroupItem_ForeignAssetSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ModelGroupItem_ForeignAssetCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property ModelGroup_RepatAssetSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ModelGroup_RepatAssetCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property ModelGroupItem_RepatAssetSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ModelGroupItem_RepatAssetCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Only one delete button is declared, unlike the per-section save and cancel pairs above.
        ''' </summary>
        Public Property DeleteButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property Main_EditAddressButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property Main_ViewServiceContractButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property Contact_AddContactButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Select all and deselect all buttons exist only for the invoice line type and asset type
        ''' sections.
        ''' </summary>
        Public Property ClientInvoiceLineType_SelectAllButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ClientInvoiceLineType_DeselectAllButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property ClientAssetType_SelectAllButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ClientAssetType_DeselectAllButton As RalnoRo.WinForms.Controls.Buttons.Button


#End Region

#Region " CheckBoxes"

        ''' <summary>
        ''' Each filter control is paired with a separate _Label property of the same base name.
        ''' Assigning one does not assign the other, so each must be set on its own.
        ''' </summary>
        Public Property ClientInvoiceLineType_IsSelectedFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property ClientInvoiceLineType_IsSelectedFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property ClientInvoiceGroup_IsActiveFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property ClientInvoiceGroup_IsActiveFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' This is a plain Boolean value, not a control, so it defaults to False rather than
        ''' Nothing and cannot represent an unset state.
        ''' </summary>
        Public Property ModelGroup_ForeignAsset_IsForeignAssetModelGroupFilter As Boolean
        Public Property ModelGroup_ForeignAsset_IsActiveFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property ModelGroup_ForeignAsset_IsActiveFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' These are combo boxes, not check boxes, even though they sit in the CheckBoxes region.
        ''' The region name places no limit on the types declared in it.
        ''' </summary>
        Public Property ModelGroupItem_ForeignAsset_AssetTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ModelGroupItem_ForeignAsset_AssetTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ModelGroupItem_ForeignAsset_ModelGroupIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ModelGroupItem_ForeignAsset_ModelGroupIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property ModelGroupItem_ForeignAsset_IsForeignAssetModelGroupFilter As Boolean
        Public Property ModelGroupItem_ForeignAsset_IsNotDefaultFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property ModelGroupItem_ForeignAsset_IsNotDefaultFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label


        ''' <summary>
        ''' The repat model group block follows the same pattern as its foreign counterpart: a
        ''' Boolean flag followed by an active filter check box and its label.
        ''' </summary>
        Public Property ModelGroup_RepatAsset_IsRepatAssetModelGroupFilter As Boolean
        Public Property ModelGroup_RepatAsset_IsActiveFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property ModelGroup_RepatAsset_IsActiveFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' In this block the Boolean flag comes before the combo boxes, while in the foreign block
        ''' it comes after them. Declaration order has no effect on behaviour.
        ''' </summary>
        Public Property ModelGroupItem_RepatAsset_IsRepatAssetModelGroupFilter As Boolean
        Public Property ModelGroupItem_RepatAsset_AssetTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ModelGroupItem_RepatAsset_AssetTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ModelGroupItem_RepatAsset_ModelGroupIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ModelGroupItem_RepatAsset_ModelGroupIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ModelGroupItem_RepatAsset_IsNotDefaultFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property ModelGroupItem_RepatAsset_IsNotDefaultFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label

#End Region

#Region " Member Variables"

        ''' <summary>
        ''' Declared as Integer?, so Nothing is kept distinct from 0. Callers should test HasValue
        ''' before reading Value, because reading Value when it is Nothing throws an
        ''' InvalidOperationException.
        ''' </summary>
        Public Property ClientID As Integer?

        ''' <summary>
        ''' These Boolean? properties are tri-state: True, False or Nothing. In VB, comparisons
        ''' against Nothing give Nothing, and an If statement treats that result as not True.
        ''' </summary>
        Public Property IsManufacturer As Boolean?
        Public Property IsNotOwner As Boolean?
        Public Property IsNotOwnerOrInstaller As Boolean?
        Public Property IsUnknown As Boolean?

        ''' <summary>
        ''' Integer?, like ClientID, so an absent address is Nothing rather than 0.
        ''' </summary>
        Public Property MainAddressID As Integer?

        ''' <summary>
        ''' Also tri-state, so Nothing is a separate state from False and must be handled on its own
        ''' in any comparison.
        ''' </summary>
        Public Property PrevIsActive As Boolean?
#End Region

#Region " Labels and TextBoxes"

        Public Property ClientNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The client text fields use NonMaskedTextBox, so this file applies no input mask to them.
        ''' </summary>
        Public Property ClientNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ClientRefTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ClientRefTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ClientTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ClientTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

#End Region

#Region " Other"

        ''' <summary>
        ''' In this region each label is declared before its check box, which is the reverse of the
        ''' order used in the filter regions above. Order has no effect on behaviour.
        ''' </summary>
        Public Property HasActiveConfirmedServiceContractCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HasActiveConfirmedServiceContractCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox

        Public Property HasServiceContractCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HasServiceContractCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox

        Public Property IsActiveCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property IsActiveCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox

        Public Property IsForeignAssetCheckInPhotoReqCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property IsForeignAssetCheckInPhotoReqCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox

        Public Property IsMixedRepatStockCageCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property IsMixedRepatStockCageCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox

        ''' <summary>
        ''' Each key contact field is a NonMaskedTextBox with its own separate label property.
        ''' </summary>
        Public Property KeyContactEmailTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property KeyContactEmailTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property KeyContactNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property KeyContactNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property KeyContactPhoneTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label


#End Region

    End Class
End Namespace
