' Builds and holds every control and form-level value for a check-in photo editor. The constructor
' creates the header labels, the action buttons, and each input or display control with its
' caption label. It tags each one, apart from the two header labels and the Close button, with the
' "Check In" security group. Input controls also get a design permission of ReadWrite or ReadOnly.
' Other code reaches the controls through the public properties, so these must be built before
' anything lays them out or binds them. The nullable form-level properties carry record IDs and
' status values between steps; all start as Nothing except AppScreenID.
Imports RalnoRo
Imports RalnoRo.WinForms.Controls


Namespace SalesOrderLine_CheckInPhoto.Editor


    ''' <summary>
    ''' Exposed through the IFields interface. Each screen control is an auto-property, so other
    ''' code can read it or swap it after construction. The constructor only supplies the starting
    ''' instances and their settings.
    ''' </summary>
    Public Class Fields
        Implements WinForms.Interfaces.IFields

#Region " Configuration and Initialisation "

        ''' <summary>
        ''' Assigned once in the constructor and ReadOnly, so an instance keeps the same
        ''' configuration for its whole lifetime.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Creates the controls here rather than in the property declarations, so each new Fields
        ''' is fully populated before it is returned. The configuration argument is stored as given,
        ''' with no check for Nothing.
        ''' </summary>
        Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            'Form title/header controls
            HeaderPanelTitleLabel = New Labels.Label With
            {
                .Font = WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Check In Photo"
            }
            ' The subtitle has no caption here, so it shows nothing until text is assigned. It is
            ' set at 12pt yellow to sit beneath the 14pt white title.
            HeaderPanelSubTitleLabel = New Labels.Label With
            {
                .Font = WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }


            ' The Name is "CancelButton" though the caption reads Close, so anything that looks
            ' this button up by name must use CancelButton. The ampersand makes C its access key.
            MainCancelButton = New Buttons.Button With
            {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' Among the buttons built here, only this one has IsDataAction set to True. It has no
            ' Name, unlike the other buttons.
            MainSaveButton = New Buttons.Button With
            {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            ' The Close button and the two header labels get no security group. The Save button,
            ' and every control created after it, gets "Check In", so its rules can govern saving
            ' but not closing.
            MainSaveButton.ControlPermissions.SecurityGroup = "Check In"

            ' The four photo and stock cage buttons are 23 high, matching the text boxes, not the
            ' 29 of Save and Close. Their access keys are P, L, V and A. Together with C for Close
            ' and S for Save, no two buttons share a key, which is why Clear uses L rather than C.
            Main_AddPhotoButton = New Buttons.Button With {.Caption = "Take &Photo", .Name = "AddPhoto", .Height = 23, .IsDataAction = False}
            Main_AddPhotoButton.ControlPermissions.SecurityGroup = "Check In"

            Main_ClearPhotoButton = New Buttons.Button With {.Caption = "C&lear", .Name = "ClearPhoto", .Height = 23, .IsDataAction = False}
            Main_ClearPhotoButton.ControlPermissions.SecurityGroup = "Check In"

            Main_ViewPhotoButton = New Buttons.Button With {.Caption = "&View", .Name = "ViewPhoto", .Height = 23, .IsDataAction = False}
            Main_ViewPhotoButton.ControlPermissions.SecurityGroup = "Check In"

            ' The name AddStockCage lets code find the button independently of the caption text,
            ' which contains an ampersand.
            Main_AddStockCageButton = New Buttons.Button With {.Caption = "Cre&ate New Stock Cage", .Name = "AddStockCage", .Height = 23, .IsDataAction = False}
            Main_AddStockCageButton.ControlPermissions.SecurityGroup = "Check In"

            ' IsRequired is True only for this box and the two stock location name boxes below.
            ' Each of the three has a label ending in " *". If a box's IsRequired changes, change
            ' its label's asterisk to match.
            AssetSerialNoTextBox = New TextBoxes.NonMaskedTextBox With
            {
                .Name = "AssetSerialNoTextBox",
                .IsRequired = True,
                .MaxLength = 25,
                .Height = 23
            }
            AssetSerialNoTextBox.ControlPermissions.SecurityGroup = "Check In"
            ' ReadWrite marks a field the user edits. Only five boxes get it: serial number, stock
            ' cage, layer, layer count and suggested parent location. Every other input control
            ' here is ReadOnly.
            AssetSerialNoTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadWrite

            ' Labels carry the same security group as their control, so whatever applies the
            ' group's rules can treat each label with its field.
            AssetSerialNoTextBox_Label = New Labels.Label() With {.Caption = "Serial No: *"}
            AssetSerialNoTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            ' Display-only, with no MaxLength or IsRequired. The user sees the value but cannot
            ' change it.
            ReturnReasonNameTextBox = New TextBoxes.NonMaskedTextBox With
            {
                .Name = "ReturnReasonNameTextBox",
                .Height = 23
            }
            ReturnReasonNameTextBox.ControlPermissions.SecurityGroup = "Check In"
            ReturnReasonNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly

            ReturnReasonNameTextBox_Label = New Labels.Label() With {.Caption = "Return Reason:"}
            ReturnReasonNameTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            ' Allows up to 75 characters, three times the serial number's 25. The same limit is
            ' used for the layer name below.
            StockCageStockLocationNameTextBox = New TextBoxes.NonMaskedTextBox With
            {
                .Name = "StockCageStockLocationNameTextBox",
                .IsRequired = True,
                .MaxLength = 75,
                .Height = 23
            }
            StockCageStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Check In"
            StockCageStockLocationNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadWrite

            StockCageStockLocationNameTextBox_Label = New Labels.Label() With {.Caption = "Stock Cage Ref: *"}
            StockCageStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            ' Shares the cage box's 75-character limit and required flag, so both location names
            ' follow the same validation rules.
            StockLayerStockLocationNameTextBox = New TextBoxes.NonMaskedTextBox With
            {
                .Name = "StockLayerStockLocationNameTextBox",
                .IsRequired = True,
                .MaxLength = 75,
                .Height = 23
            }
            StockLayerStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Check In"
            StockLayerStockLocationNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadWrite

            StockLayerStockLocationNameTextBox_Label = New Labels.Label() With {.Caption = "Layer: *"}
            StockLayerStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            ' The design permission for this check box is ReadOnly, so the user cannot tick it
            ' directly. Its state reflects whether a check-in photo is present.
            HasCheckInPhotoCheckBox = New CheckBoxes.CheckBox() With
            {
                .Name = "HasCheckInPhotoCheckBox",
                .Height = 23
            }
            ' The check box gets the same "Check In" group as the photo buttons.
            HasCheckInPhotoCheckBox.ControlPermissions.SecurityGroup = "Check In"
            HasCheckInPhotoCheckBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly

            HasCheckInPhotoCheckBox_Label = New Labels.Label() With {.Caption = "Check In Photo:"}
            HasCheckInPhotoCheckBox_Label.ControlPermissions.SecurityGroup = "Check In"

            ' Typed as Integer. MaxValue of 2,000,000,000 stays below Integer.MaxValue
            ' (2,147,483,647), so the bound fits the type, and MinValue 0 rules out negatives. The
            ' "n0" format shows whole numbers with group separators, for example 1234 as 1,234
            ' under an English culture.
            LayerCountTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With
            {
                .Name = "LayerCountTextBox",
                .MinValue = 0,
                .MaxValue = 2000000000,
                .MaxLength = 9,
                .FormatString = "n0",
                .Height = 23
            }
            LayerCountTextBox.ControlPermissions.SecurityGroup = "Check In"
            ' This is the only numeric field the user can edit.
            LayerCountTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadWrite

            LayerCountTextBox_Label = New Labels.Label() With {.Caption = "No of Layers:"}
            LayerCountTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            ' Editable but not required, unlike the other suggested field below, which is
            ' ReadOnly. The user may replace the suggested location but can leave it blank.
            SuggestedParentStockLocationFullNameTextBox = New TextBoxes.NonMaskedTextBox With
            {
                .Name = "SuggestedParentStockLocationFullNameTextBox",
                .Height = 23
            }
            SuggestedParentStockLocationFullNameTextBox.ControlPermissions.SecurityGroup = "Check In"
            SuggestedParentStockLocationFullNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadWrite

            ' The caption covers both a stock location and a handling unit, so the box accepts
            ' either kind of name.
            SuggestedParentStockLocationFullNameTextBox_Label = New Labels.Label() With {.Caption = "Stock Location/Handling Unit:"}
            SuggestedParentStockLocationFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            ' ReadOnly, so the suggested cage reference is shown for guidance only. The user
            ' enters the actual cage in the required Stock Cage Ref box.
            SuggestedStockCageStockLocationNameTextBox = New TextBoxes.NonMaskedTextBox With
            {
                .Name = "SuggestedStockCageStockLocationNameTextBox",
                .Height = 23
            }
            SuggestedStockCageStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Check In"
            SuggestedStockCageStockLocationNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly

            SuggestedStockCageStockLocationNameTextBox_Label = New Labels.Label() With {.Caption = "Suggested Stock Cage Ref:"}
            SuggestedStockCageStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            ' This and each box after it follow one pattern: Name equal to the property name,
            ' height 23, "Check In" group and ReadOnly design permission. They display details of
            ' the asset and its context and take no user input.
            CriticalFailureCategoryNameTextBox = New TextBoxes.NonMaskedTextBox With
            {
                .Name = "CriticalFailureCategoryNameTextBox",
                .Height = 23
            }
            CriticalFailureCategoryNameTextBox.ControlPermissions.SecurityGroup = "Check In"
            CriticalFailureCategoryNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly

            CriticalFailureCategoryNameTextBox_Label = New Labels.Label() With {.Caption = "Critical Failure Category:"}
            CriticalFailureCategoryNameTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            AssetModelNameTextBox = New TextBoxes.NonMaskedTextBox With
            {
                .Name = "AssetModelNameTextBox",
                .Height = 23
            }
            AssetModelNameTextBox.ControlPermissions.SecurityGroup = "Check In"
            AssetModelNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly

            AssetModelNameTextBox_Label = New Labels.Label() With {.Caption = "Model:"}
            AssetModelNameTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            AssetTypeNameTextBox = New TextBoxes.NonMaskedTextBox With
            {
                .Name = "AssetTypeNameTextBox",
                .Height = 23
            }
            AssetTypeNameTextBox.ControlPermissions.SecurityGroup = "Check In"
            AssetTypeNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly

            AssetTypeNameTextBox_Label = New Labels.Label() With {.Caption = "Asset Type:"}
            AssetTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            ConsignmentClientNameTextBox = New TextBoxes.NonMaskedTextBox With
            {
                .Name = "ConsignmentClientNameTextBox",
                .Height = 23
            }
            ConsignmentClientNameTextBox.ControlPermissions.SecurityGroup = "Check In"
            ConsignmentClientNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly

            ConsignmentClientNameTextBox_Label = New Labels.Label() With {.Caption = "Consignment Client:"}
            ConsignmentClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            ' Follows the same ReadOnly display pattern as the boxes around it.
            ModelGroupNameTextBox = New TextBoxes.NonMaskedTextBox With
            {
                .Name = "ModelGroupNameTextBox",
                .Height = 23
            }
            ModelGroupNameTextBox.ControlPermissions.SecurityGroup = "Check In"
            ModelGroupNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly

            ModelGroupNameTextBox_Label = New Labels.Label() With {.Caption = "Model Group:"}
            ModelGroupNameTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            OwnerClientNameTextBox = New TextBoxes.NonMaskedTextBox With
            {
                .Name = "OwnerClientNameTextBox",
                .Height = 23
            }
            OwnerClientNameTextBox.ControlPermissions.SecurityGroup = "Check In"
            OwnerClientNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly

            ' The caption says the box may hold either the actual owner or a suggested one. Code
            ' filling it decides which to show.
            OwnerClientNameTextBox_Label = New Labels.Label() With {.Caption = "Owner (or Suggested):"}
            OwnerClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            ServiceContractFullRefTextBox = New TextBoxes.NonMaskedTextBox With
            {
                .Name = "ServiceContractFullRefTextBox",
                .Height = 23
            }
            ServiceContractFullRefTextBox.ControlPermissions.SecurityGroup = "Check In"
            ServiceContractFullRefTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly

            ServiceContractFullRefTextBox_Label = New Labels.Label() With {.Caption = "Service Contract:"}
            ServiceContractFullRefTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            ' Display-only workflow name, paired with WorkflowTypeTrafficLightID in the form-level
            ' values.
            WorkflowTypeNameTextBox = New TextBoxes.NonMaskedTextBox With
            {
                .Name = "WorkflowTypeNameTextBox",
                .Height = 23
            }
            WorkflowTypeNameTextBox.ControlPermissions.SecurityGroup = "Check In"
            WorkflowTypeNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly

            WorkflowTypeNameTextBox_Label = New Labels.Label() With {.Caption = "Workflow:"}
            WorkflowTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

            ' Last of the ReadOnly display boxes. It pairs with AssetStatusID and
            ' AssetStatusTrafficLightID.
            AssetStatusNameTextBox = New TextBoxes.NonMaskedTextBox With
            {
                .Name = "AssetStatusNameTextBox",
                .Height = 23
            }
            AssetStatusNameTextBox.ControlPermissions.SecurityGroup = "Check In"
            AssetStatusNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly

            AssetStatusNameTextBox_Label = New Labels.Label() With {.Caption = "Asset Status:"}
            AssetStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Check In"

        End Sub

#End Region



#Region "Form level variables"

        ''' <summary>
        ''' The only form-level value with a non-Nothing default. Everything below starts as Nothing
        ''' until assigned.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5044
        ''' <summary>
        ''' Nullable so that Nothing can mean "not yet known", distinct from any real ID, including
        ''' 0.
        ''' </summary>
        Public Property AssetID As Integer? = Nothing
        Public Property FileRefID As Integer? = Nothing
        ''' <summary>
        ''' A nullable Boolean has three states: Nothing, True and False. Test HasValue before
        ''' reading Value, or a Nothing here will throw.
        ''' </summary>
        Public Property StockCageStockLocationName_IsInternal As Boolean? = Nothing
        Public Property SuggestedStockCageStockLocationID As Integer? = Nothing
        Public Property ConsignmentClientID As Integer? = Nothing
        ''' <summary>
        ''' Also tri-state. Nothing means the value has not been determined, which differs from
        ''' False.
        ''' </summary>
        Public Property IsGasRegulator As Boolean? = Nothing
        Public Property LocationID As Integer? = Nothing
        Public Property SalesOrderID As Integer? = Nothing
        Public Property SalesOrderLineID As Integer? = Nothing
        ''' <summary>
        ''' The non-photo status is held as an ID, a name and a traffic-light ID. The three are
        ''' separate properties, so they must be set together to stay consistent.
        ''' </summary>
        Public Property AssetNonPhotoStatusID As Integer? = Nothing
        Public Property AssetStatusID As Integer? = Nothing
        Public Property WorkflowTypeTrafficLightID As Integer? = Nothing
        Public Property AssetNonPhotoStatusName As String = Nothing
        Public Property AssetNonPhotoStatusTrafficLightID As Integer? = Nothing
        Public Property AssetStatusTrafficLightID As Integer? = Nothing
        ''' <summary>
        ''' Holds a status name separately from AssetStatusID, so an earlier status can be kept
        ''' while the current one changes.
        ''' </summary>
        Public Property PrevAssetStatusName As String = Nothing

