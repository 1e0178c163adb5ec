' Builds and holds the controls and key values of the asset pre-check-in editor. The constructor
' creates each header label, button, input and caption label with its font, size and caption. It
' puts every input, every caption label and the save button into the same security group.
' Configuration, DataBinder and Controller then use these properties to fill, save and wire
' events. AssetPreCheckInID and ConsignmentClientID are plain values with no control, and a
' Nothing AssetPreCheckInID means a new record.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace AssetPreCheckIn.Editor
    Public Class Fields
        Implements IFields
        Private ReadOnly _cfg As Configuration

#Region "Initialise Fields for Config - normally auto-generated"

        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' The title has fixed text and the subtitle below has no caption;
            ' HeaderPanelUserInfoLabel is not created in this constructor, so it stays Nothing
            ' here.
            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14.0F, False, False),
                .ForeColor = System.Drawing.Color.White,
                .Caption = "Add Packet"
            }

            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12.0F, False, False),
                .ForeColor = System.Drawing.Color.Yellow
            }

            ' The control is named CancelButton, not MainCancelButton, so any lookup by control
            ' name must use that name.
            MainCancelButton = New Button With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' Unlike Close, Save is marked IsDataAction and is given a security group.
            MainSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            Me.MainSaveButton.ControlPermissions.SecurityGroup = "Asset Pre Check In"

            ReturnReasonIDComboBox = New ComboBox With {
                .Name = "ReturnReasonIDComboBox",
                .IsRequired = True,
                .Height = 23
            }
            Me.ReturnReasonIDComboBox.ControlPermissions.SecurityGroup = "Asset Pre Check In"
            ' Both required inputs get a ReadOnly design permission, while the client-name box
            ' below gets WriteAllow.
            Me.ReturnReasonIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ReturnReasonIDComboBox_Label = New Label With {
                .Caption = "Return Reason: *"
            }
            Me.ReturnReasonIDComboBox_Label.ControlPermissions.SecurityGroup = "Asset Pre Check In"

            ' IsRequired matches the asterisk in the caption label below, and MaxLength limits the
            ' code to 28 characters.
            TrackingCodeTextBox = New NonMaskedTextBox With {
                .Name = "TrackingCodeTextBox",
                .IsRequired = True,
                .MaxLength = 28,
                .Height = 23
            }
            Me.TrackingCodeTextBox.ControlPermissions.SecurityGroup = "Asset Pre Check In"
            Me.TrackingCodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            TrackingCodeTextBox_Label = New Label With {
                .Caption = "Tracking Code: *"
            }
            Me.TrackingCodeTextBox_Label.ControlPermissions.SecurityGroup = "Asset Pre Check In"

            ' Not required and its caption has no asterisk; DataBinder fills it from the record or
            ' from a client lookup, and Main_Save does not send it.
            ConsignmentClientNameTextBox = New NonMaskedTextBox With {
                .Name = "ConsignmentClientNameTextBox",
                .Height = 23
            }
            Me.ConsignmentClientNameTextBox.ControlPermissions.SecurityGroup = "Asset Pre Check In"
            Me.ConsignmentClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.WriteAllow

            ConsignmentClientNameTextBox_Label = New Label With {
                .Caption = "Consignment Client:"
            }
            Me.ConsignmentClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset Pre Check In"

        End Sub

#End Region  'Initialise Fields for Config - normally auto-generated

#Region "Screen Header Controls"

        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label

#End Region  'Screen Header Controls

#Region "Main Screen Button Controls"

        Public Property AppScreenID As Integer? = 6011

        Public Property MainSaveButton As Button

        Public Property MainCancelButton As Button

        ''' <summary>
        ''' DataBinder sets this from SpawnParameters on first load and replaces it with the save
        ''' result after a successful save.
        ''' </summary>
        Public Property AssetPreCheckInID As Integer? = Nothing

        ''' <summary>
        ''' Held as a value rather than a control: it is loaded from the record when editing or from
        ''' SpawnParameters when adding, and it is passed to the save call.
        ''' </summary>
        Public Property ConsignmentClientID As Integer? = Nothing

        Public Property ReturnReasonIDComboBox_Label As Label

        Public Property ReturnReasonIDComboBox As ComboBox

        Public Property TrackingCodeTextBox_Label As Label

        Public Property TrackingCodeTextBox As NonMaskedTextBox

        Public Property ConsignmentClientNameTextBox_Label As Label

        Public Property ConsignmentClientNameTextBox As NonMaskedTextBox

#End Region  'Main Screen Button Controls

    End Class
End Namespace
