' Builds, once per screen, the header labels, the Close and Save buttons, and two required text
' boxes for a stock cage reference and a layer. It exposes them as properties so the View can
' place them by reference. Every control is created in the constructor, so the properties hold
' controls only after New has run. The save button, both text boxes and both their labels share
' one security group, while the close button and the header labels get none.
Imports RalnoRo
Imports RalnoRo.WinForms

Namespace StockLocation_Complete.Editor
''' <summary>
''' Fields holds all the GUI fields of the screen, they can be referenced by name (e.g. config.Fields.MainSaveButton)
''' </summary>
Public Class Fields
    Implements WinForms.Interfaces.IFields

    Private ReadOnly _cfg As Configuration
    Public Property HeaderPanelTitleLabel As Controls.Labels.Label
    Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label
    Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label
    ''' <summary>
    ''' Starts at 4668 for every instance; nothing in the constructor changes it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4668

    Public Property MainSaveButton As Controls.Buttons.Button
    Public Property MainCancelButton As Controls.Buttons.Button

    Public Property StockCageStockLocationNameTextBox_Label As WinForms.Controls.Labels.Label
    Public Property StockCageStockLocationNameTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property StockLayerStockLocationNameTextBox_Label As WinForms.Controls.Labels.Label
    Public Property StockLayerStockLocationNameTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' Front panel display area at the top of the screen
        HeaderPanelTitleLabel = New Controls.Labels.Label() With {
            .Font = WinForms.Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Complete Cage Layer"
        }
        HeaderPanelSubTitleLabel = New Controls.Labels.Label() With {
            .Font = WinForms.Helpers.StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }
        ' Close gets no security group, unlike Save. Its height of 29 fits the 40-high button row
        ' in View after that row's top padding of 10, and DefaultTabStop is turned off on both
        ' buttons.
        Dim cancelBtn As New Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Close"}
        cancelBtn.Height = 29
        cancelBtn.DefaultTabStop = False
        MainCancelButton = cancelBtn
        ' Save is the only control here marked as a data action, and it shares the security group
        ' given to the text boxes and their labels.
        Dim saveBtn As New Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save"}
        saveBtn.Height = 29
        saveBtn.DefaultTabStop = False
        MainSaveButton = saveBtn
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "Stock Cage Layer Complete"
        Dim tempStockCageStockLocationNameTextBox As New Controls.TextBoxes.NonMaskedTextBox() With {.Name = "StockCageStockLocationNameTextBox"}
        ' IsRequired matches the asterisk in the label caption. The height of 23 equals the
        ' 29-high row in View minus the cell's bottom padding of 6.
        tempStockCageStockLocationNameTextBox.IsRequired = True
        tempStockCageStockLocationNameTextBox.Height = 23
        StockCageStockLocationNameTextBox = tempStockCageStockLocationNameTextBox
        Me.StockCageStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Cage Layer Complete"
        ' Design permission type View is set on both text boxes, but on neither label nor button.
        Me.StockCageStockLocationNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.View
        StockCageStockLocationNameTextBox_Label = New WinForms.Controls.Labels.Label() With {
            .Caption = "Stock Cage Ref: *"
            }
        Me.StockCageStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Cage Layer Complete"
        Dim tempStockLayerStockLocationNameTextBox As New Controls.TextBoxes.NonMaskedTextBox() With {.Name = "StockLayerStockLocationNameTextBox"}
        tempStockLayerStockLocationNameTextBox.IsRequired = True
        tempStockLayerStockLocationNameTextBox.Height = 23
        StockLayerStockLocationNameTextBox = tempStockLayerStockLocationNameTextBox
        Me.StockLayerStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Cage Layer Complete"
        Me.StockLayerStockLocationNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.View
        StockLayerStockLocationNameTextBox_Label = New WinForms.Controls.Labels.Label() With {
            .Caption = "Layer: *"
        }
        Me.StockLayerStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Cage Layer Complete"
    End Sub
End Class

End Namespace
