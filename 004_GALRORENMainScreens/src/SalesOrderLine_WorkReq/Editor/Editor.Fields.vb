' Holds the controls and scalar state for an editor screen titled "Record Work and Move Asset",
' which shows an asset's details and captures a stock cage, a layer and yes/no answers about work
' done. The constructor builds every control and sets its caption, height, length or numeric
' limits, and required flag. It puts each control and label in the "Assets" security group, except
' the Close button, and marks each input control as Editable or ReadOnly through
' DesignPermissionType. Each input control has a companion label property with the same name plus
' "_Label". The nullable scalar properties are plain auto-properties that other code reads and
' writes between loading and saving.
Imports System.ComponentModel
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Buttons

Namespace SalesOrderLine_WorkReq.Editor
''' <summary>
''' Exposes its members through the IFields interface, so callers that only know IFields see the
''' members the interface declares.
''' </summary>
Public Class Fields : Implements IFields

#Region "Constructor"
  ''' <summary>
  ''' Only the configuration is passed in; every control below is created in the constructor itself,
  ''' so each control property other than HeaderPanelUserInfoLabel is non-Nothing once construction
  ''' finishes.
  ''' </summary>
  Public Sub New(configuration As Configuration)
    ' Stored in the read-only field; nothing else in the constructor reads it.
    _cfg = configuration

    ' The title uses a 14-point white font and has a fixed caption, while the subtitle below is
    ' one size smaller and yellow.
    HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
      .Font = StyleHelper.GetFont(14, False, False),
      .ForeColor = Color.White,
      .Caption = "Record Work and Move Asset"
    }
    ' No Caption is set, so the subtitle starts blank and shows text only if other code assigns it
    ' later.
    HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
      .Font = StyleHelper.GetFont(12, False, False),
      .ForeColor = Color.Yellow
    }

    ' IsDataAction is False here but True on the Save button, which keeps creating a stock cage
    ' separate from the editor's data save.
    Main_AddStockCageButton = New Button() With {
        .Caption = "Cre&ate New Stock Cage", .Name = "AddStockCage", .Height = 23, .IsDataAction = False
    }
    ' Only the SecurityGroup is set on the buttons; unlike the text boxes and combo boxes, none of
    ' them gets a DesignPermissionType.
    Main_AddStockCageButton.ControlPermissions.SecurityGroup = "Assets"

    ' The Close button gets no SecurityGroup, unlike the Save and stock cage buttons. Like Save,
    ' it is 29 high instead of 23 and has DefaultTabStop set to False.
    MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

    ' This is the only control created with IsDataAction set to True.
    MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
    ' The Save button uses the same "Assets" group as the inputs it submits.
    MainSaveButton.ControlPermissions.SecurityGroup = "Assets"


    '=========================================================================
    ' Asset Lists Page:
    '=========================================================================

    AssetSerialNoTextBox = New NonMaskedTextBox() With {.Name = "AssetSerialNoTextBox", .Height = 23, .MaxLength = 25}
    ' Every control and label in this section is tagged with the same "Assets" group, so
    ' permission checks treat the whole page as one unit.
    AssetSerialNoTextBox.ControlPermissions.SecurityGroup = "Assets"
    ' Editable marks this as one of the fields the user fills in. The fields loaded for display
    ' are marked ReadOnly.
    AssetSerialNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

    ' Labels get a SecurityGroup but no DesignPermissionType, so their permission type is whatever
    ' the Label class defaults to.
    AssetSerialNoTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Serial No:"}
    AssetSerialNoTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

    ' FormatString "n0" shows a whole number with group separators. MaxValue 2,000,000,000 is
    ' below Int32.MaxValue (2,147,483,647), so any value inside MinValue..MaxValue fits the Int32
    ' type argument.
    LayerCountTextBox = New MaskedNumericTextBox(Of Int32) With {
        .Name = "LayerCountTextBox",
        .Height = 23,
        .FormatString = "n0",
        .MaxLength = 9,
        .MinValue = 0,
        .MaxValue = 2000000000
    }
    ' Same group and Editable setting as the serial number box.
    LayerCountTextBox.ControlPermissions.SecurityGroup = "Assets"
    LayerCountTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

    LayerCountTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "No of Layers:"}
    LayerCountTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

    ' IsRequired is set only on this box and the layer box. Their labels end in " *", the visible
    ' marker for a required field.
    StockCageStockLocationNameTextBox = New NonMaskedTextBox() With {
        .Name = "StockCageStockLocationNameTextBox",
        .Height = 23,
        .IsRequired = True,
        .MaxLength = 75
    }
    ' The cage reference is typed by the user, so it is Editable.
    StockCageStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Assets"
    StockCageStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

    ' The trailing asterisk matches IsRequired on the text box above.
    StockCageStockLocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
      .Caption = "Stock Cage Ref: *"}
    StockCageStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

    ' The layer name has the same 75-character limit and required flag as the cage reference it
    ' goes with.
    StockLayerStockLocationNameTextBox = New NonMaskedTextBox() With {
        .Name = "StockLayerStockLocationNameTextBox",
        .Height = 23,
        .IsRequired = True,
        .MaxLength = 75
    }
    StockLayerStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Assets"
    StockLayerStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

    ' The layer label carries the asterisk like the cage label.
    StockLayerStockLocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Layer: *"}
    StockLayerStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

    ' This suggested location box is Editable, but ParentStockLocationFullNameTextBox further down
    ' is ReadOnly. Both labels read "Stock Location/Handling Unit:", so only the control names
    ' tell them apart.
    SuggestedParentStockLocationFullNameTextBox = New NonMaskedTextBox() With {
        .Name = "SuggestedParentStockLocationFullNameTextBox",
        .Height = 23
    }
    SuggestedParentStockLocationFullNameTextBox.ControlPermissions.SecurityGroup = "Assets"
    SuggestedParentStockLocationFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

    ' Shares its caption with ParentStockLocationFullNameTextBox_Label.
    SuggestedParentStockLocationFullNameTextBox_Label = New _
      RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Stock Location/Handling Unit:"}
    SuggestedParentStockLocationFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

    ' ReadOnly, even though the suggested parent location above is Editable. The
    ' SuggestedStockCageStockLocationID property sits next to it in the scalar state.
    SuggestedStockCageStockLocationNameTextBox = New NonMaskedTextBox() With {
        .Name = "SuggestedStockCageStockLocationNameTextBox",
        .Height = 23
    }
    SuggestedStockCageStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Assets"
    ' ReadOnly marks this as display only.
    SuggestedStockCageStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

    SuggestedStockCageStockLocationNameTextBox_Label = New _
      RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Suggested Stock Cage Ref:"}
    SuggestedStockCageStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

    ' The model, status, type, owner, consignment client, failure category, model group, return
    ' reason, service contract, expected location and workflow boxes are all ReadOnly and have no
    ' MaxLength or IsRequired settings.
    AssetModelNameTextBox = New NonMaskedTextBox() With {.Name = "AssetModelNameTextBox", .Height = 23}
    AssetModelNameTextBox.ControlPermissions.SecurityGroup = "Assets"
    AssetModelNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

    AssetModelNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Model:"}
    AssetModelNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

    AssetStatusNameTextBox = New NonMaskedTextBox() With {.Name = "AssetStatusNameTextBox", .Height = 23}
    AssetStatusNameTextBox.ControlPermissions.SecurityGroup = "Assets"
    AssetStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

    AssetStatusNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Asset Status:"}
    AssetStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

    AssetTypeNameTextBox = New NonMaskedTextBox() With {.Name = "AssetTypeNameTextBox", .Height = 23}
    AssetTypeNameTextBox.ControlPermissions.SecurityGroup = "Assets"
    AssetTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

    AssetTypeNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Asset Type:"}
    AssetTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

    ' None of the three combo boxes gets items here, so each shows an empty list until other code
    ' fills it.
    CleanAtCheckInYNAnswerIDComboBox = New ComboBox() With {
        .Name = "CleanAtCheckInYNAnswerIDComboBox",
        .Height = 23
    }
    CleanAtCheckInYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "Assets"
    ' The yes/no combo boxes are Editable, unlike the text boxes around them that only display
    ' data.
    CleanAtCheckInYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

    CleanAtCheckInYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Cleaned?:"}
    CleanAtCheckInYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "Assets"

    ' Its caption is "Owner (or Suggested):", so one box shows either value.
    CompositeOwnerClientNameTextBox = New NonMaskedTextBox() With {
        .Name = "CompositeOwnerClientNameTextBox",
        .Height = 23
    }
    CompositeOwnerClientNameTextBox.ControlPermissions.SecurityGroup = "Assets"
    CompositeOwnerClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

    ' The caption is the only place the owner and suggested owner cases are told apart.
    CompositeOwnerClientNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Owner (or Suggested):"}
    CompositeOwnerClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

    ConsignmentClientNameTextBox = New NonMaskedTextBox() With {.Name = "ConsignmentClientNameTextBox", .Height = 23}
    ConsignmentClientNameTextBox.ControlPermissions.SecurityGroup = "Assets"
    ConsignmentClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

    ConsignmentClientNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Consignment Client:"}
    ConsignmentClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

    ' Display only, like the other name boxes in this group.
    CriticalFailureCategoryNameTextBox = New NonMaskedTextBox() With {
        .Name = "CriticalFailureCategoryNameTextBox",
        .Height = 23
    }
    CriticalFailureCategoryNameTextBox.ControlPermissions.SecurityGroup = "Assets"
    CriticalFailureCategoryNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

    CriticalFailureCategoryNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Critical Failure Category:"}
    CriticalFailureCategoryNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

    ' ReadOnly, like the model name box.
    ModelGroupNameTextBox = New NonMaskedTextBox() With {.Name = "ModelGroupNameTextBox", .Height = 23}
    ModelGroupNameTextBox.ControlPermissions.SecurityGroup = "Assets"
    ModelGroupNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

    ModelGroupNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Model Group:"}
    ModelGroupNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"


    ' Uses the same Int32 limits and "n0" format as LayerCountTextBox. The PrevNoOfCaps and
    ' IsNoOfCapsReq properties sit alongside it.
    NoOfCapsTextBox = New MaskedNumericTextBox(Of Int32) With {
        .Name = "NoOfCapsTextBox",
        .Height = 23,
        .FormatString = "n0",
        .MaxLength = 9,
        .MinValue = 0,
        .MaxValue = 2000000000
    }
    NoOfCapsTextBox.ControlPermissions.SecurityGroup = "Assets"
    ' Editable, so the user enters the number of caps replaced.
    NoOfCapsTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

    NoOfCapsTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "No of Caps Replaced:"}
    NoOfCapsTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

    ' ReadOnly counterpart of SuggestedParentStockLocationFullNameTextBox, with the same caption
    ' and the same 23 height.
    ParentStockLocationFullNameTextBox = New NonMaskedTextBox() With {
        .Name = "ParentStockLocationFullNameTextBox",
        .Height = 23
    }
    ParentStockLocationFullNameTextBox.ControlPermissions.SecurityGroup = "Assets"
    ParentStockLocationFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

    ParentStockLocationFullNameTextBox_Label = New _
      RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Stock Location/Handling Unit:"}
    ParentStockLocationFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

    ' Editable yes/no choice. IsRepairAtCheckInReq appears among the scalar flags, but the
    ' constructor does not link the two.
    RepairAtCheckInYNAnswerIDComboBox = New ComboBox() With {
        .Name = "RepairAtCheckInYNAnswerIDComboBox",
        .Height = 23
    }
    RepairAtCheckInYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "Assets"
    RepairAtCheckInYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

    ' "Non-Separation Repair?:" is the visible text for the repair-at-check-in answer.
    RepairAtCheckInYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Non-Separation Repair?:"}
    RepairAtCheckInYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "Assets"

    ' Display only.
    ReturnReasonNameTextBox = New NonMaskedTextBox() With {.Name = "ReturnReasonNameTextBox", .Height = 23}
    ReturnReasonNameTextBox.ControlPermissions.SecurityGroup = "Assets"
    ReturnReasonNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

    ReturnReasonNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Return Reason:"}
    ReturnReasonNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

    ' Editable yes/no choice for reverse repair. ReverseRepairParentAssetInstanceID,
    ' IsReverseRepairReq and IsReverseRepairChildAssetReq are separate scalar properties.
    ReverseRepairYNAnswerIDComboBox = New _
      ComboBox() With {.Name = "ReverseRepairYNAnswerIDComboBox", .Height = 23}
    ReverseRepairYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "Assets"
    ReverseRepairYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

    ReverseRepairYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Reverse Repair?:"}
    ReverseRepairYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "Assets"

    ' Display only.
    ServiceContractFullNameTextBox = New NonMaskedTextBox() With {.Name = "ServiceContractFullNameTextBox", .Height = 23}
    ServiceContractFullNameTextBox.ControlPermissions.SecurityGroup = "Assets"
    ServiceContractFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

    ServiceContractFullNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Service Contract:"}
    ServiceContractFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

    ' ReadOnly. Its caption calls it the expected cage and layer, which sets it apart from the two
    ' required Editable boxes where the cage and layer are entered.
    StockLocationFullNameTextBox = New NonMaskedTextBox() With {
        .Name = "StockLocationFullNameTextBox",
        .Height = 23
    }
    StockLocationFullNameTextBox.ControlPermissions.SecurityGroup = "Assets"
    StockLocationFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

    StockLocationFullNameTextBox_Label = New _
      RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Expected Stock Cage & Layer:"}
    StockLocationFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

    ' Display only. WorkflowTypeTrafficLightID is kept as a separate scalar property.
    WorkFlowTypeNameTextBox = New NonMaskedTextBox() With {
        .Name = "WorkFlowTypeNameTextBox",
        .Height = 23
    }
    WorkFlowTypeNameTextBox.ControlPermissions.SecurityGroup = "Assets"
    WorkFlowTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

    ' This is the last control the constructor creates.
    WorkFlowTypeNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Workflow:"}
    WorkFlowTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Assets"

  End Sub
#End Region

  ''' <summary>
  ''' Set once in the constructor and read-only after that, so one instance cannot switch to a
  ''' different configuration.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' The title and subtitle labels are created in the constructor. HeaderPanelUserInfoLabel is not,
  ''' so it stays Nothing until something assigns it.
  ''' </summary>
  Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
  Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
  ''' <summary>
  ''' Any code that reads this before it is assigned gets Nothing.
  ''' </summary>
  Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

  ''' <summary>
  ''' The only scalar property with an initial value. The initializer runs before the constructor
  ''' body, so the value is present as soon as the object exists.
  ''' </summary>
  Public Property AppScreenID As Int32? = 6040

  ''' <summary>
  ''' All three buttons are public read-write properties, so outside code can replace the instances
  ''' the constructor created.
  ''' </summary>
  Public Property MainSaveButton As Button
  Public Property MainCancelButton As Button
  Public Property Main_AddStockCageButton As Button

  ''' <summary>
  ''' These IDs start as Nothing, which readers can tell apart from zero.
  ''' </summary>
  Public Property ReverseRepairParentAssetInstanceID As Int32?
  Public Property SalesOrderLineID As Int32?

  ''' <summary>
  ''' Like every Boolean? below, this starts as Nothing. Callers have to treat Nothing as a case of
  ''' its own, not as False.
  ''' </summary>
  Public Property IsCloseOnSave As Boolean?
  Public Property ScreenDispatchOrderID As Int32?
  ''' <summary>
  ''' Refers to the cage reference entered in StockCageStockLocationNameTextBox. Its value is
  ''' assigned outside the constructor.
  ''' </summary>
  Public Property StockCageStockLocationName_IsInternal As Boolean?
  ''' <summary>
  ''' Holds the ID that goes with the text in SuggestedStockCageStockLocationNameTextBox. Nothing in
  ''' the constructor keeps the two in step.
  ''' </summary>
  Public Property SuggestedStockCageStockLocationID As Int32?
  ''' <summary>
  ''' The asset and asset-instance IDs are separate values and both start unset.
  ''' </summary>
  Public Property AssetID As Int32?
  Public Property AssetInstanceID As Int32?
  Public Property DeliveryPalletStockLocationID As Int32?
  Public Property HasCheckInPhoto As Boolean?
  ''' <summary>
  ''' The Is...Req flags sit next to the clean, caps, repair and reverse-repair controls. The
  ''' constructor sets IsRequired only on the cage and layer boxes, so none of these flags affects a
  ''' control here.
  ''' </summary>
  Public Property IsCleanAtCheckInReq As Boolean?
  Public Property IsConveyor As Boolean?
  Public Property IsGasRegulator As Boolean?
  Public Property IsNoOfCapsReq As Boolean?
  Public Property IsRepairAtCheckInReq As Boolean?
  Public Property IsReverseRepairChildAssetReq As Boolean?
  Public Property IsReverseRepairReq As Boolean?
  Public Property LocationID As Int32?
  ''' <summary>
  ''' Kept separately from the live value in NoOfCapsTextBox.
  ''' </summary>
  Public Property PrevNoOfCaps As Int32?
  Public Property TrafficLightID As Int32?
  Public Property WorkflowTypeTrafficLightID As Int32?
  ''' <summary>
  ''' Starts as Nothing like the other flags, so a yes/no answer has three states here.
  ''' </summary>
  Public Property WorkReqAtCheckInYNAnswerID_IsYes As Boolean?

