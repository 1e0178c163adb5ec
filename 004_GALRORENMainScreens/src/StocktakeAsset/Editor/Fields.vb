Option Explicit On
Option Strict On

Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Security

Imports GALROREN.Common.Interfaces.DataModels.Objects
Imports GALROREN.Common.Objects
Imports GALROREN.Common.Enums

Namespace StocktakeAsset.Editor

    ''' <summary>
    ''' Holds the identifiers and flags for one stocktake asset record, and builds the header
    ''' labels, buttons, labels and inputs that the screen binds to. Every control built here is
    ''' placed in the "Asset ReSort" security group.
    ''' </summary>
    Public Class Fields
        Implements IFields


#Region " Declarations "

        ''' <summary>
        ''' ReadOnly, so it can only be assigned in the constructor and keeps the configuration
        ''' passed in for the life of this instance.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region " Intrinsic Properties "

        ''' <summary>
        ''' Built in the constructor with a 14-point white font and the fixed caption "Add Stocktake
        ''' Asset". No field in this class, AssetID included, changes that caption, so the header
        ''' reads the same whether or not an existing record is loaded.
        ''' </summary>
        Public Property [HeaderPanelTitleLabel] As Labels.Label

        ''' <summary>
        ''' Built with a 12-point yellow font but no caption, so it shows no text until the screen
        ''' assigns one. Its font is two points smaller than the title's.
        ''' </summary>
        Public Property [HeaderPanelSubTitleLabel] As Labels.Label

        ''' <summary>
        ''' The constructor never creates this label, unlike the title and subtitle, so it is still
        ''' Nothing after New. Code that touches its members must assign it first or test for
        ''' Nothing.
        ''' </summary>
        Public Property [HeaderPanelUserInfoLabel] As Labels.Label

        ''' <summary>
        ''' This is the only intrinsic property with a default value. Every identifier, flag and
        ''' name below starts as Nothing.
        ''' </summary>
        Public Property [AppScreenID] As Integer? = 5722
        ''' <summary>
        ''' Save and Close are both 29 high with DefaultTabStop False, while the three Main_ buttons
        ''' are 23 high. Close gets the Name "CancelButton" in its initializer. Save is given no
        ''' Name here, so any lookup by Name cannot rely on a string set in this class.
        ''' </summary>
        Public Property [MainSaveButton] As Buttons.Button
        ''' <summary>
        ''' Close is the only button whose ControlPermissions are left untouched in the constructor.
        ''' No SecurityGroup or DesignPermissionType is assigned to it after its With block.
        ''' </summary>
        Public Property [MainCancelButton] As Buttons.Button
        ''' <summary>
        ''' The three Main_ buttons share one pattern: Height 23, IsDataAction False, an explicit
        ''' Name (AddStockLocation, AddPhoto, ViewPhoto) and the "Asset ReSort" group. None of the
        ''' five buttons gets a DesignPermissionType.
        ''' </summary>
        Public Property [Main_AddStockLocationButton] As Buttons.Button
        Public Property [Main_AddPhotoButton] As Buttons.Button
        ''' <summary>
        ''' The constructor sets no Enabled or Visible state on any button. Each one, View included,
        ''' starts with the button type's own defaults, whatever HasCheckInPhoto or the other flags
        ''' hold.
        ''' </summary>
        Public Property [Main_ViewPhotoButton] As Buttons.Button

        ''' <summary>
        ''' Nothing means no value has been set, which is not the same as 0. Check HasValue before
        ''' using the ID in a lookup or comparison.
        ''' </summary>
        Public Property [AssetID] As Integer? = Nothing

        ''' <summary>
        ''' Only the ID is held here, and its display name goes to AssetStatusNameTextBox. No code
        ''' in this class copies one into the other or keeps them in step, so setting this property
        ''' leaves the text box unchanged.
        ''' </summary>
        Public Property [AssetStatusID] As Integer? = Nothing

        ''' <summary>
        ''' Paired in meaning with the read-only AssetTypeNameTextBox. Neither is filled by the
        ''' constructor, so both start empty: the ID as Nothing and the box with no text.
        ''' </summary>
        Public Property [AssetTypeID] As Integer? = Nothing

        ''' <summary>
        ''' Held apart from ConsignmentClientNameTextBox, which is read-only. The screen shows the
        ''' client's name, and this ID is never displayed by any control built here.
        ''' </summary>
        Public Property [ConsignmentClientID] As Integer? = Nothing

        ''' <summary>
        ''' An Integer? like the other IDs in this region. Nothing here is distinct from a stored 0,
        ''' so a zero value cannot stand in for "unset".
        ''' </summary>
        Public Property [DispatchOrderAvailableToProcessByUID] As Integer? = Nothing

        ''' <summary>
        ''' This ID and the number shown in DispatchOrderNoTextBox are separate values. The box is
        ''' an Integer field formatted with "d0", and nothing in this class copies DispatchOrderID
        ''' into it or back.
        ''' </summary>
        Public Property [DispatchOrderID] As Integer? = Nothing

        ''' <summary>
        ''' Starts as Nothing. No control in this class shows it, so it is visible only to code that
        ''' reads the property.
        ''' </summary>
        Public Property [FileRefID] As Integer? = Nothing

        ''' <summary>
        ''' These nullable flags have three states. Comparing Nothing with = gives Nothing, and If
        ''' treats that as False. An unset flag and a False flag therefore take the same branch
        ''' unless HasValue is checked first.
        ''' </summary>
        Public Property [IsAllFoundInAssetAudit] As Boolean? = Nothing

        ''' <summary>
        ''' Independent of IsAllFoundInAssetAudit. Nothing here stops both flags from being True,
        ''' both False or both Nothing at once.
        ''' </summary>
        Public Property [IsAllInvalidAsset] As Boolean? = Nothing

        ''' <summary>
        ''' The Req flags (AssetModel, BadgeClient, LabelClient, ManufacturerSerialNo,
        ''' ModuleSerialNo, CompositeModuleSerialNo, InternalStockCage) have matching inputs. This
        ''' class never copies them into any input's IsRequired, so only AssetSerialNoTextBox is
        ''' marked required at construction.
        ''' </summary>
        Public Property [IsAssetModelReq] As Boolean? = Nothing

        Public Property [IsBadgeClientReq] As Boolean? = Nothing

        ''' <summary>
        ''' Kept apart from IsModuleSerialNoReq. Either can be Nothing while the other holds a
        ''' value, so code that needs one answer must decide how to combine them.
        ''' </summary>
        Public Property [IsCompositeModuleSerialNoReq] As Boolean? = Nothing

        Public Property [IsGasRegulator] As Boolean? = Nothing

        Public Property [IsLabelClientReq] As Boolean? = Nothing

        Public Property [IsManufacturerSerialNoReq] As Boolean? = Nothing

        Public Property [IsModuleSerialNoReq] As Boolean? = Nothing

        ''' <summary>
        ''' Starts as Nothing. LocationID, StocktakeStockLocationID and SuggestedStockLocationID are
        ''' three separate nullable IDs, and none of them is derived from another in this class.
        ''' </summary>
        Public Property [LocationID] As Integer? = Nothing

        Public Property [ServiceContractID] As Integer? = Nothing

        ''' <summary>
        ''' Distinct from AssetID. One can hold a value while the other is still Nothing, so a
        ''' HasValue check on one says nothing about the other.
        ''' </summary>
        Public Property [StocktakeAssetID] As Integer? = Nothing

        ''' <summary>
        ''' Paired in meaning with StocktakeFullName, which starts as Nothing too. Setting the ID
        ''' does not fill in the name.
        ''' </summary>
        Public Property [StocktakeID] As Integer? = Nothing

        Public Property [StocktakeItemStatusID] As Integer? = Nothing

        ''' <summary>
        ''' Held as an ID only. The input captioned "Stocktake Stock Cage Ref:"
        ''' (StockLocationNameTextBox) is read-only, and this class never writes the name for this
        ''' ID into it.
        ''' </summary>
        Public Property [StocktakeStockLocationID] As Integer? = Nothing

        ''' <summary>
        ''' Separate from HasStocktakeAssetFileCheckBox, whose label reads "Asset Audit Photo?:".
        ''' Changing this flag does not tick or clear that checkbox, and ticking it does not change
        ''' this flag.
        ''' </summary>
        Public Property [HasCheckInPhoto] As Boolean? = Nothing

        ''' <summary>
        ''' IsDispatchLayer and IsStockLayer are independent Boolean? values. Nothing here keeps
        ''' them mutually exclusive, so code that branches on one should not assume the other's
        ''' value.
        ''' </summary>
        Public Property [IsDispatchLayer] As Boolean? = Nothing

        Public Property [IsForeignAsset] As Boolean? = Nothing

        Public Property [IsInternalStockCageReq] As Boolean? = Nothing

        Public Property [IsStockLayer] As Boolean? = Nothing

        ''' <summary>
        ''' Independent of IsStockLayer. A record can say a layer is required while IsStockLayer is
        ''' still Nothing.
        ''' </summary>
        Public Property [IsStockLayerRequired] As Boolean? = Nothing

        ''' <summary>
        ''' The underscore is part of the property name. Typing in
        ''' ReSortParentStockLocationNameTextBox does not update this flag, because the constructor
        ''' wires no event handler.
        ''' </summary>
        Public Property [ReSortParentStockLocationName_IsInternal] As Boolean? = Nothing

        Public Property [ScreenConveyorModeID] As Integer? = Nothing

        ''' <summary>
        ''' The ID behind SuggestedStockLocationNameTextBox, which is read-only. As with the other
        ''' pairs, setting the ID leaves the text box's content unchanged.
        ''' </summary>
        Public Property [SuggestedStockLocationID] As Integer? = Nothing

        ''' <summary>
        ''' The casing "Trafficlight" differs from AssetStatusTrafficLightID and
        ''' StocktakeItemStatusTrafficLightID. VB ignores identifier case, but a lookup by
        ''' property-name string may not, so keep each spelling as written.
        ''' </summary>
        Public Property [WorkflowTypeTrafficlightID] As Integer? = Nothing

        Public Property [AssetStatusTrafficLightID] As Integer? = Nothing

        Public Property [IsDispatchPalletAssetWithReSort] As Boolean? = Nothing

        Public Property [StocktakeItemStatusTrafficLightID] As Integer? = Nothing

        ''' <summary>
        ''' Held apart from IsDispatchPalletAssetWithReSort. Both are nullable, and nothing here
        ''' ties one to the other.
        ''' </summary>
        Public Property [IsStockCageAssetWithoutReSort] As Boolean? = Nothing

        ''' <summary>
        ''' Starts as Nothing rather than an empty string. Calling a String member such as Length on
        ''' it throws until a value is assigned.
        ''' </summary>
        Public Property [StocktakeFullName] As String = Nothing

        ''' <summary>
        ''' Not derived from ModuleSerialNoTextBox. An empty or filled serial box leaves this flag
        ''' as it was.
        ''' </summary>
        Public Property [HasModuleSerialNo] As Boolean? = Nothing

#End Region

#Region " Property Controls "

        ''' <summary>
        ''' Each input is paired with a _Label property. The constructor gives the label the same
        ''' security group as its input, but only the input gets a DesignPermissionType.
        ''' </summary>
        Public Property [AssetSerialNoTextBox_Label] As Labels.Label
        ''' <summary>
        ''' Every input's Name string set in the constructor equals its property name. Renaming a
        ''' property without updating the string would break any lookup by Name.
        ''' </summary>
        Public Property [AssetSerialNoTextBox] As TextBoxes.NonMaskedTextBox
        Public Property [AssetStatusNameTextBox_Label] As Labels.Label
        Public Property [AssetStatusNameTextBox] As TextBoxes.NonMaskedTextBox
        Public Property [AssetTypeNameTextBox_Label] As Labels.Label
        Public Property [AssetTypeNameTextBox] As TextBoxes.NonMaskedTextBox
        Public Property [BadgeClientIDComboBox_Label] As Labels.Label
        ''' <summary>
        ''' Five inputs are combo boxes: Badge, Label, Manufacturer, Year of Manufacture and Model.
        ''' All five get AllowUpdate, and none is given items or a data source here, so each starts
        ''' with an empty list.
        ''' </summary>
        Public Property [BadgeClientIDComboBox] As ComboBoxes.ComboBox
        Public Property [CompositeOwnerClientNameTextBox_Label] As Labels.Label
        Public Property [CompositeOwnerClientNameTextBox] As TextBoxes.NonMaskedTextBox
        Public Property [ConsignmentClientNameTextBox_Label] As Labels.Label
        Public Property [ConsignmentClientNameTextBox] As TextBoxes.NonMaskedTextBox
        Public Property [DispatchOrderNoTextBox_Label] As Labels.Label
        ''' <summary>
        ''' Typed as Integer like LayerCountTextBox, but formatted with "d0" and given no range. The
        ''' two numeric boxes therefore display and limit values differently.
        ''' </summary>
        Public Property [DispatchOrderNoTextBox] As TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property [LabelClientIDComboBox_Label] As Labels.Label
        Public Property [LabelClientIDComboBox] As ComboBoxes.ComboBox
        Public Property [ManufacturerIDComboBox_Label] As Labels.Label
        Public Property [ManufacturerIDComboBox] As ComboBoxes.ComboBox
        Public Property [ManufacturerSerialNoTextBox_Label] As Labels.Label
        Public Property [ManufacturerSerialNoTextBox] As TextBoxes.NonMaskedTextBox
        Public Property [ManufactureYearComboBox_Label] As Labels.Label
        Public Property [ManufactureYearComboBox] As ComboBoxes.ComboBox
        Public Property [ModelGroupNameTextBox_Label] As Labels.Label
        Public Property [ModelGroupNameTextBox] As TextBoxes.NonMaskedTextBox
        Public Property [ModuleSerialNoTextBox_Label] As Labels.Label
        Public Property [ModuleSerialNoTextBox] As TextBoxes.NonMaskedTextBox
        Public Property [ReturnReasonNameTextBox_Label] As Labels.Label
        Public Property [ReturnReasonNameTextBox] As TextBoxes.NonMaskedTextBox
        Public Property [ServiceContractNameTextBox_Label] As Labels.Label
        Public Property [ServiceContractNameTextBox] As TextBoxes.NonMaskedTextBox
        Public Property [CriticalFailureCategoryNameTextBox_Label] As Labels.Label
        Public Property [CriticalFailureCategoryNameTextBox] As TextBoxes.NonMaskedTextBox
        Public Property [HasStocktakeAssetFileCheckBox_Label] As Labels.Label
        ''' <summary>
        ''' The only checkbox on the screen. It is read-only, so its tick reflects whatever the
        ''' screen sets and cannot be changed by the user.
        ''' </summary>
        Public Property [HasStocktakeAssetFileCheckBox] As CheckBoxes.CheckBox
        Public Property [LayerCountTextBox_Label] As Labels.Label
        ''' <summary>
        ''' Written without the TextBoxes qualifier. It resolves through the Imports of
        ''' RalnoRo.WinForms.Controls.TextBoxes to the same generic type that the constructor
        ''' creates as TextBoxes.MaskedNumericTextBox(Of Integer).
        ''' </summary>
        Public Property [LayerCountTextBox] As MaskedNumericTextBox(Of Integer)
        Public Property [ParentStockLocationFullNameTextBox_Label] As Labels.Label
        ''' <summary>
        ''' Read-only, yet its label caption is identical to the one for the editable
        ''' SuggestedParentStockLocationFullNameTextBox. Only the property names tell the two apart.
        ''' </summary>
        Public Property [ParentStockLocationFullNameTextBox] As TextBoxes.NonMaskedTextBox
        Public Property [ReSortParentStockLocationNameTextBox_Label] As Labels.Label
        ''' <summary>
        ''' One of two re-sort inputs, with ReSortStockLayerStockLocationNameTextBox below. Both are
        ''' editable and both allow at most 75 characters.
        ''' </summary>
        Public Property [ReSortParentStockLocationNameTextBox] As TextBoxes.NonMaskedTextBox
        Public Property [ReSortStockLayerStockLocationNameTextBox_Label] As Labels.Label
        Public Property [ReSortStockLayerStockLocationNameTextBox] As TextBoxes.NonMaskedTextBox
        Public Property [StockLocationFullNameTextBox_Label] As Labels.Label
        Public Property [StockLocationFullNameTextBox] As TextBoxes.NonMaskedTextBox
        Public Property [SuggestedParentStockLocationFullNameTextBox_Label] As Labels.Label
        Public Property [SuggestedParentStockLocationFullNameTextBox] As TextBoxes.NonMaskedTextBox
        Public Property [SuggestedStockLocationNameTextBox_Label] As Labels.Label
        Public Property [SuggestedStockLocationNameTextBox] As TextBoxes.NonMaskedTextBox
        Public Property [WorkflowTypeNameTextBox_Label] As Labels.Label
        Public Property [WorkflowTypeNameTextBox] As TextBoxes.NonMaskedTextBox
        Public Property [AssetModelIDComboBox_Label] As Labels.Label
        Public Property [AssetModelIDComboBox] As ComboBoxes.ComboBox
        Public Property [StockLocationNameTextBox_Label] As Labels.Label
        Public Property [StockLocationNameTextBox] As TextBoxes.NonMaskedTextBox
        Public Property [StocktakeItemStatusNameTextBox_Label] As Labels.Label
        ''' <summary>
        ''' The last input pair. The constructor builds it last too, so any code that walks these
        ''' properties in declaration order meets it at the end.
        ''' </summary>
        Public Property [StocktakeItemStatusNameTextBox] As TextBoxes.NonMaskedTextBox

#End Region

#Region " Methods "

        ''' <summary>
        ''' Builds each control, then sets its permissions on the lines after its With block. A VB
        ''' object initializer can only set members of the new object itself, so
        ''' ControlPermissions.SecurityGroup cannot be set inside the braces.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            ' Assigned before any control is built. The constructor neither checks this argument
            ' for Nothing nor reads it again.
            Me._cfg = configuration

            ' Both GetFont calls pass the same two False flags and differ only in size: 14 here,
            ' 12 for the subtitle.
            Me.HeaderPanelTitleLabel = New Labels.Label() With {
                .[Font] = StyleHelper.GetFont(14, False, False),
                .[ForeColor] = System.Drawing.Color.White,
                .[Caption] = "Add Stocktake Asset"
            }

            ' Created with font and colour only; no caption is set here.
            Me.HeaderPanelSubTitleLabel = New Labels.Label() With {
                .[Font] = StyleHelper.GetFont(12, False, False),
                .[ForeColor] = System.Drawing.Color.Yellow
            }

            ' The ampersand marks the access-key letter: C for Close, S for Save, A for the new
            ' stock cage button, K for Take Photo and V for View. These letters are all different,
            ' and they should stay different when captions change.
            Me.MainCancelButton = New Buttons.Button() With {
                .[Name] = "CancelButton",
                .[Height] = 29,
                .[DefaultTabStop] = False,
                .[Caption] = "&Close"
            }

            ' Save is the only button created with IsDataAction = True. The stock cage and photo
            ' buttons set it to False.
            Me.MainSaveButton = New Buttons.Button() With {
                .[Height] = 29,
                .[DefaultTabStop] = False,
                .[IsDataAction] = True,
                .[Caption] = "&Save"
            }

            ' Every button, label and input in this constructor uses this exact group string. If
            ' it changes in one place only, the screen is split across two groups.
            Me.MainSaveButton.ControlPermissions.SecurityGroup = "Asset ReSort"

            ' The caption contains "Cre&ate", so the access key letter comes from the middle of a
            ' word rather than the first letter of the caption.
            Me.Main_AddStockLocationButton = New Buttons.Button() With {
                .[Caption] = "Cre&ate New Stock Cage",
                .[Height] = 23,
                .[IsDataAction] = False,
                .[Name] = "AddStockLocation"
            }

            Me.Main_AddStockLocationButton.ControlPermissions.SecurityGroup = "Asset ReSort"

            Me.Main_AddPhotoButton = New Buttons.Button() With {
                .[Caption] = "Ta&ke Photo",
                .[Height] = 23,
                .[IsDataAction] = False,
                .[Name] = "AddPhoto"
            }

            Me.Main_AddPhotoButton.ControlPermissions.SecurityGroup = "Asset ReSort"

            Me.Main_ViewPhotoButton = New Buttons.Button() With {
                .[Caption] = "&View",
                .[Height] = 23,
                .[IsDataAction] = False,
                .[Name] = "ViewPhoto"
            }

            Me.Main_ViewPhotoButton.ControlPermissions.SecurityGroup = "Asset ReSort"

            ' This is the only input with IsRequired = True, and its label caption "Serial No: *"
            ' carries the matching asterisk, so change the two together. Serial numbers are capped
            ' at 25 characters.
            Me.AssetSerialNoTextBox = New TextBoxes.NonMaskedTextBox() With {
                .[IsRequired] = True,
                .[MaxLength] = 25,
                .[Name] = "AssetSerialNoTextBox",
                .[Height] = 23
            }

            Me.AssetSerialNoTextBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            ' AllowUpdate marks inputs that staff may edit. Display-only inputs in this
            ' constructor get AllowRead instead.
            Me.AssetSerialNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowUpdate

            ' Labels get only a Caption and a group. No Name or Height is set on any _Label, so
            ' each one uses the label type's defaults for both.
            Me.AssetSerialNoTextBox_Label = New Labels.Label() With {
                .[Caption] = "Serial No: *"
            }

            Me.AssetSerialNoTextBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            ' The display-only pattern that repeats for most inputs below: Name, Height 23,
            ' AllowRead and no MaxLength. Sixteen inputs are AllowRead and twelve are AllowUpdate.
            Me.AssetStatusNameTextBox = New TextBoxes.NonMaskedTextBox() With {
                .[Name] = "AssetStatusNameTextBox",
                .[Height] = 23
            }

            Me.AssetStatusNameTextBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            Me.AssetStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowRead

            Me.AssetStatusNameTextBox_Label = New Labels.Label() With {
                .[Caption] = "Asset Status:"
            }

            Me.AssetStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            Me.AssetTypeNameTextBox = New TextBoxes.NonMaskedTextBox() With {
                .[Name] = "AssetTypeNameTextBox",
                .[Height] = 23
            }

            Me.AssetTypeNameTextBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            Me.AssetTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowRead

            Me.AssetTypeNameTextBox_Label = New Labels.Label() With {
                .[Caption] = "Asset Type:"
            }

            Me.AssetTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            ' Editable, with no Name-to-ID mapping or items set here. Its selected value is not
            ' linked to any ID property of this class by the constructor.
            Me.BadgeClientIDComboBox = New ComboBoxes.ComboBox() With {
                .[Name] = "BadgeClientIDComboBox",
                .[Height] = 23
            }

            Me.BadgeClientIDComboBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            Me.BadgeClientIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.AllowUpdate

            Me.BadgeClientIDComboBox_Label = New Labels.Label() With {
                .[Caption] = "Badge:"
            }

            Me.BadgeClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            Me.CompositeOwnerClientNameTextBox = New TextBoxes.NonMaskedTextBox() With {
                .[Name] = "CompositeOwnerClientNameTextBox",
                .[Height] = 23
            }

            Me.CompositeOwnerClientNameTextBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            Me.CompositeOwnerClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowRead

            Me.CompositeOwnerClientNameTextBox_Label = New Labels.Label() With {
                .[Caption] = "Owner (or Suggested):"
            }

            Me.CompositeOwnerClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            Me.ConsignmentClientNameTextBox = New TextBoxes.NonMaskedTextBox() With {
                .[Name] = "ConsignmentClientNameTextBox",
                .[Height] = 23
            }

            Me.ConsignmentClientNameTextBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            Me.ConsignmentClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowRead

            Me.ConsignmentClientNameTextBox_Label = New Labels.Label() With {
                .[Caption] = "Consignment Client:"
            }

            Me.ConsignmentClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            ' "d0" shows the integer with no group separators, so 104523 appears as "104523".
            ' LayerCountTextBox uses "n0" instead.
            Me.DispatchOrderNoTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer)() With {
                .[Name] = "DispatchOrderNoTextBox",
                .[FormatString] = "d0",
                .[Height] = 23
            }

            Me.DispatchOrderNoTextBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            ' Read-only, and no MinValue or MaxValue is set on this box.
            Me.DispatchOrderNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowRead

            Me.DispatchOrderNoTextBox_Label = New Labels.Label() With {
                .[Caption] = "Dispatch Order No:"
            }

            Me.DispatchOrderNoTextBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            ' The caption "Label:" is the field's title on screen. It is not the control type, and
            ' the input itself is a combo box.
            Me.LabelClientIDComboBox = New ComboBoxes.ComboBox() With {
                .[Name] = "LabelClientIDComboBox",
                .[Height] = 23
            }

            Me.LabelClientIDComboBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            Me.LabelClientIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.AllowUpdate

            Me.LabelClientIDComboBox_Label = New Labels.Label() With {
                .[Caption] = "Label:"
            }

            Me.LabelClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            Me.ManufacturerIDComboBox = New ComboBoxes.ComboBox() With {
                .[Name] = "ManufacturerIDComboBox",
                .[Height] = 23
            }

            Me.ManufacturerIDComboBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            Me.ManufacturerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.AllowUpdate

            Me.ManufacturerIDComboBox_Label = New Labels.Label() With {
                .[Caption] = "Manufacturer:"
            }

            Me.ManufacturerIDComboBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            ' Allows 50 characters, so a GUID in its 36-character hyphenated form fits, as the
            ' label caption offers.
            Me.ManufacturerSerialNoTextBox = New TextBoxes.NonMaskedTextBox() With {
                .[Name] = "ManufacturerSerialNoTextBox",
                .[MaxLength] = 50,
                .[Height] = 23
            }

            Me.ManufacturerSerialNoTextBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            Me.ManufacturerSerialNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowUpdate

            Me.ManufacturerSerialNoTextBox_Label = New Labels.Label() With {
                .[Caption] = "Manufacturer Serial / GUID:"
            }

            Me.ManufacturerSerialNoTextBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            ' A combo box for the year with no list of years supplied here. Until the screen fills
            ' it, no year can be chosen.
            Me.ManufactureYearComboBox = New ComboBoxes.ComboBox() With {
                .[Name] = "ManufactureYearComboBox",
                .[Height] = 23
            }

            Me.ManufactureYearComboBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            Me.ManufactureYearComboBox.ControlPermissions.DesignPermissionType = PermissionType.AllowUpdate

            Me.ManufactureYearComboBox_Label = New Labels.Label() With {
                .[Caption] = "Year of Manufacture:"
            }

            Me.ManufactureYearComboBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            ' Read-only, although AssetModelIDComboBox, which sits with it in meaning, is
            ' editable. The group name is displayed, not chosen.
            Me.ModelGroupNameTextBox = New TextBoxes.NonMaskedTextBox() With {
                .[Name] = "ModelGroupNameTextBox",
                .[Height] = 23
            }

            Me.ModelGroupNameTextBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            Me.ModelGroupNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowRead

            Me.ModelGroupNameTextBox_Label = New Labels.Label() With {
                .[Caption] = "Model Group:"
            }

            Me.ModelGroupNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            ' Capped at 20 characters, which is shorter than the 25 allowed for the asset serial.
            Me.ModuleSerialNoTextBox = New TextBoxes.NonMaskedTextBox() With {
                .[Name] = "ModuleSerialNoTextBox",
                .[MaxLength] = 20,
                .[Height] = 23
            }

            Me.ModuleSerialNoTextBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            Me.ModuleSerialNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowUpdate

            Me.ModuleSerialNoTextBox_Label = New Labels.Label() With {
                .[Caption] = "Module Serial No:"
            }

            Me.ModuleSerialNoTextBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            ' Read-only with no MaxLength. The box only displays what the screen assigns to it.
            Me.ReturnReasonNameTextBox = New TextBoxes.NonMaskedTextBox() With {
                .[Name] = "ReturnReasonNameTextBox",
                .[Height] = 23
            }

            Me.ReturnReasonNameTextBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            Me.ReturnReasonNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowRead

            Me.ReturnReasonNameTextBox_Label = New Labels.Label() With {
                .[Caption] = "Return Reason:"
            }

            Me.ReturnReasonNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            Me.ServiceContractNameTextBox = New TextBoxes.NonMaskedTextBox() With {
                .[Name] = "ServiceContractNameTextBox",
                .[Height] = 23
            }

            Me.ServiceContractNameTextBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            Me.ServiceContractNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowRead

            Me.ServiceContractNameTextBox_Label = New Labels.Label() With {
                .[Caption] = "Service Contract:"
            }

            Me.ServiceContractNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            Me.CriticalFailureCategoryNameTextBox = New TextBoxes.NonMaskedTextBox() With {
                .[Name] = "CriticalFailureCategoryNameTextBox",
                .[Height] = 23
            }

            Me.CriticalFailureCategoryNameTextBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            Me.CriticalFailureCategoryNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowRead

            Me.CriticalFailureCategoryNameTextBox_Label = New Labels.Label() With {
                .[Caption] = "Critical Failure Category:"
            }

            Me.CriticalFailureCategoryNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            ' Also 23 high like the text boxes. No caption is set on the checkbox itself, so its
            ' visible text comes from the separate label below.
            Me.HasStocktakeAssetFileCheckBox = New CheckBoxes.CheckBox() With {
                .[Name] = "HasStocktakeAssetFileCheckBox",
                .[Height] = 23
            }

            Me.HasStocktakeAssetFileCheckBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            ' Read-only, so the tick cannot be changed from this checkbox.
            Me.HasStocktakeAssetFileCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AllowRead

            Me.HasStocktakeAssetFileCheckBox_Label = New Labels.Label() With {
                .[Caption] = "Asset Audit Photo?:"
            }

            Me.HasStocktakeAssetFileCheckBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            ' The accepted range runs from 0 to 2,000,000,000. The upper bound is below Integer's
            ' maximum of 2,147,483,647, so it fits the Of Integer type. "n0" shows group
            ' separators for the current culture; for example, 1500 appears as "1,500" under
            ' en-US.
            Me.LayerCountTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer)() With {
                .[Name] = "LayerCountTextBox",
                .[MinValue] = 0,
                .[MaxValue] = 2000000000,
                .[MaxLength] = 9,
                .[FormatString] = "n0",
                .[Height] = 23
            }

            Me.LayerCountTextBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            Me.LayerCountTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowUpdate

            Me.LayerCountTextBox_Label = New Labels.Label() With {
                .[Caption] = "No of Layers:"
            }

            Me.LayerCountTextBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            ' AllowRead here, while the suggested parent location input built further down is
            ' AllowUpdate, although both labels read the same.
            Me.ParentStockLocationFullNameTextBox = New TextBoxes.NonMaskedTextBox() With {
                .[Name] = "ParentStockLocationFullNameTextBox",
                .[Height] = 23
            }

            Me.ParentStockLocationFullNameTextBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            Me.ParentStockLocationFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowRead

            Me.ParentStockLocationFullNameTextBox_Label = New Labels.Label() With {
                .[Caption] = "Stock Location/Handling Unit:"
            }

            Me.ParentStockLocationFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            ' The cage reference to re-sort into is editable and capped at 75 characters, the same
            ' cap as the layer box below.
            Me.ReSortParentStockLocationNameTextBox = New TextBoxes.NonMaskedTextBox() With {
                .[Name] = "ReSortParentStockLocationNameTextBox",
                .[MaxLength] = 75,
                .[Height] = 23
            }

            Me.ReSortParentStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            Me.ReSortParentStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowUpdate

            Me.ReSortParentStockLocationNameTextBox_Label = New Labels.Label() With {
                .[Caption] = "Re-Sort to Stock Cage Ref:"
            }

            Me.ReSortParentStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            ' Shares the 75-character cap of ReSortParentStockLocationNameTextBox. Both are
            ' AllowUpdate, so a re-sort cage and layer can each be typed in.
            Me.ReSortStockLayerStockLocationNameTextBox = New TextBoxes.NonMaskedTextBox() With {
                .[Name] = "ReSortStockLayerStockLocationNameTextBox",
                .[MaxLength] = 75,
                .[Height] = 23
            }

            Me.ReSortStockLayerStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            Me.ReSortStockLayerStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowUpdate

            Me.ReSortStockLayerStockLocationNameTextBox_Label = New Labels.Label() With {
                .[Caption] = "Layer:"
            }

            Me.ReSortStockLayerStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            Me.StockLocationFullNameTextBox = New TextBoxes.NonMaskedTextBox() With {
                .[Name] = "StockLocationFullNameTextBox",
                .[Height] = 23
            }

            Me.StockLocationFullNameTextBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            Me.StockLocationFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowRead

            ' The caption covers both cage reference and layer, so the full name shown here
            ' combines the two.
            Me.StockLocationFullNameTextBox_Label = New Labels.Label() With {
                .[Caption] = "Expected Stock Cage Ref & Layer:"
            }

            Me.StockLocationFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            ' Among the location inputs, only this suggested parent box and the two re-sort boxes
            ' are AllowUpdate. The other location names (parent, stock location, suggested stock
            ' location and stocktake cage) are display-only.
            Me.SuggestedParentStockLocationFullNameTextBox = New TextBoxes.NonMaskedTextBox() With {
                .[Name] = "SuggestedParentStockLocationFullNameTextBox",
                .[Height] = 23
            }

            Me.SuggestedParentStockLocationFullNameTextBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            Me.SuggestedParentStockLocationFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowUpdate

            ' Same caption as ParentStockLocationFullNameTextBox_Label. Any code that finds a
            ' label by its caption text will match both.
            Me.SuggestedParentStockLocationFullNameTextBox_Label = New Labels.Label() With {
                .[Caption] = "Stock Location/Handling Unit:"
            }

            Me.SuggestedParentStockLocationFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            ' AllowRead with no MaxLength. The suggested cage reference is shown but not typed.
            Me.SuggestedStockLocationNameTextBox = New TextBoxes.NonMaskedTextBox() With {
                .[Name] = "SuggestedStockLocationNameTextBox",
                .[Height] = 23
            }

            Me.SuggestedStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            Me.SuggestedStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowRead

            ' Read-only, while the suggested parent location box above it is editable.
            Me.SuggestedStockLocationNameTextBox_Label = New Labels.Label() With {
                .[Caption] = "Suggested Re-Sort Stock Cage Ref:"
            }

            Me.SuggestedStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            ' Read-only. The workflow name is displayed, and WorkflowTypeTrafficlightID is a
            ' separate property that this box does not show.
            Me.WorkflowTypeNameTextBox = New TextBoxes.NonMaskedTextBox() With {
                .[Name] = "WorkflowTypeNameTextBox",
                .[Height] = 23
            }

            Me.WorkflowTypeNameTextBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            Me.WorkflowTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowRead

            Me.WorkflowTypeNameTextBox_Label = New Labels.Label() With {
                .[Caption] = "Workflow:"
            }

            Me.WorkflowTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            ' Editable and captioned "Model:", with no items set. It is one of the five combo
            ' boxes that all start empty.
            Me.AssetModelIDComboBox = New ComboBoxes.ComboBox() With {
                .[Name] = "AssetModelIDComboBox",
                .[Height] = 23
            }

            Me.AssetModelIDComboBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            Me.AssetModelIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.AllowUpdate

            Me.AssetModelIDComboBox_Label = New Labels.Label() With {
                .[Caption] = "Model:"
            }

            Me.AssetModelIDComboBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            ' Display-only. Its caption "Stocktake Stock Cage Ref:" separates it from
            ' StockLocationFullNameTextBox, which shows the expected cage and layer.
            Me.StockLocationNameTextBox = New TextBoxes.NonMaskedTextBox() With {
                .[Name] = "StockLocationNameTextBox",
                .[Height] = 23
            }

            Me.StockLocationNameTextBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            Me.StockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowRead

            Me.StockLocationNameTextBox_Label = New Labels.Label() With {
                .[Caption] = "Stocktake Stock Cage Ref:"
            }

            Me.StockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"

            ' Read-only, and the last input built. Its caption is the short "Status:", while the
            ' asset's own status goes to AssetStatusNameTextBox under "Asset Status:".
            Me.StocktakeItemStatusNameTextBox = New TextBoxes.NonMaskedTextBox() With {
                .[Name] = "StocktakeItemStatusNameTextBox",
                .[Height] = 23
            }

            Me.StocktakeItemStatusNameTextBox.ControlPermissions.SecurityGroup = "Asset ReSort"
            Me.StocktakeItemStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowRead

            Me.StocktakeItemStatusNameTextBox_Label = New Labels.Label() With {
                .[Caption] = "Status:"
            }

            ' After this line the constructor ends. All twenty-eight inputs, their labels and the
            ' four buttons other than Close have a SecurityGroup, while the three header labels
            ' and Close do not.
            Me.StocktakeItemStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset ReSort"


        End Sub

#End Region

    End Class



End Namespace