#End Region

#Region "Base Editor Screen Elements"

        ''' <summary>
        ''' The title and subtitle labels are created in the constructor.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Labels.Label
        Public Property HeaderPanelSubTitleLabel As Labels.Label
        ''' <summary>
        ''' The constructor does not create this label, so it stays Nothing until something assigns
        ''' it. Code that uses it must allow for that.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Labels.Label

        ''' <summary>
        ''' All six buttons are created in the constructor, so none starts as Nothing.
        ''' </summary>
        Public Property MainSaveButton As Buttons.Button
        Public Property MainCancelButton As Buttons.Button
        Public Property Main_AddPhotoButton As Buttons.Button
        Public Property Main_ClearPhotoButton As Buttons.Button
        Public Property Main_ViewPhotoButton As Buttons.Button
        Public Property Main_AddStockCageButton As Buttons.Button

#End Region

#Region " Main Screen "

        ''' <summary>
        ''' Each control is paired with a property of the same name plus "_Label", holding its
        ''' caption label. Code that lays out fields can rely on this naming to match a box with its
        ''' caption.
        ''' </summary>
        Public Property AssetSerialNoTextBox_Label As Labels.Label
        Public Property AssetSerialNoTextBox As TextBoxes.NonMaskedTextBox
        Public Property ReturnReasonNameTextBox_Label As Labels.Label
        Public Property ReturnReasonNameTextBox As TextBoxes.NonMaskedTextBox
        Public Property StockCageStockLocationNameTextBox_Label As Labels.Label
        Public Property StockCageStockLocationNameTextBox As TextBoxes.NonMaskedTextBox
        Public Property StockLayerStockLocationNameTextBox_Label As Labels.Label
        Public Property StockLayerStockLocationNameTextBox As TextBoxes.NonMaskedTextBox
        Public Property HasCheckInPhotoCheckBox_Label As Labels.Label
        ''' <summary>
        ''' Declared as a check box rather than a text box, so its value is a checked state, not
        ''' text.
        ''' </summary>
        Public Property HasCheckInPhotoCheckBox As CheckBoxes.CheckBox
        Public Property LayerCountTextBox_Label As Labels.Label
        ''' <summary>
        ''' The generic type must stay Integer to match the constructor's MaskedNumericTextBox(Of
        ''' Integer), or the assignment will not compile.
        ''' </summary>
        Public Property LayerCountTextBox As TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property SuggestedParentStockLocationFullNameTextBox_Label As Labels.Label
        Public Property SuggestedParentStockLocationFullNameTextBox As TextBoxes.NonMaskedTextBox
        Public Property SuggestedStockCageStockLocationNameTextBox_Label As Labels.Label
        Public Property SuggestedStockCageStockLocationNameTextBox As TextBoxes.NonMaskedTextBox
        Public Property CriticalFailureCategoryNameTextBox_Label As Labels.Label
        Public Property CriticalFailureCategoryNameTextBox As TextBoxes.NonMaskedTextBox
        Public Property AssetModelNameTextBox_Label As Labels.Label
        Public Property AssetModelNameTextBox As TextBoxes.NonMaskedTextBox
        Public Property AssetTypeNameTextBox_Label As Labels.Label
        Public Property AssetTypeNameTextBox As TextBoxes.NonMaskedTextBox
        Public Property ConsignmentClientNameTextBox_Label As Labels.Label
        Public Property ConsignmentClientNameTextBox As TextBoxes.NonMaskedTextBox
        Public Property ModelGroupNameTextBox_Label As Labels.Label
        Public Property ModelGroupNameTextBox As TextBoxes.NonMaskedTextBox
        Public Property OwnerClientNameTextBox_Label As Labels.Label
        Public Property OwnerClientNameTextBox As TextBoxes.NonMaskedTextBox
        Public Property ServiceContractFullRefTextBox_Label As Labels.Label
        Public Property ServiceContractFullRefTextBox As TextBoxes.NonMaskedTextBox
        Public Property WorkflowTypeNameTextBox_Label As Labels.Label
        Public Property WorkflowTypeNameTextBox As TextBoxes.NonMaskedTextBox
        Public Property AssetStatusNameTextBox_Label As Labels.Label
        Public Property AssetStatusNameTextBox As TextBoxes.NonMaskedTextBox

#End Region


    End Class

End Namespace
