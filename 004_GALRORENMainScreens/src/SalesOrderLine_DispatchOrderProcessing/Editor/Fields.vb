' Builds and holds every control of the dispatch order pick editor, together with the identifier
' and flag values that go with the record being shown. The constructor creates the header labels,
' three buttons and twenty label and text box pairs in one pass, setting captions, sizes, required
' flags and permission settings as it goes. Every control property is settable, so a control built
' here can be replaced from outside after construction. The nullable ID and flag properties start
' empty and carry no link to the controls within this class.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Namespace SalesOrderLine_DispatchOrderProcessing.Editor
    ''' <summary>
    ''' Implements IFields, so code written against that interface can take this class in place of
    ''' any other editor field set.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Keeps the configuration passed to the constructor; it is ReadOnly, so it can only be set
        ''' during construction.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The header properties have no access modifier, which in Visual Basic makes a class
        ''' property Public, the same as the explicitly Public members below.
        ''' </summary>
        Property HeaderPanelTitleLabel As Labels.Label
        Property HeaderPanelSubTitleLabel As Labels.Label
        ''' <summary>
        ''' Not created in the constructor, so this property is Nothing until it is assigned from
        ''' outside and must be checked before use.
        ''' </summary>
        Property HeaderPanelUserInfoLabel As Labels.Label

        ''' <summary>
        ''' Builds controls in a fixed pattern: create the control with its layout values, then set
        ''' its security group and, for text boxes, its design permission type. Any new field added
        ''' here should follow the same three steps so it gets the same permission handling as its
        ''' neighbours.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' Title font and colour come from StyleHelper, so the header style changes with the
            ' shared helper rather than in this class. The caption is fixed, unlike the subtitle
            ' below.
            HeaderPanelTitleLabel = New Labels.Label With {
                                        .Font = StyleHelper.GetFont(14, False, False),
                                        .ForeColor = Color.White,
                                        .Caption = "Dispatch Order Pick"
                                    }

            ' The subtitle gets a font and colour but no caption, so it shows nothing until a
            ' caption is set later.
            HeaderPanelSubTitleLabel = New Labels.Label With {
                                        .Font = StyleHelper.GetFont(12, False, False),
                                        .ForeColor = Color.Yellow
                                    }

            ' The cancel button is the only button without a security group, so its permissions
            ' are not tied to the dispatch order picking group.
            MainCancelButton = New Buttons.Button With {
                                        .Name = "CancelButton",
                                        .Caption = "&Close",
                                        .Height = 29,
                                        .DefaultTabStop = False
                               }

            ' IsDataAction is True here but False on the add stock location button below, keeping
            ' the two buttons apart wherever that flag is read.
            MainSaveButton = New Buttons.Button With {
                                                .IsDataAction = True,
                                                .Caption = "&Save",
                                                .Height = 29,
                                                .DefaultTabStop = False
                                              }

            ' The same literal group name is repeated for 42 controls: both data buttons and every
            ' label and text box. Renaming the group means changing each occurrence, or some
            ' controls are left in the old group.
            Me.MainSaveButton.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

            ' Height 23 matches the text boxes, while the two main buttons use 29.
            Main_AddStockLocationButton = New Buttons.Button With {
                .Caption = "Cre&ate New Stock Cage",
                .Name = "AddStockLocation",
                .Height = 23,
                .IsDataAction = False
            }

            Me.Main_AddStockLocationButton.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

            ' Most read-only display fields use PermissionType.Disabled; the serial number, layer
            ' count, both new location fields and the suggested parent location use
            ' PermissionType.ReadOnly instead, so the two groups may render and behave
            ' differently.
            AssetModelNameTextBox = New NonMaskedTextBox With {
                .Name = "AssetModelNameTextBox",
                .Height = 23
            }

            Me.AssetModelNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
            ' Disabled as the design permission type sets the state this field is designed with;
            ' the shared group set just above ties it to the same security group as the rest of
            ' the screen.
            Me.AssetModelNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            AssetModelNameTextBox_Label = New Labels.Label With {
                .Caption = "Model:"
            }

            Me.AssetModelNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

            ' The serial number box is the only non-masked box given a MaxLength, so at most 25
            ' characters can be held in it.
            AssetSerialNoTextBox = New NonMaskedTextBox With {
                .Name = "AssetSerialNoTextBox",
                .MaxLength = 25,
                .Height = 23
            }

            Me.AssetSerialNoTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
            ' ReadOnly rather than Disabled, in line with the other fields listed above as using
            ' ReadOnly.
            Me.AssetSerialNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            AssetSerialNoTextBox_Label = New Labels.Label With {
                .Caption = "Serial No:"
            }

            Me.AssetSerialNoTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

            AssetStatusNameTextBox = New NonMaskedTextBox With {
                .Name = "AssetStatusNameTextBox",
                .Height = 23
            }

            Me.AssetStatusNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
            Me.AssetStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            AssetStatusNameTextBox_Label = New Labels.Label With {
                .Caption = "Asset Status:"
            }

            Me.AssetStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

            AssetTypeNameTextBox = New NonMaskedTextBox With {
                .Name = "AssetTypeNameTextBox",
                .Height = 23
            }

            Me.AssetTypeNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
            Me.AssetTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            AssetTypeNameTextBox_Label = New Labels.Label With {
                .Caption = "Asset Type:"
            }

            Me.AssetTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

            ConsignmentClientNameTextBox = New NonMaskedTextBox With {
                .Name = "ConsignmentClientNameTextBox",
                .Height = 23
            }

            Me.ConsignmentClientNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
            Me.ConsignmentClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            ConsignmentClientNameTextBox_Label = New Labels.Label With {
                .Caption = "Consignment Client:"
            }

            Me.ConsignmentClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

            CriticalFailureCategoryNameTextBox = New NonMaskedTextBox With {
                .Name = "CriticalFailureCategoryNameTextBox",
                .Height = 23
            }

            Me.CriticalFailureCategoryNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
            Me.CriticalFailureCategoryNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            CriticalFailureCategoryNameTextBox_Label = New Labels.Label With {
                .Caption = "Critical Failure Category:"
            }

            Me.CriticalFailureCategoryNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

            ' The doubled Text in the name is used as it stands in both the property name and the
            ' control Name, so lookups by either must use the full spelling.
            DispatchOrderNoTextTextBox = New NonMaskedTextBox With {
                .Name = "DispatchOrderNoTextTextBox",
                .Height = 23
            }

            Me.DispatchOrderNoTextTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
            Me.DispatchOrderNoTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            DispatchOrderNoTextTextBox_Label = New Labels.Label With {
                .Caption = "Dispatch Order No:"
            }

            Me.DispatchOrderNoTextTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

            ModelGroupNameTextBox = New NonMaskedTextBox With {
                .Name = "ModelGroupNameTextBox",
                .Height = 23
            }

            Me.ModelGroupNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
            Me.ModelGroupNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            ModelGroupNameTextBox_Label = New Labels.Label With {
                .Caption = "Model Group:"
            }

            Me.ModelGroupNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

            OwnerClientNameTextBox = New NonMaskedTextBox With {
                .Name = "OwnerClientNameTextBox",
                .Height = 23
            }

            Me.OwnerClientNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
            Me.OwnerClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            ' The caption says the box may hold either the owner or a suggested owner, so its text
            ' alone does not show which of the two it is.
            OwnerClientNameTextBox_Label = New Labels.Label With {
                .Caption = "Owner (or Suggested):"
            }

            Me.OwnerClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

            ' This box and the suggested parent location box further down share the caption "Stock
            ' Location/Handling Unit:", so a search by caption finds both.
            ParentStockLocationFullNameTextBox = New NonMaskedTextBox With {
                .Name = "ParentStockLocationFullNameTextBox",
                .Height = 23
            }

            Me.ParentStockLocationFullNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
            Me.ParentStockLocationFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            ParentStockLocationFullNameTextBox_Label = New Labels.Label With {
                .Caption = "Stock Location/Handling Unit:"
            }

            Me.ParentStockLocationFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

            ReturnReasonNameTextBox = New NonMaskedTextBox With {
                .Name = "ReturnReasonNameTextBox",
                .Height = 23
            }

            Me.ReturnReasonNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
            Me.ReturnReasonNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            ReturnReasonNameTextBox_Label = New Labels.Label With {
                .Caption = "Return Reason:"
            }

            Me.ReturnReasonNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

            ServiceContractFullNameTextBox = New NonMaskedTextBox With {
                .Name = "ServiceContractFullNameTextBox",
                .Height = 23
            }

            Me.ServiceContractFullNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
            Me.ServiceContractFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            ServiceContractFullNameTextBox_Label = New Labels.Label With {
                .Caption = "Service Contract:"
            }

            Me.ServiceContractFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

            StockLocationFullNameTextBox = New NonMaskedTextBox With {
                .Name = "StockLocationFullNameTextBox",
                .Height = 23
            }

            Me.StockLocationFullNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
            Me.StockLocationFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            ' The ampersand is part of this caption text, as it is in the button captions
            ' "&Close", "&Save" and "Cre&ate New Stock Cage".
            StockLocationFullNameTextBox_Label = New Labels.Label With {
                .Caption = "Expected Stock Cage & Layer:"
            }

            Me.StockLocationFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

            ' Shows the current pick stock cage reference; it sits beside the
            ' StockCageStockLocationID and ScreenStockCageStockLocationID values, but nothing in
            ' this class copies between them.
            CurrentStockCageStockLocationNameTextBox = New NonMaskedTextBox With {
                .Name = "CurrentStockCageStockLocationNameTextBox",
                .Height = 23
            }

            Me.CurrentStockCageStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
            Me.CurrentStockCageStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            CurrentStockCageStockLocationNameTextBox_Label = New Labels.Label With {
                .Caption = "Dispatch Pick Stock Cage Ref:"
            }

            Me.CurrentStockCageStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

            ' The only numeric box: MaskedNumericTextBox(Of Integer) with bounds 0 to
            ' 2,000,000,000, which lies under Integer.MaxValue of 2,147,483,647. The standard .NET
            ' format "n0" shows group separators and no decimals, so 1500 shows as 1,500 in an
            ' English culture. If MaxLength counts only the digits typed, nine digits allow at
            ' most 999,999,999.
            LayerCountTextBox = New MaskedNumericTextBox(Of Integer) With {
                .Name = "LayerCountTextBox",
                .MinValue = 0,
                .MaxValue = 2000000000,
                .MaxLength = 9,
                .FormatString = "n0",
                .Height = 23
            }

            Me.LayerCountTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
            ' ReadOnly like the new layer and new parent boxes that follow it.
            Me.LayerCountTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            LayerCountTextBox_Label = New Labels.Label With {
                .Caption = "No of Layers:"
            }

            Me.LayerCountTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

            ' IsRequired is True only here and on the new parent stock location box; the matching
            ' labels mark this with a trailing asterisk, so the caption and the flag should be
            ' changed together.
            NewLayerStockLocationNameTextBox = New NonMaskedTextBox With {
                .Name = "NewLayerStockLocationNameTextBox",
                .IsRequired = True,
                .Height = 23
            }

            Me.NewLayerStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
            Me.NewLayerStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' The asterisk is part of the caption text and is not added by IsRequired, so removing
            ' one leaves the other in place.
            NewLayerStockLocationNameTextBox_Label = New Labels.Label With {
                .Caption = "Layer: *"
            }

            Me.NewLayerStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

            ' The second required field; its state pairs with
            ' NewParentStockLocationName_IsInternal below, which starts as Nothing like the other
            ' flags.
            NewParentStockLocationNameTextBox = New NonMaskedTextBox With {
                .Name = "NewParentStockLocationNameTextBox",
                .IsRequired = True,
                .Height = 23
            }

            Me.NewParentStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
            Me.NewParentStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            NewParentStockLocationNameTextBox_Label = New Labels.Label With {
                .Caption = "Stock Cage Ref: *"
            }

            Me.NewParentStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

            ' Unlike the plain suggested cage box below, this one uses ReadOnly, so the two
            ' suggestion fields do not share a permission type.
            SuggestedParentStockLocationFullNameTextBox = New NonMaskedTextBox With {
                .Name = "SuggestedParentStockLocationFullNameTextBox",
                .Height = 23
            }

            Me.SuggestedParentStockLocationFullNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
            Me.SuggestedParentStockLocationFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            SuggestedParentStockLocationFullNameTextBox_Label = New Labels.Label With {
                .Caption = "Stock Location/Handling Unit:"
            }

            Me.SuggestedParentStockLocationFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

            ' Pairs by name with SuggestedStockLocationID, but the ID is a separate property and
            ' is not filled from this box here.
            SuggestedStockLocationNameTextBox = New NonMaskedTextBox With {
                .Name = "SuggestedStockLocationNameTextBox",
                .Height = 23
            }

            Me.SuggestedStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
            Me.SuggestedStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            SuggestedStockLocationNameTextBox_Label = New Labels.Label With {
                .Caption = "Suggested Stock Cage Ref:"
            }

            Me.SuggestedStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

            ' Last of the twenty label and text box pairs; each pair gets a text box Name matching
            ' its property name, and the label Name is left unset.
            WorkflowTypeNameTextBox = New NonMaskedTextBox With {
                .Name = "WorkflowTypeNameTextBox",
                .Height = 23
            }

            Me.WorkflowTypeNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
            Me.WorkflowTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            WorkflowTypeNameTextBox_Label = New Labels.Label With {
                .Caption = "Workflow:"
            }

            Me.WorkflowTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

        End Sub

        ''' <summary>
        ''' Declared after the constructor, but Visual Basic auto-properties exist before it runs,
        ''' so the constructor can assign them.
        ''' </summary>
        Property MainSaveButton As Buttons.Button
        Property MainCancelButton As Buttons.Button

        ''' <summary>
        ''' The only nullable value with an initial setting, so it holds 5656 from construction
        ''' while every other ID below starts as Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5656
        Public Property Main_AddStockLocationButton As Buttons.Button
        ''' <summary>
        ''' Nullable Integer IDs start as Nothing, so HasValue is False until they are set; reading
        ''' .Value before then throws InvalidOperationException.
        ''' </summary>
        Public Property AssetID As Integer? = Nothing
        Public Property DispatchOrderID As Integer? = Nothing
        Public Property HasCheckInPhoto As Boolean? = Nothing
        ''' <summary>
        ''' Nullable Boolean flags have three states: Nothing, True and False. A test such as If
        ''' flag Then treats Nothing as not True, so code that must tell unset apart from False
        ''' needs HasValue.
        ''' </summary>
        Public Property IsAssetDispatchOrderAvailableToProcess As Boolean? = Nothing
        Public Property IsGasRegulator As Boolean? = Nothing
        Public Property SalesOrderLineID As Integer? = Nothing
        ''' <summary>
        ''' StockCageStockLocationID and ScreenStockCageStockLocationID are kept apart, as are
        ''' DispatchOrderID and ScreenDispatchOrderID, so one of each pair can change without the
        ''' other.
        ''' </summary>
        Public Property StockCageStockLocationID As Integer? = Nothing
        Public Property TrafficLightID As Integer? = Nothing
        Public Property IsDispatchLayer As Boolean? = Nothing
        Public Property IsOverrideNoMoreDispatchOrderAsset As Boolean? = Nothing
        Public Property LocationID As Integer? = Nothing
        ''' <summary>
        ''' A String rather than a nullable value; it starts as Nothing, which differs from an empty
        ''' string when compared with Is Nothing.
        ''' </summary>
        Public Property LocationName As String = Nothing
        ''' <summary>
        ''' The underscore joins this flag by name to NewParentStockLocationNameTextBox; the flag is
        ''' stored separately and is not updated when the box changes.
        ''' </summary>
        Public Property NewParentStockLocationName_IsInternal As Boolean? = Nothing
        ''' <summary>
        ''' Starts as Nothing and changes only when set from outside, separately from
        ''' DispatchOrderID.
        ''' </summary>
        Public Property ScreenDispatchOrderID As Integer? = Nothing
        Public Property ScreenStockCageStockLocationID As Integer? = Nothing
        ''' <summary>
        ''' Starts as Nothing; nothing in this class sets it from SuggestedStockLocationNameTextBox.
        ''' </summary>
        Public Property SuggestedStockLocationID As Integer? = Nothing
        Public Property WorkflowTypeTrafficlightID As Integer? = Nothing
        ''' <summary>
        ''' Each label property comes right before its text box, and both are assigned once in the
        ''' constructor; replacing one leaves the other unchanged.
        ''' </summary>
        Public Property AssetModelNameTextBox_Label As Labels.Label
        Public Property AssetModelNameTextBox As NonMaskedTextBox
        Public Property AssetSerialNoTextBox_Label As Labels.Label
        Public Property AssetSerialNoTextBox As NonMaskedTextBox
        Public Property AssetStatusNameTextBox_Label As Labels.Label
        Public Property AssetStatusNameTextBox As NonMaskedTextBox
        Public Property AssetTypeNameTextBox_Label As Labels.Label
        Public Property AssetTypeNameTextBox As NonMaskedTextBox
        Public Property ConsignmentClientNameTextBox_Label As Labels.Label
        Public Property ConsignmentClientNameTextBox As NonMaskedTextBox
        Public Property CriticalFailureCategoryNameTextBox_Label As Labels.Label
        Public Property CriticalFailureCategoryNameTextBox As NonMaskedTextBox
        Public Property DispatchOrderNoTextTextBox_Label As Labels.Label
        Public Property DispatchOrderNoTextTextBox As NonMaskedTextBox
        Public Property ModelGroupNameTextBox_Label As Labels.Label
        Public Property ModelGroupNameTextBox As NonMaskedTextBox
        Public Property OwnerClientNameTextBox_Label As Labels.Label
        Public Property OwnerClientNameTextBox As NonMaskedTextBox
        Public Property ParentStockLocationFullNameTextBox_Label As Labels.Label
        Public Property ParentStockLocationFullNameTextBox As NonMaskedTextBox
        Public Property ReturnReasonNameTextBox_Label As Labels.Label
        Public Property ReturnReasonNameTextBox As NonMaskedTextBox
        Public Property ServiceContractFullNameTextBox_Label As Labels.Label
        Public Property ServiceContractFullNameTextBox As NonMaskedTextBox
        Public Property StockLocationFullNameTextBox_Label As Labels.Label
        Public Property StockLocationFullNameTextBox As NonMaskedTextBox
        Public Property CurrentStockCageStockLocationNameTextBox_Label As Labels.Label
        Public Property CurrentStockCageStockLocationNameTextBox As NonMaskedTextBox
        Public Property LayerCountTextBox_Label As Labels.Label
        ''' <summary>
        ''' Typed as MaskedNumericTextBox(Of Integer), unlike the NonMaskedTextBox fields around it,
        ''' so code that handles all the boxes together must allow for both types.
        ''' </summary>
        Public Property LayerCountTextBox As MaskedNumericTextBox(Of Integer)
        Public Property NewLayerStockLocationNameTextBox_Label As Labels.Label
        Public Property NewLayerStockLocationNameTextBox As NonMaskedTextBox
        Public Property NewParentStockLocationNameTextBox_Label As Labels.Label
        Public Property NewParentStockLocationNameTextBox As NonMaskedTextBox
        Public Property SuggestedParentStockLocationFullNameTextBox_Label As Labels.Label
        Public Property SuggestedParentStockLocationFullNameTextBox As NonMaskedTextBox
        Public Property SuggestedStockLocationNameTextBox_Label As Labels.Label
        Public Property SuggestedStockLocationNameTextBox As NonMaskedTextBox
        Public Property WorkflowTypeNameTextBox_Label As Labels.Label
        ''' <summary>
        ''' Last property of the class; like the other control properties it is assigned only in the
        ''' constructor here, so it holds that instance unless replaced from outside.
        ''' </summary>
        Public Property WorkflowTypeNameTextBox As NonMaskedTextBox

    End Class

End Namespace
