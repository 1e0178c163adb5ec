' Creates and holds the controls and identifiers for the screen that adds an unexpected transfer
' item. The View reads these controls through the configuration's Fields and places them in its
' layout. The constructor builds the header labels, both buttons, and the item text box with its
' label. HeaderPanelUserInfoLabel and the three ID and flag properties are not set here and are
' left for callers.
Imports RalnoRo
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces

Namespace PickListItem_Unexpected.Editor
    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

#Region "** General "

        Public Property HeaderPanelTitleLabel As Label

        Public Property HeaderPanelSubTitleLabel As Label

        Public Property HeaderPanelUserInfoLabel As Label

        Public Property AppScreenID As Integer? = 5612

        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button

#End Region

        ''' <summary>
        ''' All three start as Nothing, so a caller that never sets them reads Nothing rather than
        ''' False or zero.
        ''' </summary>
        Public Property IsUnexpected As Boolean? = Nothing
        Public Property PickListID As Integer? = Nothing
        Public Property PickListItemID As Integer? = Nothing

        Public Sub New(configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                                       .ForeColor = Color.White,
                                       .Caption = "Add Unexpected Transfer Item"}


            ' No caption is set, so the subtitle stays blank until other code assigns one.
            HeaderPanelSubTitleLabel = New Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                                          .ForeColor = Color.Yellow
                                          }

            MainCancelButton = New Button With {.Name = "CancelButton",
                                         .Height = 29,
                                         .Caption = "&Close",
                                         .DefaultTabStop = False}

            ' Only Save is marked as a data action; Close is not.
            MainSaveButton = New Button With {.Height = 29,
                                         .Caption = "&Save",
                                         .IsDataAction = True,
                                         .DefaultTabStop = False}
            ' Save, the item text box and its label all use the "Transfer Lists" security group,
            ' so renaming the group means changing all three.
            MainSaveButton.ControlPermissions.SecurityGroup = "Transfer Lists"


            ' The text box is required and holds at most 75 characters. The trailing asterisk in
            ' the label caption matches IsRequired, so change the two together.
            ItemStockLocationNameTextBox = New NonMaskedTextBox With {.Name = "ItemStockLocationNameTextBox",
                                           .IsRequired = True,
                                           .Height = 23,
                                           .MaxLength = 75}
            ItemStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Transfer Lists"

            ' Of the controls set up here, only the text box also gets the user location groups
            ' design permission type.
            ItemStockLocationNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.UserLocationGroups

            ItemStockLocationNameTextBox_Label = New Label With {.Caption = "Transfer Item: *"}
            ItemStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Transfer Lists"

        End Sub

        ''' <summary>
        ''' This property is assigned in the constructor above even though it is declared after it;
        ''' the order of members in a class does not matter for that.
        ''' </summary>
        Public Property ItemStockLocationNameTextBox_Label As Label

        Public Property ItemStockLocationNameTextBox As NonMaskedTextBox

    End Class

End Namespace
