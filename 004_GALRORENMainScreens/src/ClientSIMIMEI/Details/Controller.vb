' Connects the screen's controls to BusinessLogic handlers. On construction it attaches the tab
' change, the four button clicks, and the invalid grid's button click and row double click.
Namespace ClientSIMIMEI.Details
    Public Class Controller

#Region "Constructors"

        ''' <summary>
        ''' Needs config.Fields and config.BusinessLogic to exist already, which Initialise ensures
        ''' through its creation order. Handlers are attached once per instance and are not detached
        ''' here.
        ''' </summary>
        Public Sub New(config As Configuration)
            Dim f = config.Fields

            AddHandler f.Tabs.TabChanged, AddressOf config.BusinessLogic.TabChanged

            AddHandler f.CommitImportButton.Click, AddressOf config.BusinessLogic.COMMITIMPORTBUTTON_Click
            AddHandler f.CancelImportButton.Click, AddressOf config.BusinessLogic.CANCELIMPORTBUTTON_Click
            AddHandler f.DiscardInvalidRowsButton.Click, AddressOf config.BusinessLogic.DiscardInvalidRowsButton_Click
            AddHandler f.ExportClientSIMIMEI_InvalidImportButton.Click, AddressOf config.BusinessLogic.ExportClientSIMIMEI_InvalidImportButton_Click
            AddHandler f.ClientSIMIMEI_InvalidImportGrid.ButtonClick, AddressOf config.BusinessLogic.ClientSIMIMEI_InvalidImportGrid_ButtonClick
            AddHandler f.ClientSIMIMEI_InvalidImportGrid.RowDoubleClick, AddressOf config.BusinessLogic.ClientSIMIMEI_InvalidImportGrid_RowDoubleClick
        End Sub

#End Region

    End Class
End Namespace
