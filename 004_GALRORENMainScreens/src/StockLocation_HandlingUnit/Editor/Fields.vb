' Builds and exposes the controls of an editor screen for adding a batch of handling units: header
' labels, Save and Close buttons, an internal-use check box, a handling unit count box, and name
' boxes for the consignment client, location and parent stock location. The constructor creates
' each control once, with its caption, size and permission settings, and callers reach the
' controls through the public properties. Those properties stay writable, so a caller can swap in
' a different control later. Apart from the header labels and the Close button, every control
' created here belongs to the Handling Units security group. The nullable ID properties start as
' Nothing, and HeaderPanelUserInfoLabel is not created here, so it stays Nothing until something
' assigns it.
Namespace StockLocation_HandlingUnit.Editor

''' <summary>
''' Implements IFields, so these controls can be handed to code that works through that interface.
''' </summary>
Public Class Fields : Implements RalnoRo.WinForms.Interfaces.IFields
  
  ''' <summary>
  ''' Configuration given to the constructor, held unchanged for the life of the instance.
  ''' </summary>
  Private ReadOnly _cfg As Configuration


#Region " Constructors "

  ''' <summary>
  ''' Stores the configuration first, then builds each control in turn. Permission settings come
  ''' after each object initialiser because ControlPermissions is set on the control once it has
  ''' been created.
  ''' </summary>
  Public Sub New(ByVal configuration As Configuration)

    _cfg = configuration

    ' Every instance gets the same title caption, drawn in white at size 14 from the shared style
    ' helper.
    HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
      .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
      .ForeColor = Color.White,
      .Caption = "Batch Add Handling Units"}

    ' No caption is set, so the subtitle shows nothing until its text is assigned after
    ' construction.
    HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
      .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
      .ForeColor = Color.Yellow}

    ' Kept out of the default tab order, and given no security group here, unlike Save.
    MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
      .Name = "CancelButton",
      .Caption = "&Close",
      .Height = 29,
      .DefaultTabStop = False}

    ' Only Save is flagged as a data action; both buttons share the 29-pixel height.
    MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
      .IsDataAction = True,
      .Caption = "&Save",
      .Height = 29,
      .DefaultTabStop = False}
    MainSaveButton.ControlPermissions.SecurityGroup = "Handling Units"

    IsInternalCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {
      .Name = "IsInternalCheckBox", .Height = 23}
    IsInternalCheckBox.ControlPermissions.SecurityGroup = "Handling Units"
    ' View design permission, shared with the three name boxes; the count box is the only input
    ' given Edit.
    IsInternalCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.View

    IsInternalCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
      .Caption = "Internal Use Only?:"}
    IsInternalCheckBox_Label.ControlPermissions.SecurityGroup = "Handling Units"

    ' The value range is 0 to 2,000,000,000, with at most nine typed characters. Format n0 shows
    ' group separators and no decimals, so 1500 appears as 1,500 under a culture that groups with
    ' commas.
    HandlingUnitCountTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {
      .Name = "HandlingUnitCountTextBox", .MinValue = 0, .MaxValue = 2000000000, .MaxLength = 9, .FormatString = "n0", .Height = 23}
    HandlingUnitCountTextBox.ControlPermissions.SecurityGroup = "Handling Units"
    ' Edit design permission: of the five inputs built here, this is the only one that is not
    ' View.
    HandlingUnitCountTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit

    ' Labels get the security group but no design permission type, as with every label in this
    ' constructor.
    HandlingUnitCountTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
      .Caption = "No of Handling Units:"}
    HandlingUnitCountTextBox_Label.ControlPermissions.SecurityGroup = "Handling Units"

    ' The name boxes are plain unmasked text boxes, each 23 pixels high like the check box and the
    ' count box.
    ConsignmentClientNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
      .Name = "ConsignmentClientNameTextBox",
      .Height = 23}
    ConsignmentClientNameTextBox.ControlPermissions.SecurityGroup = "Handling Units"
    ConsignmentClientNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.View

    ConsignmentClientNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
      .Caption = "Consignment Client:"}
    ConsignmentClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Handling Units"

    LocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
      .Name = "LocationNameTextBox",
      .Height = 23}
    LocationNameTextBox.ControlPermissions.SecurityGroup = "Handling Units"
    LocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.View

    LocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
      .Caption = "Location:"}
    LocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Handling Units"

    ParentStockLocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
      .Name = "ParentStockLocationNameTextBox",
      .Height = 23}
    ParentStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Handling Units"
    ParentStockLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.View

    ParentStockLocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
      .Caption = "Stock Location:"}
    ParentStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Handling Units"

  End Sub

#End Region


#Region " Header Panel Controls "

  ' <auto-method-insert type="public" property="HeaderPanelTitleLabel as RalnoRo.WinForms.Controls.Labels.Label" readonly="No" />
  Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label

  ' <auto-method-insert type="public" property="HeaderPanelSubTitleLabel as RalnoRo.WinForms.Controls.Labels.Label" readonly="No" />
  Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
  

  ' <auto-method-insert type="public" property="HeaderPanelUserInfoLabel as RalnoRo.WinForms.Controls.Labels.Label" readonly="No" />
  Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

#End Region

#Region " Screen Permissions "

  ' <auto-method-insert type="public" property="AppScreenID as Integer?" readonly="No" />
  Public Property AppScreenID As Integer? = 5559


#End Region

#Region " Main Toolbar Controls "

  ''' <summary>
  ''' Built in the constructor with IsDataAction and the Handling Units security group. Because the
  ''' property is writable, a replacement button carries neither setting unless the caller applies
  ''' them.
  ''' </summary>
  Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button

  Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button


