' Builds and holds the controls and key values of the pick list item editor. The constructor
' creates the header labels, the Close and Save buttons, and the stock location text box with its
' label, styling each of them. It assigns the "Transfer Lists" security group to the save button,
' the text box and its label. The two nullable IDs carry the record identity that DataBinder fills
' and Main_Save sends to the data layer, while Configuration registers the controls and View
' places them.
Imports RalnoRo.WinForms.Helpers

Namespace PickListItem.Editor

    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Default screen ID that Configuration.SetIDsOfControls copies into ScreenID.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5605
        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property PickListID As Integer? = Nothing
        ''' <summary>
        ''' Nothing means a new item; Main_Save replaces it with the ID returned on success.
        ''' </summary>
        Public Property PickListItemID As Integer? = Nothing

        Public Property ItemStockLocationNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ItemStockLocationNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox


        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' The title uses 14-point white type and sits on the header panel, whose back color
            ' View takes from the application color.
            Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                                            .Font = StyleHelper.GetFont(14, False, False),
                                            .ForeColor = Color.White,
                                            .Caption = "Add Transfer Item"
                                                        }

            Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                                            .Font = StyleHelper.GetFont(12, False, False),
                                            .ForeColor = Color.Yellow
                                                        }

            Me.MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                                            .Name = "CancelButton",
                                            .Caption = "&Close",
                                            .Height = 29,
                                            .DefaultTabStop = False
                                              }

            ' Marked as a data action, unlike Close; both buttons are 29 high and have
            ' DefaultTabStop turned off.
            Me.MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                                            .IsDataAction = True,
                                            .Caption = "&Save",
                                            .Height = 29,
                                            .DefaultTabStop = False
                                        }
            Me.MainSaveButton.ControlPermissions.SecurityGroup = "Transfer Lists"

            ' Required and limited to 75 characters; DataBinder saves its Value as a string. Its
            ' height of 23 sits within the 29-high row View gives it.
            Me.ItemStockLocationNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                                                    .Name = "ItemStockLocationNameTextBox",
                                                    .IsRequired = True,
                                                    .MaxLength = 75,
                                                    .Height = 23
            }

            Me.ItemStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Transfer Lists"
            ' Only the text box gets an explicit ReadWrite design permission; the label and save
            ' button set just the security group.
            Me.ItemStockLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite

            Me.ItemStockLocationNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Transfer Item: *"}
            Me.ItemStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Transfer Lists"

        End Sub

    End Class

End Namespace
