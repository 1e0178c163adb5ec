' Controller attaches the screen's tab, button and grid events to the matching BusinessLogic
' handlers and keeps no state of its own.
Option Strict On

Imports CS = RalnoRo.WinForms.Constants
Namespace DestructionApprovalImport.Details

    Public Class Controller

        ''' <summary>
        ''' Needs config.Fields and config.BusinessLogic to exist already; Configuration.Initialise
        ''' creates both before it builds the Controller.
        ''' </summary>
        Public Sub New(config As Configuration)

            With config

                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
                AddHandler .Fields.CommitImportButton.Click, AddressOf .BusinessLogic.CommitImportButton_Click
                AddHandler .Fields.CancelImportButton.Click, AddressOf .BusinessLogic.CancelImportButton_Click
                AddHandler .Fields.DiscardInvalidRowsButton.Click, AddressOf .BusinessLogic.DiscardInvalidRowsButton_Click
                AddHandler .Fields.ExportDestructionApproved_InvalidImportButton.Click, AddressOf .BusinessLogic.ExportDestructionApproved_InvalidImportButton_Click
                AddHandler .Fields.DestructionApproval_InvalidImportGrid.ButtonClick, AddressOf .BusinessLogic.DestructionApproval_InvalidImportGrid_ButtonClick
                ' Reaches Fields through config rather than the With shorthand; both refer to the
                ' same object.
                AddHandler config.Fields.DestructionApproval_InvalidImportGrid.RowDoubleClick, AddressOf .BusinessLogic.DestructionApproval_InvalidImportGrid_RowDoubleClick
            End With

        End Sub

    End Class

End Namespace