#End Region

  ' <auto-method-insert type="public" property="ConsignmentClientID as Integer?" readonly="No" />
  Public Property ConsignmentClientID As Integer? = Nothing

  ' <auto-method-insert type="public" property="HandlingUnitStockLocationID as Integer?" readonly="No" />
  Public Property HandlingUnitStockLocationID As Integer? = Nothing

  ' <auto-method-insert type="public" property="LocationID as Integer?" readonly="No" />
  Public Property LocationID As Integer? = Nothing

  ' <auto-method-insert type="public" property="ParentStockLocationID as Integer?" readonly="No" />
  Public Property ParentStockLocationID As Integer? = Nothing

  ' <auto-method-insert type="public" property="StockLocationID as Integer?" readonly="No" />
  Public Property StockLocationID As Integer? = Nothing

#Region " Main Body Controls "

#Region "     Default Details Filter Panel "

  ' <auto-method-insert type="public" property="IsInternalCheckBox_Label as RalnoRo.WinForms.Controls.Labels.Label" readonly="No" />
  Public Property IsInternalCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label

  ' <auto-method-insert type="public" property="IsInternalCheckBox as RalnoRo.WinForms.Controls.CheckBoxes.CheckBox" readonly="No" />
  Public Property IsInternalCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox


#End Region

#Region "     Panel "

  ' <auto-method-insert type="public" property="HandlingUnitCountTextBox_Label as RalnoRo.WinForms.Controls.Labels.Label" readonly="No" />
  Public Property HandlingUnitCountTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

  ' <auto-method-insert type="public" property="HandlingUnitCountTextBox as RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(of Integer)" readonly="No" />
  Public Property HandlingUnitCountTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)

  ' <auto-method-insert type="public" property="ConsignmentClientNameTextBox_Label as RalnoRo.WinForms.Controls.Labels.Label" readonly="No" />
  Public Property ConsignmentClientNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

  ' <auto-method-insert type="public" property="ConsignmentClientNameTextBox as RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox" readonly="No" />
  Public Property ConsignmentClientNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

  ' <auto-method-insert type="public" property="LocationNameTextBox_Label as RalnoRo.WinForms.Controls.Labels.Label" readonly="No" />
  Public Property LocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

  ' <auto-method-insert type="public" property="LocationNameTextBox as RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox" readonly="No" />
  Public Property LocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox


  ' <auto-method-insert type="public" property="ParentStockLocationNameTextBox_Label as RalnoRo.WinForms.Controls.Labels.Label" readonly="No" />
  Public Property ParentStockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

  ' <auto-method-insert type="public" property="ParentStockLocationNameTextBox as RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox" readonly="No" />
  Public Property ParentStockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

#End Region

#End Region


End Class


End Namespace
