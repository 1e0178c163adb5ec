' Wires the editor's control events to its business logic when constructed, reading Fields and
' BusinessLogic through the configuration, so Configuration.Initialise creates both before the
' controller.
Option Explicit On
Imports UsrConfig = GALROREN.Main.Screens.InvoiceLineType.Editor.Configuration
Imports Telerik.WinControls
Imports Telerik.WinControls.Primitives
Imports RalnoRo.WinForms.Controls.Interfaces


Namespace InvoiceLineType.Editor

#Region "Screen Controller"

Public Class Controller

    Public Sub New(config As UsrConfig)
        Dim cfg = config

        With cfg

            ' Add/Link all the Object Events

            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

        End With

    End Sub

End Class

#End Region

End Namespace
