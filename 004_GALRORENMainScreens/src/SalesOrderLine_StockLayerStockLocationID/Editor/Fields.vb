' Creates and holds every control for a screen whose title reads "Move Asset to Stock Cage", along
' with a set of nullable values that the screen logic fills in elsewhere. All work happens in the
' constructor, which builds the header labels, three buttons and each text box with its caption
' label. Every control except the Cancel button and the header labels is put in the "Assets"
' security group. Each text box also gets a design permission type of either Visible or Enabled.
' No other member has logic, so the constructor must run before any control property is read, or
' that property will be Nothing.
Imports System.ComponentModel
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Extensions
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common

Namespace SalesOrderLine_StockLayerStockLocationID.Editor
    ''' <summary>
    ''' Implements IFields as a plain holder. Every property has a public setter, so code outside
    ''' this class can replace any control built in the constructor or assign any value.
    ''' </summary>
    Public Class Fields
        Implements IFields

#Region "IField Properties"
        ''' <summary>
        ''' Only the title and subtitle labels are created in the constructor.
        ''' HeaderPanelUserInfoLabel stays Nothing unless something outside this class assigns it.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label
        ''' <summary>
        ''' The property initializer runs before the constructor body, so AppScreenID already holds
        ''' this fixed value when the controls are built. Because it is nullable, it can later be
        ''' cleared to Nothing.
        ''' </summary>
        Public Property AppScreenID As Int32? = 5485
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        ''' <summary>
        ''' Unlike Save, this button is created with IsDataAction False. It is also shorter than the
        ''' two main buttons, 23 against 29.
        ''' </summary>
        Public Property Main_AddStockCageButton As Button
#End Region

#Region "Properties"
        ''' <summary>
        ''' None of these nullable values are assigned in this class, so each one reads as Nothing
        ''' until the screen logic sets it. SuggestedStockCageStockLocationID sits beside the
        ''' suggested stock cage text box built further down.
        ''' </summary>
        Public Property ReverseRepairParentAssetInstanceID As Integer?
        Public Property SalesOrderLineID As Integer?
        Public Property IsAssetServiceItem As Boolean?
        Public Property IsCloseOnSave As Boolean?
        Public Property ScreenDispatchOrderID As Integer?
        Public Property StockCageStockLocationName_IsInternal As Boolean?
        Public Property SuggestedStockCageStockLocationID As Integer?
#End Region

#Region "Non-data Binding properties"
        ''' <summary>
        ''' All of these start as Nothing. The explicit Nothing on DeliveryPalletStockLocationName
        ''' is the same as the default for a String property. Nothing in this class reads or writes
        ''' them after construction.
        ''' </summary>
        Public Property AssetID As Integer?
        Public Property AssetInstanceID As Integer?
        Public Property DeliveryPalletStockLocationID As Integer?
        Public Property DeliveryPalletStockLocationName As String = Nothing
        Public Property DispatchOrderID As Integer?
        Public Property HasCheckInPhoto As Boolean?
        Public Property HasDispatchOrderID As Boolean?
        Public Property IsConveyor As Boolean?
        Public Property IsDispatchLayer As Boolean?
        Public Property IsGasRegulator As Boolean?
        Public Property IsReverseRepairChildAssetReq As Boolean?
        Public Property LocationID As Integer?
        Public Property NoOfCaps As Integer?
        Public Property TrafficLightID As Integer?
        Public Property WorkflowTypeTrafficLightID As Integer?
#End Region

