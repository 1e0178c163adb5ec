' Builds and holds the dialog's controls and the client values the editor works on. The
' constructor creates the header labels, the save and cancel buttons and the import progress text
' box. It ties the save button and the text box to the same security group whose NoAccess makes
' Configuration.Initialise deny the screen. ClientID and ClientName are plain values that
' DataBinder fills, not controls.
Option Explicit On
Option Strict Off

Imports System.ComponentModel
Imports RalnoRo

Namespace ExcelImport_ClientAssetImport_TorviNo.Editor

    Public Class Fields : Implements RalnoRo.WinForms.Interfaces.IFields

        Private ReadOnly _cfg As Configuration

#Region "Class Level Properties: Screen Titling"

        Public Property HeaderPanelTitleLabel As WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As WinForms.Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As WinForms.Controls.Labels.Label
        Public Property AppScreenID As Integer? = 5573

#End Region

#Region "Class Level Properties: Standard Buttons"

        Public Property MainSaveButton As WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As WinForms.Controls.Buttons.Button


#End Region

#Region "Class Level Properties: Row Data Inputs"

        ''' <summary>
        ''' Nothing means no client, and then DataBinder loads no row.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing
        Public Property ClientName As String = Nothing

#End Region


#Region "Class Level Properties: Client Import Live Count"

        Public Property ImportProgressTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Editor Fields
        ''' </summary>
        ''' <param name="configuration">Pass in `Me`</param>
        Public Sub New(ByVal configuration As Configuration)

            _cfg = configuration

            HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label With {.Font = WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Import TorviNo Limited Assets File"}
            HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label With {.Font = WinForms.Helpers.StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}

            ' Configuration.IsCancelButtonActive compares against this Name, so renaming it breaks
            ' that check.
            MainCancelButton = New WinForms.Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29}
            With MainCancelButton
                .DefaultTabStop = False
            End With

            ' IsDataAction is set only on this button; ApplyInitialPermissions applies its
            ' security-group permissions when the screen opens.
            MainSaveButton = New WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29}
            With MainSaveButton
                .DefaultTabStop = False
                With .ControlPermissions
                    .SecurityGroup = "Import TorviNo Asset Owner Library"
                End With
            End With

            ' == Client Import Live Count == 

            ImportProgressTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ImportProgressTextBox", .Height = 23}
            With ImportProgressTextBox
                With .ControlPermissions
                    .SecurityGroup = "Import TorviNo Asset Owner Library"
                    ' Marked Restricted at design time for the import group;
                    ' ApplyInitialPermissions applies this together with the save button's
                    ' permissions.
                    .DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Restricted

                End With
            End With


        End Sub

#End Region

    End Class

End Namespace
