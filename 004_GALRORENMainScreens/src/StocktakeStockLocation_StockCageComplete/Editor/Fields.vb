' Builds and holds the controls and data values for a screen that completes a stock cage within a
' stocktake location. The constructor stores the configuration it is given and creates the header
' labels, the Close and Save buttons, a multi-line summary text box and a yes/no combo box, each
' with its own label. Every action and entry control, and both field labels, share one security
' group, so a single permission set governs the screen's editable parts.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace StocktakeStockLocation_StockCageComplete.Editor

Public Class Fields
    Implements IFields

#Region "Configuration"

    ''' <summary>
    ''' Set once in the constructor; ReadOnly stops it from being replaced later.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region "Property Declarations"

#Region "Header Controls"

    Public Property HeaderPanelTitleLabel() As Label
    Public Property HeaderPanelSubTitleLabel() As Label
    Public Property HeaderPanelUserInfoLabel() As Label

#End Region

#Region "Layout"

    Public Property AppScreenID As Integer? = 5817

#End Region

#Region "Main Action Controls"

    Public Property MainSaveButton() As Button
    Public Property MainCancelButton() As Button

#End Region

#Region "Data Properties"
    ''' <summary>
    ''' Nullable so that Nothing (not yet loaded) stays distinct from False or zero; the counts
    ''' below follow the same rule.
    ''' </summary>
    Public Property HasPending As Boolean? = Nothing
    Public Property IsAssetAudit As Boolean? = Nothing
    Public Property IsDispatchPalletAssetWithReSort As Boolean? = Nothing
    Public Property StockLocationName As String = Nothing
    Public Property StocktakeStockLocationID As Integer? = Nothing
    Public Property PendingCount As Integer? = Nothing
    Public Property PendingInAssetAuditCount As Integer? = Nothing
    Public Property PendingInvalidAssetCount As Integer? = Nothing
#End Region

#Region "Child Screen"

    Public Property WarningMessageTextBox_Label As Label
    Public Property WarningMessageTextBox As NonMaskedTextBox

    Public Property YNAnswerIDComboBox_Label As Label
    Public Property YNAnswerIDComboBox As ComboBox

#End Region

#End Region

#Region "Constructor"

    Public Sub New(configuration As Configuration)

        _cfg = configuration

        ' The title caption is fixed here, while the subtitle gets only its font and yellow colour
        ' and no text.
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Complete Stock Item"}
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

        ' Kept out of the default tab order, like Save; the ampersand marks C as the access key.
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        ' Only this button is flagged as a data action, and it also shares the security group of
        ' the entry controls.
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Stocktake Complete"

        WarningMessageTextBox = New NonMaskedTextBox With {.Name = "WarningMessageTextBox", .IsMultiLine = True, .Height = 23}
        WarningMessageTextBox.ControlPermissions.SecurityGroup = "Stocktake Complete"
        ' The summary box uses BlockIfNotEnabled, while the combo box below uses BlockIfInvisible,
        ' so the two react to the same group differently.
        WarningMessageTextBox.ControlPermissions.DesignPermissionType = PermissionType.BlockIfNotEnabled
        WarningMessageTextBox_Label = New Label With {.Caption = "Stock Cage Summary:"}
        WarningMessageTextBox_Label.ControlPermissions.SecurityGroup = "Stocktake Complete"

        YNAnswerIDComboBox = New ComboBox With {.Name = "YNAnswerIDComboBox", .Height = 23}
        YNAnswerIDComboBox.ControlPermissions.SecurityGroup = "Stocktake Complete"
        YNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.BlockIfInvisible
        YNAnswerIDComboBox_Label = New Label With {.Caption = "Mark Pending Assets As Missing?:"}
        YNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "Stocktake Complete"

    End Sub

#End Region

End Class
End Namespace