#Region "IEditable Field Properties"
        ''' <summary>
        ''' Each text box here is paired with a property of the same name plus "_Label". The
        ''' constructor creates each pair together and gives both halves the "Assets" security
        ''' group.
        ''' </summary>
        Public Property AssetSerialNoTextBox_Label As Label
        Public Property AssetSerialNoTextBox As NonMaskedTextBox
        Public Property LayerCountTextBox_Label As Label
        Public Property LayerCountTextBox As MaskedNumericTextBox(Of Integer)
        Public Property StockCageStockLocationNameTextBox_Label As Label
        Public Property StockCageStockLocationNameTextBox As NonMaskedTextBox
        Public Property StockLayerStockLocationNameTextBox_Label As Label
        Public Property StockLayerStockLocationNameTextBox As NonMaskedTextBox
        Public Property SuggestedParentStockLocationFullNameTextBox_Label As Label
        Public Property SuggestedParentStockLocationFullNameTextBox As NonMaskedTextBox
        Public Property SuggestedStockCageStockLocationNameTextBox_Label As Label
        Public Property SuggestedStockCageStockLocationNameTextBox As NonMaskedTextBox
        Public Property AssetModelNameTextBox_Label As Label
        Public Property AssetModelNameTextBox As NonMaskedTextBox
        Public Property AssetStatusNameTextBox_Label As Label
        Public Property AssetStatusNameTextBox As NonMaskedTextBox
        Public Property AssetTypeNameTextBox_Label As Label
        Public Property AssetTypeNameTextBox As NonMaskedTextBox
        Public Property CompositeOwnerClientNameTextBox_Label As Label
        Public Property CompositeOwnerClientNameTextBox As NonMaskedTextBox
        Public Property ConsignmentClientNameTextBox_Label As Label
        Public Property ConsignmentClientNameTextBox As NonMaskedTextBox
        Public Property CriticalFailureCategoryNameTextBox_Label As Label
        Public Property CriticalFailureCategoryNameTextBox As NonMaskedTextBox
        Public Property ModelGroupNameTextBox_Label As Label
        Public Property ModelGroupNameTextBox As NonMaskedTextBox
        Public Property ParentStockLocationFullNameTextBox_Label As Label
        Public Property ParentStockLocationFullNameTextBox As NonMaskedTextBox
        Public Property ReturnReasonNameTextBox_Label As Label
        Public Property ReturnReasonNameTextBox As NonMaskedTextBox
        Public Property ServiceContractFullNameTextBox_Label As Label
        Public Property ServiceContractFullNameTextBox As NonMaskedTextBox
        Public Property StockLocationFullNameTextBox_Label As Label
        Public Property StockLocationFullNameTextBox As NonMaskedTextBox
        Public Property WorkFlowTypeNameTextBox_Label As Label
        Public Property WorkFlowTypeNameTextBox As NonMaskedTextBox
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Set once in the constructor and ReadOnly afterwards. Nothing else in this class reads
        ''' it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Stores the configuration exactly as passed, Nothing included, and then builds the
        ''' controls. Since controls are only created here, a Fields instance is fully populated
        ''' once this returns.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' Create a new HeaderPanelTitleLabel instance.
            HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Move Asset to Stock Cage"}

            ' Create a new HeaderPanelSubTitleLabel instance.
            HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

            ' Create a new MainCancelButton instance.
            MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

            ' Create a new MainSaveButton instance.
            MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "Assets"

            ' This button gets a security group but no DesignPermissionType. The same is true of
            ' every label in this constructor.
            Main_AddStockCageButton = New Button() With {.Caption = "Cre&ate New Stock Cage", .Name = "AddStockCage", .Height = 23, .IsDataAction = False}
            Main_AddStockCageButton.ControlPermissions.SecurityGroup = "Assets"

            ' Define form fields.
            AssetSerialNoTextBox = New NonMaskedTextBox() With {.Name = "AssetSerialNoTextBox", .Height = 23}
            AssetSerialNoTextBox.ControlPermissions.SecurityGroup = "Assets"
            AssetSerialNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
            AssetSerialNoTextBox_Label = New Label() With {.Caption = "Serial No:"}
            AssetSerialNoTextBox_Label.ControlPermissions.SecurityGroup = "Assets"


            ' Accepts integers from 0 to 2,000,000,000, a maximum that fits within Int32
            ' (2,147,483,647). If "n0" is applied as a standard .NET numeric format, values show
            ' with group separators and no decimals: for example, 1500 displays as "1,500" under a
            ' culture that groups with commas.
            LayerCountTextBox = New MaskedNumericTextBox(Of Integer)() With {.Name = "LayerCountTextBox", .MinValue = 0, .MaxValue = 2000000000, .MaxLength = 9, .FormatString = "n0", .Height = 23}
            LayerCountTextBox.ControlPermissions.SecurityGroup = "Assets"
            LayerCountTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            LayerCountTextBox_Label = New Label() With {.Caption = "No of Layers:"}
            LayerCountTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' Only the stock cage and layer boxes are marked IsRequired. Their label captions
            ' carry a trailing "*" to match. Both limit input to 75 characters.
            StockCageStockLocationNameTextBox = New NonMaskedTextBox() With {.Name = "StockCageStockLocationNameTextBox", .IsRequired = True, .MaxLength = 75, .Height = 23}
            StockCageStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            StockCageStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            StockCageStockLocationNameTextBox_Label = New Label() With {.Caption = "Stock Cage Ref: *"}
            StockCageStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' The layer field mirrors the stock cage field in every setting except its Name and
            ' caption. Any change to required-ness or length should be made to both together.
            StockLayerStockLocationNameTextBox = New NonMaskedTextBox() With {.Name = "StockLayerStockLocationNameTextBox", .IsRequired = True, .MaxLength = 75, .Height = 23}
            StockLayerStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            StockLayerStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            StockLayerStockLocationNameTextBox_Label = New Label() With {.Caption = "Layer: *"}
            StockLayerStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' This box is Enabled, whereas the similarly named ParentStockLocationFullNameTextBox
            ' below is only Visible. Both labels carry the same caption, "Stock Location/Handling
            ' Unit:", so only the Name property tells the two apart.
            SuggestedParentStockLocationFullNameTextBox = New NonMaskedTextBox() With {.Name = "SuggestedParentStockLocationFullNameTextBox", .Height = 23}
            SuggestedParentStockLocationFullNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            SuggestedParentStockLocationFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            SuggestedParentStockLocationFullNameTextBox_Label = New Label() With {.Caption = "Stock Location/Handling Unit:"}
            SuggestedParentStockLocationFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' The suggested cage box is Visible rather than Enabled, unlike
            ' StockCageStockLocationNameTextBox. It has no required flag and no length limit.
            SuggestedStockCageStockLocationNameTextBox = New NonMaskedTextBox() With {.Name = "SuggestedStockCageStockLocationNameTextBox", .Height = 23}
            SuggestedStockCageStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            SuggestedStockCageStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
            SuggestedStockCageStockLocationNameTextBox_Label = New Label() With {.Caption = "Suggested Stock Cage Ref:"}
            SuggestedStockCageStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' From here on every text box follows one pattern: Name equal to its property name,
            ' Height 23, "Assets" group and PermissionType.Visible. None of them set IsRequired or
            ' MaxLength.
            AssetModelNameTextBox = New NonMaskedTextBox() With {.Name = "AssetModelNameTextBox", .Height = 23}
            AssetModelNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            AssetModelNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
            AssetModelNameTextBox_Label = New Label() With {.Caption = "Model:"}
            AssetModelNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            AssetStatusNameTextBox = New NonMaskedTextBox() With {.Name = "AssetStatusNameTextBox", .Height = 23}
            AssetStatusNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            AssetStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
            AssetStatusNameTextBox_Label = New Label() With {.Caption = "Asset Status:"}
            AssetStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            AssetTypeNameTextBox = New NonMaskedTextBox() With {.Name = "AssetTypeNameTextBox", .Height = 23}
            AssetTypeNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            AssetTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
            AssetTypeNameTextBox_Label = New Label() With {.Caption = "Asset Type:"}
            AssetTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' This field's caption says "Owner (or Suggested):", so one box covers both the owner
            ' and the suggested-owner case. The other detail fields each carry a single-meaning
            ' caption.
            CompositeOwnerClientNameTextBox = New NonMaskedTextBox() With {.Name = "CompositeOwnerClientNameTextBox", .Height = 23}
            CompositeOwnerClientNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            CompositeOwnerClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
            CompositeOwnerClientNameTextBox_Label = New Label() With {.Caption = "Owner (or Suggested):"}
            CompositeOwnerClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ConsignmentClientNameTextBox = New NonMaskedTextBox() With {.Name = "ConsignmentClientNameTextBox", .Height = 23}
            ConsignmentClientNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            ConsignmentClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
            ConsignmentClientNameTextBox_Label = New Label() With {.Caption = "Consignment Client:"}
            ConsignmentClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            CriticalFailureCategoryNameTextBox = New NonMaskedTextBox() With {.Name = "CriticalFailureCategoryNameTextBox", .Height = 23}
            CriticalFailureCategoryNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            CriticalFailureCategoryNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
            CriticalFailureCategoryNameTextBox_Label = New Label() With {.Caption = "Critical Failure Category:"}
            CriticalFailureCategoryNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ModelGroupNameTextBox = New NonMaskedTextBox() With {.Name = "ModelGroupNameTextBox", .Height = 23}
            ModelGroupNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            ModelGroupNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
            ModelGroupNameTextBox_Label = New Label() With {.Caption = "Model Group:"}
            ModelGroupNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' This box shares its caption with SuggestedParentStockLocationFullNameTextBox.
            ' Renaming either label changes how the two are distinguished on screen.
            ParentStockLocationFullNameTextBox = New NonMaskedTextBox() With {.Name = "ParentStockLocationFullNameTextBox", .Height = 23}
            ParentStockLocationFullNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            ParentStockLocationFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
            ParentStockLocationFullNameTextBox_Label = New Label() With {.Caption = "Stock Location/Handling Unit:"}
            ParentStockLocationFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ReturnReasonNameTextBox = New NonMaskedTextBox() With {.Name = "ReturnReasonNameTextBox", .Height = 23}
            ReturnReasonNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            ReturnReasonNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
            ReturnReasonNameTextBox_Label = New Label() With {.Caption = "Return Reason:"}
            ReturnReasonNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ServiceContractFullNameTextBox = New NonMaskedTextBox() With {.Name = "ServiceContractFullNameTextBox", .Height = 23}
            ServiceContractFullNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            ServiceContractFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
            ServiceContractFullNameTextBox_Label = New Label() With {.Caption = "Service Contract:"}
            ServiceContractFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' The caption mentions both the cage and the layer, so this one box covers both. The
            ' editable cage and layer inputs are split across two boxes.
            StockLocationFullNameTextBox = New NonMaskedTextBox() With {.Name = "StockLocationFullNameTextBox", .Height = 23}
            StockLocationFullNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            StockLocationFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
            StockLocationFullNameTextBox_Label = New Label() With {.Caption = "Expected Stock Cage & Layer:"}
            StockLocationFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

            ' This is the last control created. Once it is set, every editable field property and
            ' its label is non-Nothing, while HeaderPanelUserInfoLabel and all the nullable value
            ' properties are still unset.
            WorkFlowTypeNameTextBox = New NonMaskedTextBox() With {.Name = "WorkFlowTypeNameTextBox", .Height = 23}
            WorkFlowTypeNameTextBox.ControlPermissions.SecurityGroup = "Assets"
            WorkFlowTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
            WorkFlowTypeNameTextBox_Label = New Label() With {.Caption = "Workflow:"}
            WorkFlowTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"
        End Sub
#End Region
    End Class
End Namespace
