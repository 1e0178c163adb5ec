' Holds the controls for the screen that moves a stock item to a new stock location or handling
' unit, along with a few ID values. The constructor creates the controls in one pass. It gives
' every field label, every text box and the save button the same "Stock Location Move" security
' group. Each text box gets a design permission: REQUIRED for the two editable inputs, and
' READONLY for the four boxes that show the item type and its expected handling unit, location and
' stock location. The configuration is kept in a read-only field. HeaderPanelUserInfoLabel,
' StockLocationID and StockLocationTypeID stay Nothing after construction.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces


Namespace StockLocation_Move.Editor
    Public Class Fields
        Implements IFields
        ''' <summary>
        ''' Assigned once in the constructor and cannot be replaced afterwards, because it is
        ''' ReadOnly.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Nullable, so it can be cleared. Each new instance starts at 6037.
        ''' </summary>
        Public Property AppScreenID As Integer? = 6037

        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' The constructor leaves both IDs unset, so they only hold values if something assigns
        ''' them after construction.
        ''' </summary>
        Public Property StockLocationID As Integer? = Nothing
        Public Property StockLocationTypeID As Integer? = Nothing

        Public Property ParentStockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ParentStockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property StockLocationTypeNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property StockLocationTypeNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property CurrentHandlingUnitStockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property CurrentHandlingUnitStockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property CurrentLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property CurrentLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property CurrentStockLocationStockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property CurrentStockLocationStockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property StockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property StockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox


        Public Sub New(configuration As Configuration)

            _cfg = configuration

            ' The title gets a fixed caption at size 14. The size-12 subtitle is created without a
            ' caption, so its text has to be set elsewhere. Neither header label gets a security
            ' group.
            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Move Stock Item"}
            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}

            '------ Main Buttons --------------------------------------------------------------------------------------------------------        
            MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            ' Only the save button is marked IsDataAction and placed in the security group.
            ' Neither button is a default tab stop, and both use height 29, where the text boxes
            ' use 23.
            MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "Stock Location Move"

            '------ Main Fields ----------------------------------------------------------------------------------------------------------
            ParentStockLocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "ParentStockLocationNameTextBox",
                .IsRequired = True,
                .MaxLength = 75,
                .Height = 23
            }
            ParentStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Location Move"
            ' The REQUIRED design permission matches IsRequired set above. Changing one without
            ' the other leaves the control's validation and its permission out of step.
            ParentStockLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.REQUIRED
            ' The caption says the new parent can be either a stock location or a handling unit,
            ' so this one box covers both targets.
            ParentStockLocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "New Stock Location / Handling Unit: *"
            }
            ParentStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Location Move"


            ' This box and the three "Expected" boxes below have no IsRequired flag and no
            ' MaxLength, and their design permission is READONLY. They show values rather than
            ' take input.
            StockLocationTypeNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "StockLocationTypeNameTextBox",
                .Height = 23
            }
            StockLocationTypeNameTextBox.ControlPermissions.SecurityGroup = "Stock Location Move"
            ' READONLY rather than REQUIRED, which matches the missing IsRequired flag and length
            ' limit on this box.
            StockLocationTypeNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.READONLY
            StockLocationTypeNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Stock Item Type:"
            }
            StockLocationTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Location Move"

            ' Shows the handling unit the item is expected to be in. It is set up the same way as
            ' the type box: read-only, height 23, same security group.
            CurrentHandlingUnitStockLocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "CurrentHandlingUnitStockLocationNameTextBox",
                .Height = 23
            }
            CurrentHandlingUnitStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Location Move"
            CurrentHandlingUnitStockLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.READONLY
            CurrentHandlingUnitStockLocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Expected Handling Unit:"
            }
            CurrentHandlingUnitStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Location Move"

            ' Shows the expected location. Configured like the other read-only boxes.
            CurrentLocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "CurrentLocationNameTextBox",
                .Height = 23
            }
            CurrentLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Location Move"
            CurrentLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.READONLY
            CurrentLocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Expected Location:"
            }
            CurrentLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Location Move"


            ' Shows the expected stock location. Configured like the other read-only boxes.
            CurrentStockLocationStockLocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "CurrentStockLocationStockLocationNameTextBox",
                .Height = 23
            }
            CurrentStockLocationStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Location Move"
            CurrentStockLocationStockLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.READONLY
            CurrentStockLocationStockLocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Expected Stock Location:"
            }
            CurrentStockLocationStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Location Move"

            ' The second required input, for the stock item reference. It uses the same IsRequired
            ' flag, 75-character limit and REQUIRED permission as the parent name box.
            StockLocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "StockLocationNameTextBox",
                .IsRequired = True,
                .MaxLength = 75,
                .Height = 23
            }
            StockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Location Move"
            StockLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.REQUIRED
            ' The trailing "*" in the caption matches the IsRequired setting above, the same as on
            ' the parent name label.
            StockLocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Stock Item Ref: *"
            }
            StockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Location Move"
        End Sub

    End Class

End Namespace
