' Builds the editor's header labels, Close and Save buttons and progress box once, in the
' constructor, and exposes them with the screen's sales order values as properties. The layout and
' import code read these properties, so they work on the same control instances. The Save button
' and the progress box share one security group, and the progress box is forced read-only so it
' stays display-only.
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers

Namespace ExcelImport_SalesOrderLine.Editor
Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config

        HeaderPanelTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Import Assets File"
        }

        HeaderPanelSubTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }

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
        ' Save is tied to the same permission group as the progress box, so both follow one user's
        ' rights for consignment asset import.
        MainSaveButton.ControlPermissions.SecurityGroup = "Consignment Asset Import"

        ImportProgressTextBox = New NonMaskedTextBox With {
            .Name = "ImportProgressTextBox",
            .Height = 23
        }

        ImportProgressTextBox.ControlPermissions.SecurityGroup = "Consignment Asset Import"
        ' The box stays read-only even for users with write rights in that group, since it only
        ' shows progress text.
        ImportProgressTextBox.ControlPermissions.DesignPermissionType = PermissionType.AlwaysReadOnlyEvenIfHasWrite
    End Sub

    Public Property HeaderPanelTitleLabel As Label

    Public Property HeaderPanelSubTitleLabel As Label

    ''' <summary>
    ''' The constructor creates no label for this property, so it stays Nothing unless it is set
    ''' elsewhere.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label

    Public Property AppScreenID As Integer? = 4115

    Public Property MainSaveButton As Button

    Public Property MainCancelButton As Button

    Public Property SalesOrderFullName As String = Nothing

    ''' <summary>
    ''' This stays Nothing until a caller assigns the order; nothing here sets it.
    ''' </summary>
    Public Property SalesOrderID As Integer? = Nothing

    Public Property ImportProgressTextBox As NonMaskedTextBox
End Class
End Namespace
