' Creates and holds the controls for a conveyor asset editor screen. The constructor stores the
' configuration and builds the header title and subtitle labels, a close button, and multiline
' error and warning text boxes, each with its own caption label. The error and warning text boxes
' and their labels share one security group. Only the two text boxes also get an optional design
' permission. The screen ID and asset ID are plain settable properties with defaults.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.GameObjects
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Serial
Imports GALROREN.Common.Framework

Namespace ConveyorAsset.Editor


	''' <summary>
	''' The class for holding all the form control controls
	''' </summary>
	Public Class Fields


  Implements IFields

    ''' <summary>
    ''' Assigned only in the constructor and read-only afterwards.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

  Public Property HeaderPanelTitleLabel As Label
  Public Property HeaderPanelSubTitleLabel As Label
  Public Property HeaderPanelUserInfoLabel As Label
  ''' <summary>
  ''' Every new instance starts with 6007, and callers can overwrite it.
  ''' </summary>
  Public Property AppScreenID As Int32? = 6007
  Public Property MainCancelButton As Button
  ''' <summary>
  ''' Starts as Nothing, so readers must handle the unset case before using it as a number.
  ''' </summary>
  Public Property ConveyorAssetID As Int32? = Nothing

    Public Property ErrorMessageTextBox_Label As Label
    Public Property ErrorMessageTextBox As NonMaskedTextBox
    Public Property WarningMessageTextBox_Label As Label
    Public Property WarningMessageTextBox As NonMaskedTextBox

	  Public Sub New(configuration As Configuration)

			_cfg = configuration

			HeaderPanelTitleLabel = New Label With {
				.Font = StyleHelper.GetFont(14, False),
				.ForeColor = Color.White,
				.Caption = "Re-Sort API Call Details"
			}

			' Unlike the title, the subtitle gets no caption here, so it starts empty.
			HeaderPanelSubTitleLabel = New Label With {
				.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow
			}


      ' DefaultTabStop is False, so the close button is left out of the default tab order.
      MainCancelButton = New Button With {
        .Name = "CancelButton",
        .Caption = "&Close",
        .Height = 29,
        .DefaultTabStop = False
      }
     

      ''''''''''''''''''''''
      '' Error Message
      ''''''''''''''''''''''
      ErrorMessageTextBox = New NonMaskedTextBox With
			{
		  .Name = "ErrorMessageTextBox",
				.IsMultiLine = True,
        .Height = 23
			}
			' The text box gets both a security group and an Optional design permission type. Its
			' label gets only the group.
			ErrorMessageTextBox.ControlPermissions.SecurityGroup = "API Calls"
			ErrorMessageTextBox.ControlPermissions.DesignPermissionType = PermissionType.Optional

      ErrorMessageTextBox_Label = New Label With
			{
				.Caption = "Error:"
			}
      ' The label shares the text box's group string so that permission rules can treat the pair
      ' together.
      ErrorMessageTextBox_Label.ControlPermissions.SecurityGroup = "API Calls"

      ''''''''''''''''''''''
      '' Warning Message
      ''''''''''''''''''''''
      WarningMessageTextBox = New NonMaskedTextBox With
      {
        .Name = "WarningMessageTextBox",
        .IsMultiLine = True,
        .Height = 23
      }
      ' The warning pair is set up the same way as the error pair, with the same group string and
      ' permission type.
      WarningMessageTextBox.ControlPermissions.SecurityGroup = "API Calls"
      WarningMessageTextBox.ControlPermissions.DesignPermissionType = PermissionType.Optional

      WarningMessageTextBox_Label = New Label With
      {
        .Caption = "Warning:"
      }
      WarningMessageTextBox_Label.ControlPermissions.SecurityGroup = "API Calls"
    End Sub

	End Class

End Namespace
