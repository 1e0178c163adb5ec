' Holds the filter, main tab and grid names, main-tab edit keys and grid-row edit and delete keys
' for the client SIM/IMEI number details namespace.
Namespace ClientSIMIMEINo.Details
    Module Constants
        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_MAIN As String = "Main"

        Public Const GRID As String = "Grid"

        Public Const EXPORTCLIENTSIMIMEIREPORTBUTTON As String = "EXPORTCLIENTSIMIMEIREPORTBUTTON"

        Public Const MAIN_EDITEXCELIMPORT_CLIENTSIMIMEIBUTTON As String = "MAIN_EDITEXCELIMPORT_CLIENTSIMIMEIBUTTON"
        Public Const MAIN_EDITCLIENTSIMIMEIBUTTON As String = "MAIN_EDITCLIENTSIMIMEIBUTTON"

        ''' <summary>
        ''' GRID_DELETEBUTTON holds the same value here as in ClientPrice.Details, DBUserRole.List
        ''' and DebitCreditInvoiceLineType.List.
        ''' </summary>
        Public Const GRID_EDITASSETBUTTON As String = "GRID_EDITASSETBUTTON"
        Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"


    End Module
End Namespace
