' Builds the controls for an asset query screen once, in the constructor, and exposes them as
' properties through the IFields interface for other code to lay out and fill. Each control gets
' its name, height and caption, and each is tagged with a security group through its
' ControlPermissions. The search box is the one input marked ReadWrite and required; every detail
' text box is marked ReadOnly, so the screen is one query field above a block of displayed
' results. A set of nullable ID and flag properties sits beside the controls to hold the current
' record's keys; nothing in this class assigns them.
Imports GALROREN.Common.EnumsAndIDs
Imports RalnoRo.WinForms.Common.Utilities
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Grids

Namespace Asset_Query.Editor
    ''' <summary>
    ''' Holds the header labels, buttons, search box and read-only detail boxes for the asset query
    ''' screen. Each detail box is paired with a caption label, and the pair always shares the same
    ''' security group.
    ''' </summary>
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Set once in the constructor and read-only afterwards, so the instance keeps the
        ''' configuration it was created with.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Creates every control before any property can be read. After construction, each control
        ''' property except HeaderPanelUserInfoLabel already holds an instance, so callers can use
        ''' them without null checks on those members.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' The title uses a larger 14-point font and a fixed caption. The subtitle below it
            ' uses 12 points and gets no caption here, so it stays blank until something assigns
            ' one.
            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Asset Query"
            }

            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            ' The 29-pixel height is taller than the 23 pixels used for the other controls. The
            ' ampersand in "&Close" follows the Windows access-key convention of marking the
            ' letter that follows it.
            MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' The ampersand in "Mo&ve >>" marks v as the access key. IsDataAction is set to False,
            ' unlike the default the other controls keep.
            Main_EditSalesOrderLine_StockLayerStockLocationIDButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Caption = "Mo&ve >>",
                .Name = "EditSalesOrderLine_StockLayerStockLocationID",
                .Height = 23,
                .IsDataAction = False
            }
            ' This is the only control placed in the "Assets" security group instead of "Asset
            ' Query", so permission rules for that group decide its access separately from
            ' everything else on the screen.
            Main_EditSalesOrderLine_StockLayerStockLocationIDButton.ControlPermissions.SecurityGroup = "Assets"

            ' Only this text box is flagged IsRequired. The matching label shows the asterisk that
            ' marks it as required.
            SearchTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "SearchTextBox",
                .IsRequired = True,
                .Height = 23
            }
            SearchTextBox.ControlPermissions.SecurityGroup = "Asset Query"
            ' Only this box is given ReadWrite. Every other text box below gets ReadOnly, which
            ' makes this box the single place where the user types.
            SearchTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

            ' Labels get a security group but no DesignPermissionType, unlike their text boxes.
            SearchTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Search: *"
            }
            SearchTextBox_Label.ControlPermissions.SecurityGroup = "Asset Query"

            ' This is the first of the read-only detail boxes. Each one follows the same four
            ' steps: create the box with a Name matching its property and a 23-pixel height,
            ' assign "Asset Query", set ReadOnly, then create its label in the same group.
            AssetMatchTypeNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "AssetMatchTypeNameTextBox",
                .Height = 23
            }
            AssetMatchTypeNameTextBox.ControlPermissions.SecurityGroup = "Asset Query"
            AssetMatchTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' The caption reads "Check In Status:", so use that text, not the property name, to
            ' find this field on screen.
            AssetMatchTypeNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Check In Status:"
            }
            AssetMatchTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset Query"

            AssetSerialNoTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "AssetSerialNoTextBox",
                .Height = 23
            }
            AssetSerialNoTextBox.ControlPermissions.SecurityGroup = "Asset Query"
            AssetSerialNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            AssetSerialNoTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Serial No:"
            }
            AssetSerialNoTextBox_Label.ControlPermissions.SecurityGroup = "Asset Query"

            AssetStatusNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "AssetStatusNameTextBox",
                .Height = 23
            }
            AssetStatusNameTextBox.ControlPermissions.SecurityGroup = "Asset Query"
            AssetStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            AssetStatusNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Asset Status:"
            }
            AssetStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset Query"

            CompositeOwnerClientNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "CompositeOwnerClientNameTextBox",
                .Height = 23
            }
            CompositeOwnerClientNameTextBox.ControlPermissions.SecurityGroup = "Asset Query"
            CompositeOwnerClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' The caption says the box shows either the owner or a suggested owner.
            CompositeOwnerClientNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Owner (or Suggested):"
            }
            CompositeOwnerClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset Query"

            ConsignmentClientNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "ConsignmentClientNameTextBox",
                .Height = 23
            }
            ConsignmentClientNameTextBox.ControlPermissions.SecurityGroup = "Asset Query"
            ConsignmentClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ConsignmentClientNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Consignment Client:"
            }
            ConsignmentClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset Query"

            ' Unlike the other detail boxes, this one is a numeric box typed to Int32. "d0" is the
            ' .NET integer format with no zero padding; for example, 1234 shows as 1234.
            DispatchOrderNoTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Int32) With {
                .Name = "DispatchOrderNoTextBox",
                .FormatString = "d0",
                .Height = 23
            }
            DispatchOrderNoTextBox.ControlPermissions.SecurityGroup = "Asset Query"
            DispatchOrderNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            DispatchOrderNoTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Dispatch Order No:"
            }
            DispatchOrderNoTextBox_Label.ControlPermissions.SecurityGroup = "Asset Query"

            InStockHandlingUnitStockLocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "InStockHandlingUnitStockLocationNameTextBox",
                .Height = 23
            }
            InStockHandlingUnitStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Asset Query"
            InStockHandlingUnitStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            InStockHandlingUnitStockLocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Handling Unit:"
            }
            InStockHandlingUnitStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset Query"

            InStockStockLocationFullNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "InStockStockLocationFullNameTextBox",
                .Height = 23
            }
            InStockStockLocationFullNameTextBox.ControlPermissions.SecurityGroup = "Asset Query"
            InStockStockLocationFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' The caption "Stock Item Ref & Layer:" differs from the property name, so match on
            ' the caption when locating it on screen.
            InStockStockLocationFullNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Stock Item Ref & Layer:"
            }
            InStockStockLocationFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset Query"

            InStockStockLocationStockLocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "InStockStockLocationStockLocationNameTextBox",
                .Height = 23
            }
            InStockStockLocationStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Asset Query"
            InStockStockLocationStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            InStockStockLocationStockLocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Stock Location:"
            }
            InStockStockLocationStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset Query"

            LocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "LocationNameTextBox",
                .Height = 23
            }
            LocationNameTextBox.ControlPermissions.SecurityGroup = "Asset Query"
            LocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            LocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Location:"
            }
            LocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset Query"

            ModelGroupNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "ModelGroupNameTextBox",
                .Height = 23
            }
            ModelGroupNameTextBox.ControlPermissions.SecurityGroup = "Asset Query"
            ModelGroupNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ModelGroupNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Model Group:"
            }
            ModelGroupNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset Query"

            ReturnReasonNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "ReturnReasonNameTextBox",
                .Height = 23
            }
            ReturnReasonNameTextBox.ControlPermissions.SecurityGroup = "Asset Query"
            ReturnReasonNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ReturnReasonNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Return Reason:"
            }
            ReturnReasonNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset Query"

            ' Uses the same Int32 numeric box and "d0" format as the dispatch order box. Its label
            ' reads "Consignment Order No:".
            SalesOrderNoTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Int32) With {
                .Name = "SalesOrderNoTextBox",
                .FormatString = "d0",
                .Height = 23
            }
            SalesOrderNoTextBox.ControlPermissions.SecurityGroup = "Asset Query"
            SalesOrderNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            SalesOrderNoTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Consignment Order No:"
            }
            SalesOrderNoTextBox_Label.ControlPermissions.SecurityGroup = "Asset Query"

            ' This is the last detail pair. It follows the same pattern as the others, with the
            ' box set to ReadOnly and both controls in "Asset Query".
            ServiceContractFullNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "ServiceContractFullNameTextBox",
                .Height = 23
            }
            ServiceContractFullNameTextBox.ControlPermissions.SecurityGroup = "Asset Query"
            ServiceContractFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ServiceContractFullNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Service Contract:"
            }
            ServiceContractFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset Query"
        End Sub

