' Builds every control and value slot used by the move-dispatch-pallet editor, and holds them as
' properties that the data binder reads and writes through the shared Configuration. The
' constructor creates the header labels, the Save and Close buttons and four text boxes with their
' labels. Each of these is placed in the "Stock Location Move" security group, with the two entry
' boxes marked for editing and the two current-location boxes for viewing. StockLocationID and
' StockLocationTypeName carry no control and hold the loaded record's key and type.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers

Namespace StockLocation_MoveDispatchPallet.Editor

  Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Label

    Public Property HeaderPanelSubTitleLabel As Label

    Public Property HeaderPanelUserInfoLabel As Label

    Public Property AppScreenID As Integer? = 5650

    Public Property MainSaveButton As Button

    Public Property MainCancelButton As Button

    ''' <summary>
    ''' Nothing means no record is loaded; the data binder then takes the pallet name from the spawn
    ''' parameters instead of the cache, and sets this from the save procedure's return value.
    ''' </summary>
    Public Property StockLocationID As Integer? = Nothing

    ''' <summary>
    ''' Set only from the cache when an ID is present, and cleared on first load; no control
    ''' displays it here.
    ''' </summary>
    Public Property StockLocationTypeName As String = Nothing

    Public Property ParentStockLocationNameTextBox_Label As Label
    Public Property ParentStockLocationNameTextBox As NonMaskedTextBox

    Public Property StockLocationNameTextBox_Label As Label
    Public Property StockLocationNameTextBox As NonMaskedTextBox

    Public Property CurrentLocationNameTextBox_Label As Label
    Public Property CurrentLocationNameTextBox As NonMaskedTextBox

    Public Property CurrentParentStockLocationNameTextBox_Label As Label
    Public Property CurrentParentStockLocationNameTextBox As NonMaskedTextBox

    Public Sub New(configuration As Configuration)

      _cfg = configuration

      ' The subtitle and user-info labels get no caption here; the user-info label is not created
      ' in this constructor.
      HeaderPanelTitleLabel = New Controls.Labels.Label With {
      .Font = StyleHelper.GetFont(14.0F, False, False),
      .ForeColor = Color.White,
      .Caption = "Move Dispatch Pallet"
      }

      HeaderPanelSubTitleLabel = New Controls.Labels.Label With {
      .Font = StyleHelper.GetFont(12.0F, False, False),
      .ForeColor = Color.Yellow
      }

      ' The ampersand makes Alt+C the access key; DefaultTabStop False on both buttons keeps them
      ' out of the default tab order.
      MainCancelButton = New Controls.Buttons.Button With {
      .Name = "CancelButton",
      .Caption = "&Close",
      .Height = 29,
      .DefaultTabStop = False
      }

      ' IsDataAction and the security group tie the Save button to the same permission as the
      ' editable boxes.
      MainSaveButton = New Controls.Buttons.Button With {
      .IsDataAction = True,
      .Caption = "&Save",
      .Height = 29,
      .DefaultTabStop = False
      }
      MainSaveButton.ControlPermissions.SecurityGroup = "Stock Location Move"

      ' Its text is what Main_Save sends as the parent location name, although its label reads
      ' "Stock Location". It is required and limited to 75 characters.
      ParentStockLocationNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {
      .Name = "ParentStockLocationNameTextBox",
      .IsRequired = True,
      .MaxLength = 75,
      .Height = 23
      }
      ParentStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Location Move"
      ParentStockLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editing

      ParentStockLocationNameTextBox_Label = New Controls.Labels.Label With {
      .Caption = "Stock Location: *"
      }
      ParentStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Location Move"


      ' Filled from the cache or the spawn parameter, and passed to the custom validation method
      ' when no ID is loaded.
      StockLocationNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {
      .Name = "StockLocationNameTextBox",
      .IsRequired = True,
      .MaxLength = 75,
      .Height = 23
      }
      StockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Location Move"
      StockLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editing

      StockLocationNameTextBox_Label = New Controls.Labels.Label With {
      .Caption = "Dispatch Pallet: *"
      }
      StockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Location Move"


      ' Both current-location boxes use the Viewing permission and have no required flag or length
      ' limit, unlike the two entry boxes above.
      CurrentLocationNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {
      .Name = "CurrentLocationNameTextBox",
      .Height = 23
      }
      CurrentLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Location Move"
      CurrentLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Viewing

      CurrentLocationNameTextBox_Label = New Controls.Labels.Label With {
      .Caption = "Current Location:"
      }
      CurrentLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Location Move"


      CurrentParentStockLocationNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {
      .Name = "CurrentParentStockLocationNameTextBox",
      .Height = 23
      }
      CurrentParentStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Location Move"
      CurrentParentStockLocationNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Viewing

      CurrentParentStockLocationNameTextBox_Label = New Controls.Labels.Label With {
      .Caption = "Current Stock Location:"
      }
      CurrentParentStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Location Move"


    End Sub

  End Class

End Namespace
