' Keeps, for two asset grids of the Fields class, one shared GridColumn reference per column, so
' code can refer to a column through a typed property. Each structure serves only as a container.
' Every property is Shared, so a structure instance carries no state of its own. Each column slot
' is a single process-wide value that starts as Nothing until it is assigned. Both column sets
' begin with the same six row-status slots and then list their data columns.
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms.Controls.Grids

Namespace Asset.Details
    Partial Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        Friend Structure SalesOrderLine_ByAssetIDGrid_Columns

            ''' <summary>
            ''' The six COLUMN_ status slots appear with the same names in both structures. Each
            ''' structure has its own shared storage, so the same name in the two structures holds
            ''' two separate columns.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            ''' <summary>
            ''' Because these slots are Shared, every Fields instance in the process reads and
            ''' writes the same GridColumn. Two screens open at once would therefore see each
            ''' other's assignments.
            ''' </summary>
            Public Shared Property AssetID As GridColumn
            Public Shared Property AssetInstanceID As GridColumn
            Public Shared Property DispatchOrderID As GridColumn
            Public Shared Property HasDispatchOrderID As GridColumn
            Public Shared Property HasTransferFromSalesOrderID As GridColumn
            Public Shared Property IsLast As GridColumn
            Public Shared Property SalesOrderID As GridColumn
            Public Shared Property SalesOrderLineID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property SalesOrderNo As GridColumn
            Public Shared Property ConsignmentClientName As GridColumn
            Public Shared Property SalesOrderTypeName As GridColumn
            Public Shared Property WeighbridgeTicketName As GridColumn
            Public Shared Property CompositeDeliveryDate As GridColumn
            ''' <summary>
            ''' Separator slots have the same GridColumn type as the data slots, so they are held
            ''' and assigned in exactly the same way.
            ''' </summary>
            Public Shared Property PostSeparator104184 As GridColumn
            Public Shared Property ServiceContractName As GridColumn
            Public Shared Property AssetMatchTypeName As GridColumn
            Public Shared Property AssetStatusName As GridColumn
            Public Shared Property PreSeparator134387 As GridColumn
            Public Shared Property TrackingCode As GridColumn
            Public Shared Property ReturnReasonName As GridColumn
            Public Shared Property PostSeparator134386 As GridColumn
            Public Shared Property NoOfCaps As GridColumn
            Public Shared Property DispatchOrderNoText As GridColumn
            Public Shared Property PostSeparator105398 As GridColumn
            Public Shared Property IsInStock As GridColumn
            ''' <summary>
            ''' Button slots such as this one and GridDropdownButton are plain GridColumn values
            ''' too. The declaration gives no marker that sets them apart from data columns.
            ''' </summary>
            Public Shared Property DeleteSalesOrderLineButton As GridColumn
            Public Shared Property GridDropdownButton As GridColumn
        End Structure

        Partial Friend Structure SalesOrderLine_AuditTrailGrid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            ''' <summary>
            ''' After the status slots, this structure declares only ID slots and their matching Has
            ''' flags, with no display-name columns.
            ''' </summary>
            Public Shared Property AssetID As GridColumn
            Public Shared Property AssetServiceItemID As GridColumn
            Public Shared Property DestructionCertificateID As GridColumn
            Public Shared Property DispatchOrderID As GridColumn
            Public Shared Property FileRefID As GridColumn
            Public Shared Property HasDestructionCertificateID As GridColumn
            Public Shared Property HasDispatchOrderID As GridColumn
            Public Shared Property HasDropdown As GridColumn
            Public Shared Property HasFileRefID As GridColumn
            Public Shared Property HasNotes As GridColumn
            Public Shared Property HasRepatAssetActionID As GridColumn
            Public Shared Property HasReverseRepairChildAssetID As GridColumn
            Public Shared Property HasReverseRepairParentAssetID As GridColumn
            Public Shared Property HasSalesOrderID As GridColumn
            Public Shared Property HasSalesOrderLineFileID As GridColumn
            Public Shared Property HasServiceContractID As GridColumn
            Public Shared Property RepatAssetActionID As GridColumn
            Public Shared Property ReverseRepairChildAssetID As GridColumn
            Public Shared Property ReverseRepairParentAssetID As GridColumn
            Public Shared Property SalesOrderID As GridColumn

        End Structure

    End Class
End Namespace
