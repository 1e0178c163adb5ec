' Builds and holds the editor's controls (header labels, a Close button, and multiline error and
' warning text boxes with their labels) plus the AssetCheckInID record key.
' Configuration.Initialise creates it before DataBinder, BusinessLogic, Controller and View, which
' reach these controls through Configuration.Fields, so it must exist first; Controller, for
' example, attaches to MainCancelButton.Click. DataBinder writes the key and the two message
' values, and ApplyInitialPermissions applies the permission settings given here.
Imports System.Drawing
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace AssetCheckIn.Editor
Public Class Fields
  Implements RalnoRo.WinForms.Interfaces.IFields

#Region " Class Declarations "

#Region " Private Declarations "
  Private ReadOnly _cfg As Configuration

#End Region
#End Region


#Region " Public Properties "

  Public Property HeaderPanelTitleLabel() As Label
  Public Property HeaderPanelSubTitleLabel() As Label
  Public Property HeaderPanelUserInfoLabel() As Label

  Public Property AppScreenID As Integer? = 5486
  Public Property MainCancelButton() As Button

#End Region

#Region " Public Constructor "

  Public Sub New(ByVal configuration As Configuration)
    Me._cfg = configuration

    Me.HeaderPanelTitleLabel = New Label() With {
      .Font = StyleHelper.GetFont(14, False, False),
      .ForeColor = Color.White,
      .Caption = "Check In API Call Details"
      }
    Me.HeaderPanelSubTitleLabel = New Label() With {
      .Font = StyleHelper.GetFont(12, False, False),
      .ForeColor = Color.Yellow
      }

    ' The Name "CancelButton" is what Configuration.IsCancelButtonActive compares the active
    ' control's name against, so renaming it changes that check.
    Me.MainCancelButton = New Button() With {
        .Name = "CancelButton",
        .Caption = "&Close",
        .Height = 29,
        .DefaultTabStop = False
      }

    Me.ErrorMessageTextBox = New NonMaskedTextBox() With {
        .Name = "ErrorMessageTextBox",
        .Height = 23,
        .IsMultiLine = True
      }
    ' "API Calls" matches the security group Configuration.Initialise checks before building the
    ' screen; ApplyInitialPermissions later applies these control permissions.
    Me.ErrorMessageTextBox.ControlPermissions.SecurityGroup = "API Calls"
    Me.ErrorMessageTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
    Me.ErrorMessageTextBox_Label = New Label() With {
      .Caption = "Error:"
      }
    Me.ErrorMessageTextBox_Label.ControlPermissions.SecurityGroup = "API Calls"

    Me.WarningMessageTextBox = New NonMaskedTextBox() With {
      .Name = "WarningMessageTextBox",
      .Height = 23,
      .IsMultiLine = True
      }
    Me.WarningMessageTextBox.ControlPermissions.SecurityGroup = "API Calls"
    Me.WarningMessageTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
    Me.WarningMessageTextBox_Label = New Label() With {
      .Caption = "Warning:"
      }
    Me.WarningMessageTextBox_Label.ControlPermissions.SecurityGroup = "API Calls"


  End Sub

#End Region

#Region " Fields "

  ''' <summary>
  ''' Key of the displayed check-in record; when it is Nothing, DataBinder clears the cached item
  ''' and does not fill either message box.
  ''' </summary>
  Public Property AssetCheckInID As Integer? = Nothing
  Public Property ErrorMessageTextBox_Label() As Label
  Public Property ErrorMessageTextBox() As NonMaskedTextBox
  Public Property WarningMessageTextBox_Label() As Label
  Public Property WarningMessageTextBox() As NonMaskedTextBox
#End Region

End Class
End Namespace
