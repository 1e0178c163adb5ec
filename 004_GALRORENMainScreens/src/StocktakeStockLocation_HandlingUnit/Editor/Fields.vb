' Builds and holds the controls for an editor screen that adds stock cages on a handling unit to a
' stocktake, together with the nullable IDs of the record being edited. The constructor creates
' every control it uses and tags each data field and its label with the "Stocktake" security
' group, so these properties are Nothing until an instance is constructed. Design permission types
' make the handling unit name and cage count display-only and leave the stocktake combo box as the
' one editable data field.
Imports RalnoRo.WinForms.Helpers
Namespace StocktakeStockLocation_HandlingUnit.Editor
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields
    Private ReadOnly _cfg As Configuration
    Sub New(configuration As Configuration)
        _cfg = configuration
        'Page Header
        Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Add Stock Cages to Stocktake"}
        ' The subtitle is created with no caption, so it shows nothing until one is assigned.
        Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        'Primary Datasource
        'Lookup Fields
        'No Display Fields
        'Control Fields
        Me.MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        'Actions
        Me.MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        ' Only Save is tied to the security group; Close gets no permissions here, so it stays
        ' outside that group's rules.
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "Stocktake"
        'Primary Data
        Me.HandlingUnitStockLocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "HandlingUnitStockLocationNameTextBox", .Height = 23}
        ' Each data control and its label share the same group so permission rules treat the pair
        ' alike.
        Me.HandlingUnitStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stocktake"
        ' ReadOnly lets the handling unit name be shown without being edited on this screen.
        Me.HandlingUnitStockLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        Me.HandlingUnitStockLocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Handling Unit:"}
        Me.HandlingUnitStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stocktake"
        ' The "n0" format shows the integer with group separators and no decimals, e.g. 1234 as
        ' "1,234" under an English culture.
        Me.StockCageCountTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "StockCageCountTextBox", .Height = 23, .FormatString = "n0"}
        Me.StockCageCountTextBox.ControlPermissions.SecurityGroup = "Stocktake"
        ' The count is shown for information and cannot be typed over.
        Me.StockCageCountTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        Me.StockCageCountTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "No of Stock Cages:"}
        Me.StockCageCountTextBox_Label.ControlPermissions.SecurityGroup = "Stocktake"

        Me.StocktakeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "StocktakeIDComboBox", .Height = 23}
        Me.StocktakeIDComboBox.ControlPermissions.SecurityGroup = "Stocktake"
        ' Edit makes the stocktake choice the field the user actually changes before saving.
        Me.StocktakeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
        Me.StocktakeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Stocktake:"}
        Me.StocktakeIDComboBox_Label.ControlPermissions.SecurityGroup = "Stocktake"

    End Sub
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
    'Lookups

    'Display Only Fields

    'Security Fields
    Public Property AppScreenID As Integer? = 5865

    'Control Fields
    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

    'Primary Datasource
    Public Property StocktakeStockLocationID As Integer? = Nothing
    ''' <summary>
    ''' These IDs start as Nothing, meaning no value has been assigned yet.
    ''' </summary>
    Public Property StocktakeTypeID As Integer? = Nothing
    Public Property HandlingUnitStockLocationID As Integer? = Nothing
    Public Property LocationID As Integer? = Nothing
    'Primary Data
    Public Property HandlingUnitStockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property HandlingUnitStockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property StockCageCountTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property StockCageCountTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)

    ''' <summary>
    ''' The "_Label" suffix pairs each caption label with the control of the same base name.
    ''' </summary>
    Public Property StocktakeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property StocktakeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

End Class
End Namespace
