' Builds every control of the address editor screen in its constructor and exposes each one
' through a property, so a caller can read them once the object exists. It makes header labels,
' the Close, Save, Delete and Map buttons, and a caption label and text box for each part of the
' address. No layout or form placement happens here; the properties only hold configured
' instances. Each address text box, its label and the Save, Delete and Map buttons are put in the
' "Clients" security group. The Close button and the header labels get no group.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security

Namespace Address.Editor

    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Configuration given to the constructor; it is stored here and not read anywhere else in
        ''' this class.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region " Main Screen fields "

        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label
        ''' <summary>
        ''' Screen identifier that defaults to 4037; being a nullable Integer, a caller can also
        ''' clear it to Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4037

#End Region

        ' Main action buttons
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property MainDeleteButton As Button
        ''' <summary>
        ''' Unlike Save and Delete, this button has IsDataAction False and a height of 23, matching
        ''' the text boxes rather than the 29 of the main buttons.
        ''' </summary>
        Public Property Main_ExtPostcodeMapButton As Button

        ' Form specific fields or vars
        Public Property AddressID As Integer? = Nothing
        ''' <summary>
        ''' Starts as Nothing and no code in this class sets it, so anything reading it must handle
        ''' the empty case.
        ''' </summary>
        Public Property PostcodeUrl As String = Nothing

        ' Main tab fields
        Public Property Address1TextBox_Label As Label
        Public Property Address1TextBox As NonMaskedTextBox

        Public Property Address2TextBox_Label As Label
        Public Property Address2TextBox As NonMaskedTextBox

        Public Property Address3TextBox_Label As Label
        Public Property Address3TextBox As NonMaskedTextBox

        Public Property CountyTextBox_Label As Label
        Public Property CountyTextBox As NonMaskedTextBox

        Public Property PostCodeTextBox_Label As Label
        Public Property PostCodeTextBox As NonMaskedTextBox

        Public Property TownTextBox_Label As Label
        Public Property TownTextBox As NonMaskedTextBox


        ''' <summary>
        ''' Assigns every control property in one pass; until this runs the properties are Nothing,
        ''' so no control exists before construction.
        ''' </summary>
        Sub New(configuration As Configuration)
            _cfg = configuration

            ' Main Panel
            ' HeaderPanelTitleLabel
            HeaderPanelTitleLabel = New Label() With {
                                        .Font = StyleHelper.GetFont(14.0F, False, False),
                                        .ForeColor = Color.White,
                                        .Caption = "Address"
                                        }

            ' HeaderPanelSubTitleLabel
            HeaderPanelSubTitleLabel = New Label() With {
                                        .Font = StyleHelper.GetFont(12.0F, False, False),
                                        .ForeColor = Color.Yellow
                                        }

            ' CancelButton
            Dim tmpMainCancelButton As New Button With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
                }

            ' Of the three main buttons only Close is given a Name, and it is the only one not
            ' placed in the Clients security group.
            MainCancelButton = tmpMainCancelButton

            ' SaveButton
            Dim tmpMainSaveButton As New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
                }
            MainSaveButton = tmpMainSaveButton
            ' Set after the With block because it changes a member of the nested
            ' ControlPermissions object, which the object initializer cannot reach.
            MainSaveButton.ControlPermissions.SecurityGroup = "Clients"

            ' DeleteButton
            Dim tmpMainDeleteButton As New Button With {
                .IsDataAction = True,
                .Caption = "&Delete",
                .Height = 29,
                .DefaultTabStop = False
                }
            MainDeleteButton = tmpMainDeleteButton
            MainDeleteButton.ControlPermissions.SecurityGroup = "Clients"

            ' External Postcode Map button
            Main_ExtPostcodeMapButton = New Button() With {.Caption = "M&ap", .Name = "ExtPostcodeMap", .Height = 23, .IsDataAction = False}
            Main_ExtPostcodeMapButton.ControlPermissions.SecurityGroup = "Clients"

            ' Main Panel Fields

            ' Address1TextBox and Label
            Address1TextBox = New NonMaskedTextBox() With {
                                    .Name = "Address1TextBox",
                                    .IsRequired = True,
                                    .MaxLength = 100,
                                    .Height = 23
                                }
            Address1TextBox.ControlPermissions.SecurityGroup = "Clients"
            Address1TextBox.ControlPermissions.DesignPermissionType = PermissionType.Required
            Address1TextBox_Label = New Label() With {.Caption = "Address Line 1: *"}
            Address1TextBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' Address2TextBox and Label
            Address2TextBox = New NonMaskedTextBox() With {
                                    .Name = "Address2TextBox",
                                    .MaxLength = 100,
                                    .Height = 23
                                }
            Address2TextBox.ControlPermissions.SecurityGroup = "Clients"
            ' No IsRequired here, so this line stays optional, yet it gets the same Required
            ' design permission as the mandatory lines.
            Address2TextBox.ControlPermissions.DesignPermissionType = PermissionType.Required
            Address2TextBox_Label = New Label() With {.Caption = "Address Line 2:"}
            Address2TextBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' Address3TextBox and Label
            Address3TextBox = New NonMaskedTextBox() With {
                                    .Name = "Address3TextBox",
                                    .MaxLength = 100,
                                    .Height = 23
                                }
            Address3TextBox.ControlPermissions.SecurityGroup = "Clients"
            Address3TextBox.ControlPermissions.DesignPermissionType = PermissionType.Required
            Address3TextBox_Label = New Label() With {.Caption = "Address Line 3:"}
            Address3TextBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' CountyTextBox and Label
            CountyTextBox = New NonMaskedTextBox() With {
                                    .Name = "CountyTextBox",
                                    .MaxLength = 50,
                                    .Height = 23
                                }
            ' County and Town allow 50 characters, half the 100 given to each address line.
            CountyTextBox.ControlPermissions.SecurityGroup = "Clients"
            CountyTextBox.ControlPermissions.DesignPermissionType = PermissionType.Required
            CountyTextBox_Label = New Label() With {.Caption = "County / State:"}
            CountyTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' PostCodeTextBox and Label
            PostCodeTextBox = New NonMaskedTextBox() With {
                                    .Name = "PostCodeTextBox",
                                    .MaxLength = 10,
                                    .Height = 23
                                }
            ' Postcode has the smallest MaxLength of the editor's text boxes, at 10.
            PostCodeTextBox.ControlPermissions.SecurityGroup = "Clients"
            PostCodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.Required
            PostCodeTextBox_Label = New Label() With {.Caption = "Postcode:"}
            PostCodeTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

            ' TownTextBox and Label
            TownTextBox = New NonMaskedTextBox() With {
                                    .Name = "TownTextBox",
                                    .IsRequired = True,
                                    .MaxLength = 50,
                                    .Height = 23
                                }
            TownTextBox.ControlPermissions.SecurityGroup = "Clients"
            TownTextBox.ControlPermissions.DesignPermissionType = PermissionType.Required
            TownTextBox_Label = New Label() With {.Caption = "Town / City: *"}
            TownTextBox_Label.ControlPermissions.SecurityGroup = "Clients"


        End Sub

    End Class

End Namespace