#Region " IFields "

        ''' <summary>
        ''' The header label and button properties form the interface region. The constructor fills
        ''' every one of them except HeaderPanelUserInfoLabel, which stays Nothing until it is
        ''' assigned from outside.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Unlike the other properties, this one is given its initial value by a property
        ''' initializer. That value is in place before the constructor body runs. Because the type
        ''' is nullable, a caller can still clear it to Nothing.
        ''' </summary>
        Public Property AppScreenID As Int32? = 4672
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property Main_EditSalesOrderLine_StockLayerStockLocationIDButton As RalnoRo.WinForms.Controls.Buttons.Button

#End Region

        ''' <summary>
        ''' None of these nullable properties is assigned in this class, so each starts as Nothing,
        ''' which is distinct from zero or False until a value is stored.
        ''' </summary>
        Public Property AssetID As Int32?
        Public Property AssetMatchTypeTrafficLightID As Int32?
        ''' <summary>
        ''' IsConveyor and IsNotConveyor are independent nullable flags. Nothing here keeps them
        ''' opposite, so they can be Nothing, equal or opposite at the same time.
        ''' </summary>
        Public Property IsConveyor As Boolean?
        Public Property IsInStock As Boolean?
        Public Property IsNotConveyor As Boolean?
        Public Property SalesOrderLineID As Int32?
        Public Property TrafficLightID As Int32?

        ''' <summary>
        ''' Every label property is declared directly before the control it captions, and the pairs
        ''' keep the same order as the constructor creates them.
        ''' </summary>
        Public Property SearchTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property SearchTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property AssetMatchTypeNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property AssetMatchTypeNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property AssetSerialNoTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property AssetSerialNoTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property AssetStatusNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property AssetStatusNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property CompositeOwnerClientNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property CompositeOwnerClientNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ConsignmentClientNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ConsignmentClientNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property DispatchOrderNoTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Integer and Int32 name the same type, so this declaration matches the
        ''' MaskedNumericTextBox(Of Int32) created in the constructor.
        ''' </summary>
        Public Property DispatchOrderNoTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property InStockHandlingUnitStockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property InStockHandlingUnitStockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property InStockStockLocationFullNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property InStockStockLocationFullNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property InStockStockLocationStockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property InStockStockLocationStockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property LocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property LocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ModelGroupNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ModelGroupNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ReturnReasonNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ReturnReasonNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property SalesOrderNoTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Typed the same way as DispatchOrderNoTextBox, so it holds an Int32 and is formatted with
        ''' "d0".
        ''' </summary>
        Public Property SalesOrderNoTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property ServiceContractFullNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ServiceContractFullNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    End Class
End Namespace
