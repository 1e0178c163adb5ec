' Builds the controls of the Move Delivery Pallet editor in one constructor and exposes them as
' properties for the rest of the screen to place and read. The header gets a white title and a
' yellow subtitle, and there are Save and Close buttons. The body pairs each of four text boxes
' with a caption label. Two are required inputs of up to 75 characters, for the stock location and
' the delivery pallet, and two current-location boxes are marked Disabled at design time. All
' eight field controls and the Save button carry the same security group name.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes



Namespace StockLocation_MoveDeliveryPallet.Editor
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields
    ''' <summary>
    ''' Configuration passed to the constructor, held read-only for the life of this field set.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Property HeaderPanelTitleLabel As Label
    Property HeaderPanelSubTitleLabel As Label
    ''' <summary>
    ''' Not created in the constructor, so it stays Nothing until code outside this class assigns
    ''' it.
    ''' </summary>
    Property HeaderPanelUserInfoLabel As Label
    Property AppScreenID As Integer? = 4169
    Property MainSaveButton As Button
    Property MainCancelButton As Button
    ''' <summary>
    ''' Both start as Nothing and this class never sets them, so readers must allow for a missing
    ''' value.
    ''' </summary>
    Property StockLocationID As Integer? = Nothing
    Property StockLocationTypeName As String = Nothing


    ' Main Form Fields
    Property ParentStockLocationNameTextBox_Label As Label
    Property ParentStockLocationNameTextBox As NonMaskedTextBox
    Property StockLocationNameTextBox_Label As Label
    Property StockLocationNameTextBox As NonMaskedTextBox
    Property CurrentLocationNameTextBox_Label As Label
    Property CurrentLocationNameTextBox As NonMaskedTextBox
    Property CurrentParentStockLocationNameTextBox_Label As Label
    Property CurrentParentStockLocationNameTextBox As NonMaskedTextBox

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        HeaderPanelTitleLabel = New Label With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Move Delivery Pallet"
        }

        ' The subtitle gets only a font and a colour here; no caption is set in this class.
        HeaderPanelSubTitleLabel = New Label With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }

        ' Both buttons share height 29 and DefaultTabStop False. Only Save is marked as a data
        ' action and given a security group.
        MainCancelButton = New Button With {
            .Name = "CancelButton",
            .Caption = "&Close",
            .Height = 29,
            .DefaultTabStop = False
        }

        MainSaveButton = New Button With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
        }


        MainSaveButton.ControlPermissions.SecurityGroup = "Stock Location Move"

        ' The two input boxes are required and capped at 75 characters, and their labels end in an
        ' asterisk to match.
        ParentStockLocationNameTextBox = New NonMaskedTextBox With {
            .Name = "ParentStockLocationNameTextBox",
            .IsRequired = True,
            .MaxLength = 75,
            .Height = 23
        }
        ParentStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Location Move"
        ' Enabled here, while the two current-location boxes below get Disabled, setting the entry
        ' fields apart from the current-location fields.
        ParentStockLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

        ParentStockLocationNameTextBox_Label = New Label With {
            .Caption = "Stock Location: *"
        }
        ParentStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Location Move"

        StockLocationNameTextBox = New NonMaskedTextBox With {
            .Name = "StockLocationNameTextBox",
            .IsRequired = True,
            .MaxLength = 75,
            .Height = 23
        }
        StockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Location Move"
        StockLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

        StockLocationNameTextBox_Label = New Label With {
            .Caption = "Delivery Pallet: *"
        }

        StockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Location Move"

        ' No IsRequired or MaxLength here, unlike the two input boxes above.
        CurrentLocationNameTextBox = New NonMaskedTextBox With {
            .Name = "CurrentLocationNameTextBox",
            .Height = 23
        }
        CurrentLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Location Move"
        CurrentLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled


        CurrentLocationNameTextBox_Label = New Label With {
            .Caption = "Current Location:"
        }
        CurrentLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Location Move"

        CurrentParentStockLocationNameTextBox = New NonMaskedTextBox With {
            .Name = "CurrentParentStockLocationNameTextBox",
            .Height = 23
        }
        CurrentParentStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Location Move"
        CurrentParentStockLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled

        CurrentParentStockLocationNameTextBox_Label = New Label With {
            .Caption = "Current Stock Location:"
        }
        CurrentParentStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Location Move"

    End Sub


End Class
End Namespace