#Region "Asset Lists Page:"

  ''' <summary>
  ''' Every control property in this region is a read-write auto-property, so its value is the
  ''' instance made in the constructor until something assigns a different one.
  ''' </summary>
  Public Property AssetSerialNoTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property AssetSerialNoTextBox As NonMaskedTextBox

  Public Property LayerCountTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  ''' <summary>
  ''' Typed as MaskedNumericTextBox(Of Int32), so values read from it are Int32, the same as
  ''' LayerCountTextBox's creation.
  ''' </summary>
  Public Property LayerCountTextBox As MaskedNumericTextBox(Of Int32)

  Public Property StockCageStockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  ''' <summary>
  ''' The cage and layer boxes are the two required inputs on this page.
  ''' </summary>
  Public Property StockCageStockLocationNameTextBox As NonMaskedTextBox
  Public Property StockLayerStockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property StockLayerStockLocationNameTextBox As NonMaskedTextBox

  Public Property SuggestedParentStockLocationFullNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property SuggestedParentStockLocationFullNameTextBox As NonMaskedTextBox
  Public Property SuggestedStockCageStockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property SuggestedStockCageStockLocationNameTextBox As NonMaskedTextBox
  Public Property AssetModelNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property AssetModelNameTextBox As NonMaskedTextBox
  Public Property AssetStatusNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property AssetStatusNameTextBox As NonMaskedTextBox
  Public Property AssetTypeNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property AssetTypeNameTextBox As NonMaskedTextBox
  Public Property CleanAtCheckInYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  ''' <summary>
  ''' The combo box properties use the library ComboBox type, which is created without items.
  ''' </summary>
  Public Property CleanAtCheckInYNAnswerIDComboBox As ComboBox
  Public Property CompositeOwnerClientNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property CompositeOwnerClientNameTextBox As NonMaskedTextBox
  Public Property ConsignmentClientNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property ConsignmentClientNameTextBox As NonMaskedTextBox
  Public Property CriticalFailureCategoryNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property CriticalFailureCategoryNameTextBox As NonMaskedTextBox
  Public Property ModelGroupNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property ModelGroupNameTextBox As NonMaskedTextBox
  Public Property NoOfCapsTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  ''' <summary>
  ''' Same generic type as LayerCountTextBox, so both report Int32 values.
  ''' </summary>
  Public Property NoOfCapsTextBox As MaskedNumericTextBox(Of Int32)
  Public Property ParentStockLocationFullNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property ParentStockLocationFullNameTextBox As NonMaskedTextBox
  Public Property RepairAtCheckInYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property RepairAtCheckInYNAnswerIDComboBox As ComboBox
  Public Property ReturnReasonNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property ReturnReasonNameTextBox As NonMaskedTextBox
  Public Property ReverseRepairYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property ReverseRepairYNAnswerIDComboBox As ComboBox
  Public Property ServiceContractFullNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property ServiceContractFullNameTextBox As NonMaskedTextBox
  Public Property StockLocationFullNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property StockLocationFullNameTextBox As NonMaskedTextBox
  Public Property WorkFlowTypeNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  ''' <summary>
  ''' The last control pair in the region. Each pair's label and control are declared next to each
  ''' other.
  ''' </summary>
  Public Property WorkFlowTypeNameTextBox As NonMaskedTextBox

#End Region

End Class
End Namespace
