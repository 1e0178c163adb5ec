' Holds the state and control references for an asset details screen as auto-implemented
' properties with no logic of their own. The first group holds nullable flags and IDs, where
' Nothing stays distinct from False or zero, so an unset value can be told apart from a real one.
' The second group holds label and input-control references, mostly in pairs where the _Label
' property comes just before the control it captions. The last group holds grid references.
' Nothing in this code assigns any property, so each reads Nothing until a caller or initializer
' sets it.
Namespace Asset.Details

    Partial Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' A value of Nothing means no handling unit location is recorded, which is not the same as
        ''' a location with ID 0.
        ''' </summary>
        Public Property HandlingUnitStockLocationID As Integer?
        Public Property HasDispatchedSalesOrderLine As Boolean?
        ''' <summary>
        ''' Each Boolean? has three states. A VB If test treats Nothing as False, and Not applied to
        ''' Nothing gives Nothing, so both If IsAllInStock and If Not IsAllInStock skip their branch
        ''' while the flag is unset.
        ''' </summary>
        Public Property IsAllInStock As Boolean?
        Public Property IsConveyor As Boolean?
        Public Property IsDestroyed As Boolean?
        Public Property IsDestructionApproved As Boolean?
        Public Property IsDestructionLocked As Boolean?
        Public Property IsInHandlingUnit As Boolean?
        ''' <summary>
        ''' Stored separately from IsConveyor. Nothing here keeps the two opposite, so both can be
        ''' Nothing, or even both True, unless callers always set them together.
        ''' </summary>
        Public Property IsNotConveyor As Boolean?

        ''' <summary>
        ''' These Prev IDs are plain values. No code in this class updates them when
        ''' AssetModelIDComboBox, BadgeClientIDComboBox or LabelClientIDComboBox change, so any
        ''' comparison against the current selection is up to the caller.
        ''' </summary>
        Public Property PrevAssetModelID As Integer?
        Public Property PrevBadgeClientID As Integer?
        Public Property PrevLabelClientID As Integer?
        Public Property SalesOrderLineID As Integer?
        Public Property ServiceContractID As Integer?
        Public Property StockCageStockLocationID As Integer?

        ''' <summary>
        ''' Two independent IDs. This class does not derive one from the other or check that they
        ''' agree.
        ''' </summary>
        Public Property TrafficLightID As Integer?
        Public Property WorkflowTypeTrafficLightID As Integer?

        Public Property HasModuleSerialNo As Boolean?
        ''' <summary>
        ''' SalesOrderID is kept apart from the number shown in SalesOrderNoTextBox. Setting one
        ''' does not change the other.
        ''' </summary>
        Public Property SalesOrderID As Integer?

        ' Labels and textboxes

        Public Property CurrentConsignment_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' From here each input control is declared with a companion _Label property, so a control
        ''' and its caption can be enabled, hidden or moved together by name.
        ''' </summary>
        Public Property AssetMatchTypeNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property AssetMatchTypeNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property AssetSerialNoTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property AssetSerialNoTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property AssetStatusNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property AssetStatusNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property AssetTypeNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property AssetTypeNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property BadgeClientIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property BadgeClientIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Property CompositeDeliveryDateTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The Date? type argument lets this box stand for a blank delivery date as Nothing rather
        ''' than as a default date.
        ''' </summary>
        Public Property CompositeDeliveryDateTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)

        Public Property ConsignmentClientNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ConsignmentClientNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property ConveyorStockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ConveyorStockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property CriticalFailureCategoryNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property CriticalFailureCategoryNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property DispatchLayerStockLocationFullNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property DispatchLayerStockLocationFullNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property HandlingUnitStockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HandlingUnitStockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property LabelClientIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property LabelClientIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Property LocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property LocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property ManufacturerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ManufacturerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Property ManufacturerSerialNoTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ManufacturerSerialNoTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property ManufactureYearComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ManufactureYearComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Property ModelGroupNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ModelGroupNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property ModuleSerialNoTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ModuleSerialNoTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property OwnerClientNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property OwnerClientNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property SalesOrderNoTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' The type argument is plain Integer, not Integer? as on SalesOrderID. How a blank entry
        ''' is represented therefore depends on the control, not on a Nothing value.
        ''' </summary>
        Public Property SalesOrderNoTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)

        Public Property ServiceContractNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ServiceContractNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property StockLayerStockLocationFullNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property StockLayerStockLocationFullNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        ''' <summary>
        ''' Unlike its neighbours, this text box has no _Label property declared alongside it.
        ''' </summary>
        Public Property StockLocationStockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property SuggestedOwnerClientNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property SuggestedOwnerClientNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property WorkflowTypeNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property WorkflowTypeNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        ''' <summary>
        ''' Declared after the workflow pair rather than in name order. Position has no effect,
        ''' since these are independent properties.
        ''' </summary>
        Public Property AssetModelIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property AssetModelIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        ' Grids
        Public Property SalesOrderLine_ByAssetIDGrid As RalnoRo.WinForms.Controls.Grids.Grid
        ''' <summary>
        ''' The grid properties hold references only. This class does not create, fill or bind them,
        ''' so a grid stays Nothing until it is assigned.
        ''' </summary>
        Public Property SalesOrderLine_AuditTrailGrid As RalnoRo.WinForms.Controls.Grids.Grid
        Public Property MovementGrid As RalnoRo.WinForms.Controls.Grids.Grid
        Public Property AssetStorageGrid As RalnoRo.WinForms.Controls.Grids.Grid
    End Class
End Namespace
