' Builds and holds the controls and record keys for an editor screen whose title reads Pick Whole
' Stock Cage, so the screen's other classes can reach them through one object. The constructor
' creates every control except the user-info label, sets each one's caption, height and format,
' and puts all but the two header labels and the Close button into the same security group. The
' properties only hand out or replace those instances. The nullable ID properties carry keys for
' the caller and start as Nothing, while AppScreenID starts at a fixed default. The class neither
' lays out nor reads back any control.
Option Explicit On
Option Strict On

Namespace StockLocation_DispatchOrderProcessing.Editor


Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

#Region " Constructor "

    ''' <summary>
    ''' Stores the configuration and builds each control once, in order. The getters return the
    ''' backing fields directly and nothing creates a control later, so every control the screen
    ''' needs must be made here. HeaderPanelUserInfoLabel is not built, so reading it before a
    ''' caller assigns one gives Nothing.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration

        ' The title uses size 14 in white with a fixed caption. The size and colour are assigned
        ' here, so any change to the header style has to be made in this block.
        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Pick Whole Stock Cage"
        }

        ' The subtitle uses size 12 in yellow but gets no caption, so its text stays empty until a
        ' caller sets Caption on this label.
        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
            .ForeColor = System.Drawing.Color.Yellow
        }

        ' Close is the only button given no security group and no IsDataAction setting. Both main
        ' buttons are 29 high, against 23 for the create-pallet button and the field controls.
        MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
            .Name = "CancelButton",
            .Caption = "&Close",
            .Height = 29,
            .DefaultTabStop = False
        }

        ' Save is flagged as a data action and, unlike the other two buttons, gets no Name.
        MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
        }
        ' A VB object initializer can only set direct members, not nested ones such as
        ' ControlPermissions.SecurityGroup, so each group is assigned after its With block. The
        ' group name is the same literal repeated for every control, so renaming the group means
        ' changing every occurrence.
        MainSaveButton.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

        ' The create-pallet button is explicitly not a data action, in contrast to Save, and takes
        ' the 23 height used by the fields.
        Main_AddStockLocationButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
            .Caption = "Cre&ate New Dispatch Pallet",
            .Name = "AddStockLocation",
            .Height = 23,
            .IsDataAction = False
        }
        Main_AddStockLocationButton.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

        ' The pallet reference is the one field marked IsRequired, and its label carries the
        ' matching asterisk. MaxLength caps the entry at 75 characters.
        DispatchPalletStockLocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "DispatchPalletStockLocationNameTextBox",
            .IsRequired = True,
            .MaxLength = 75,
            .Height = 23
        }
        DispatchPalletStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
        ' Only this box and the suggested parent location box use PermissionType.Update. Every
        ' other text box uses PermissionType.Form, so the two sets are checked against different
        ' permission types within the same group.
        DispatchPalletStockLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Update

        DispatchPalletStockLocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Dispatch Pallet Ref: *"
        }
        DispatchPalletStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

        ' The suggested pallet reference box has no MaxLength or IsRequired, unlike the pallet
        ' reference box it sits beside.
        SuggestedDispatchPalletStockLocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "SuggestedDispatchPalletStockLocationNameTextBox",
            .Height = 23
        }
        SuggestedDispatchPalletStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
        SuggestedDispatchPalletStockLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Form
        ' Each field label is created right after its box and given the same security group, so a
        ' label and its box fall under the same permission group.
        SuggestedDispatchPalletStockLocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Suggested Dispatch Pallet Ref:"
        }
        SuggestedDispatchPalletStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

        SuggestedParentStockLocationFullNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "SuggestedParentStockLocationFullNameTextBox",
            .Height = 23
        }
        SuggestedParentStockLocationFullNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
        SuggestedParentStockLocationFullNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Update
        ' This caption is the same text as StockLocationStockLocationNameTextBox_Label's caption,
        ' so on screen the two read alike and code must tell them apart by property name.
        SuggestedParentStockLocationFullNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Stock Location:"
        }
        SuggestedParentStockLocationFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

        ' The handling-unit box gets the group and Form permission type but is the one text box
        ' built without a companion label.
        HandlingUnitStockLocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "HandlingUnitStockLocationNameTextBox",
            .Height = 23
        }
        HandlingUnitStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
        HandlingUnitStockLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Form

        ' Typed as Integer, so the box holds whole numbers only. In .NET numeric formatting, n0
        ' means group separators and no decimal places, so 1234 shows as 1,234 under an en-US
        ' culture.
        LayerCountTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {
            .Name = "LayerCountTextBox",
            .FormatString = "n0",
            .Height = 23
        }
        LayerCountTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
        LayerCountTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Form
        LayerCountTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "No of Layers:"
        }
        LayerCountTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

        ' The stock cage reference box is labelled Stock Cage Ref, although its name says stock
        ' location.
        StockLocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "StockLocationNameTextBox",
            .Height = 23
        }
        StockLocationNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
        StockLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Form
        StockLocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Stock Cage Ref:"
        }
        StockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

        ' The status box uses Form permission like the other display boxes. Its value comes from
        ' whatever a caller assigns.
        StockLocationStatusNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "StockLocationStatusNameTextBox",
            .Height = 23
        }
        StockLocationStatusNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
        StockLocationStatusNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Form
        StockLocationStatusNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Status:"
        }
        StockLocationStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

        ' The box for the cage's own stock location. Its label, built next, repeats the Stock
        ' Location caption.
        StockLocationStockLocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "StockLocationStockLocationNameTextBox",
            .Height = 23
        }
        StockLocationStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Dispatch Order Picking"
        StockLocationStockLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Form
        StockLocationStockLocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Stock Location:"
        }

        StockLocationStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

    End Sub

#End Region 

#Region " Private variables "

    ''' <summary>
    ''' Holds the configuration passed to the constructor. ReadOnly means it can be assigned only
    ''' there.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Private _HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label

    Private _HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' The only control field the constructor leaves unassigned. It is Nothing until the
    ''' HeaderPanelUserInfoLabel setter is called.
    ''' </summary>
    Private _HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Starts at 5659. Because it is nullable and writable, a caller may replace the value or clear
    ''' it to Nothing.
    ''' </summary>
    Private _AppScreenID As Integer? = 5659

    Private _MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button

    Private _MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

    Private _Main_AddStockLocationButton As RalnoRo.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' The key fields from here to TrafficLightID start as Nothing and change only through their
    ''' setters. Those setters apply no range or existence checks, so any integer or Nothing is
    ''' accepted.
    ''' </summary>
    Private _DispatchOrderID As Integer?

    Private _StockCageStockLocationID As Integer?

    Private _StockLocationID As Integer?

    Private _SuggestedDispatchPalletStockLocationID As Integer?

    Private _LocationID As Integer?

    Private _TrafficLightID As Integer?

    Private _DispatchPalletStockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Private _DispatchPalletStockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Private _SuggestedDispatchPalletStockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Private _SuggestedDispatchPalletStockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Private _SuggestedParentStockLocationFullNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Private _SuggestedParentStockLocationFullNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Private _HandlingUnitStockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Private _LayerCountTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Private _LayerCountTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)


    Private _StockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Private _StockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox


    Private _StockLocationStatusNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Private _StockLocationStatusNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Private _StockLocationStockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Private _StockLocationStockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

#End Region

#Region " Properties "

    ''' <summary>
    ''' Each property below is a plain pass-through to its backing field, with no validation or
    ''' change notice. Assigning a new control replaces the instance the constructor configured, so
    ''' the replacement comes without the caption, height and security group set above.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Get
            Return _HeaderPanelTitleLabel
        End Get
        Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
            _HeaderPanelTitleLabel = value
        End Set
    End Property

    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Get
            Return _HeaderPanelSubTitleLabel
        End Get
        Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
            _HeaderPanelSubTitleLabel = value
        End Set
    End Property

    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        Get
            Return _HeaderPanelUserInfoLabel
        End Get
        Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
            _HeaderPanelUserInfoLabel = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored value as-is, including Nothing if a caller has cleared it.
    ''' </summary>
    Public Property AppScreenID As Integer?
        Get
            Return _AppScreenID
        End Get
        Set(ByVal value As Integer?)
            _AppScreenID = value
        End Set
    End Property

    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Get
            Return _MainSaveButton
        End Get
        Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
            _MainSaveButton = value
        End Set
    End Property

    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Get
            Return _MainCancelButton
        End Get
        Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
            _MainCancelButton = value
        End Set
    End Property

    Public Property Main_AddStockLocationButton() As RalnoRo.WinForms.Controls.Buttons.Button
        Get
            Return _Main_AddStockLocationButton
        End Get
        Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
            _Main_AddStockLocationButton = value
        End Set
    End Property

    ''' <summary>
    ''' Setting Nothing is allowed and simply clears the stored key. The same holds for every ID
    ''' property that follows.
    ''' </summary>
    Public Property DispatchOrderID As Integer?
        Get
            Return _DispatchOrderID
        End Get
        Set(ByVal value As Integer?)
            _DispatchOrderID = value
        End Set
    End Property

    Public Property StockCageStockLocationID As Integer?
        Get
            Return _StockCageStockLocationID
        End Get
        Set(ByVal value As Integer?)
            _StockCageStockLocationID = value
        End Set
    End Property

    Public Property StockLocationID As Integer?
        Get
            Return _StockLocationID
        End Get
        Set(ByVal value As Integer?)
            _StockLocationID = value
        End Set
    End Property

    Public Property SuggestedDispatchPalletStockLocationID As Integer?
        Get
            Return _SuggestedDispatchPalletStockLocationID
        End Get
        Set(ByVal value As Integer?)
            _SuggestedDispatchPalletStockLocationID = value
        End Set
    End Property

    Public Property LocationID As Integer?
        Get
            Return _LocationID
        End Get
        Set(ByVal value As Integer?)
            _LocationID = value
        End Set
    End Property

    Public Property TrafficLightID As Integer?
        Get
            Return _TrafficLightID
        End Get
        Set(ByVal value As Integer?)
            _TrafficLightID = value
        End Set
    End Property

    Public Property DispatchPalletStockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Get
            Return _DispatchPalletStockLocationNameTextBox_Label
        End Get
        Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
            _DispatchPalletStockLocationNameTextBox_Label = value
        End Set
    End Property
    ''' <summary>
    ''' A replacement box here would lose IsRequired and the 75-character MaxLength unless the
    ''' caller sets them again.
    ''' </summary>
    Public Property DispatchPalletStockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Get
            Return _DispatchPalletStockLocationNameTextBox
        End Get
        Set(ByVal value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
            _DispatchPalletStockLocationNameTextBox = value
        End Set
    End Property
    Public Property SuggestedDispatchPalletStockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Get
            Return _SuggestedDispatchPalletStockLocationNameTextBox_Label
        End Get
        Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
            _SuggestedDispatchPalletStockLocationNameTextBox_Label = value
        End Set
    End Property

    Public Property SuggestedDispatchPalletStockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Get
            Return _SuggestedDispatchPalletStockLocationNameTextBox
        End Get
        Set(ByVal value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
            _SuggestedDispatchPalletStockLocationNameTextBox = value
        End Set
    End Property
    Public Property SuggestedParentStockLocationFullNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Get
            Return _SuggestedParentStockLocationFullNameTextBox_Label
        End Get
        Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
            _SuggestedParentStockLocationFullNameTextBox_Label = value
        End Set
    End Property
    Public Property SuggestedParentStockLocationFullNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Get
            Return _SuggestedParentStockLocationFullNameTextBox
        End Get
        Set(ByVal value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
            _SuggestedParentStockLocationFullNameTextBox = value
        End Set
    End Property
    Public Property HandlingUnitStockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Get
            Return _HandlingUnitStockLocationNameTextBox
        End Get
        Set(ByVal value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
            _HandlingUnitStockLocationNameTextBox = value
        End Set
    End Property
    Public Property LayerCountTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Get
            Return _LayerCountTextBox_Label
        End Get
        Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
            _LayerCountTextBox_Label = value
        End Set
    End Property
    ''' <summary>
    ''' Any replacement must be the same MaskedNumericTextBox(Of Integer) type. It also needs its n0
    ''' format set again, or the layer count may show without separators.
    ''' </summary>
    Public Property LayerCountTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Get
            Return _LayerCountTextBox
        End Get
        Set(ByVal value As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer))
            _LayerCountTextBox = value
        End Set
    End Property
    Public Property StockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Get
            Return _StockLocationNameTextBox_Label
        End Get
        Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
            _StockLocationNameTextBox_Label = value
        End Set
    End Property
    Public Property StockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Get
            Return _StockLocationNameTextBox
        End Get
        Set(ByVal value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
            _StockLocationNameTextBox = value
        End Set
    End Property
    Public Property StockLocationStatusNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Get
            Return _StockLocationStatusNameTextBox_Label
        End Get
        Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
            _StockLocationStatusNameTextBox_Label = value
        End Set
    End Property
    Public Property StockLocationStatusNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Get
            Return _StockLocationStatusNameTextBox
        End Get
        Set(ByVal value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
            _StockLocationStatusNameTextBox = value
        End Set
    End Property
    Public Property StockLocationStockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Get
            Return _StockLocationStockLocationNameTextBox_Label
        End Get
        Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
            _StockLocationStockLocationNameTextBox_Label = value
        End Set
    End Property
    ''' <summary>
    ''' The last pass-through property. Like the rest, it exposes the control's own reference rather
    ''' than its text.
    ''' </summary>
    Public Property StockLocationStockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Get
            Return _StockLocationStockLocationNameTextBox
        End Get
        Set(ByVal value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
            _StockLocationStockLocationNameTextBox = value
        End Set
    End Property

#End Region

End Class

End Namespace
