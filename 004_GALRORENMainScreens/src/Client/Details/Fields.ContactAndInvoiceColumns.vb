' Declares named column slots for four grids: client types, contacts, invoice line types and
' invoice groups. Each structure holds only Shared GridColumn properties, so code reads and
' assigns them through the type name, with no instance. Each slot therefore holds one value per
' application, shared by every user of the Fields class. No slot gets a value in these
' declarations, so each one stays Nothing until some code assigns it.
Imports GALROREN.Common
Imports GALROREN.Common.AppHelpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.Forms
Imports GALROREN.Common.Helpers.GridHelpers
Imports GALROREN.Common.Helpers.ValueHelpers
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.Managers
Imports GALROREN.Common.Permission.Operations
Imports GALROREN.Common.Permission.Operations.__OperationClasses
Imports GALROREN.Common.Permission.Screens
Imports GALROREN.Common.Resources
Imports GALROREN.Common.VMs
Imports GALROREN.Common.VMs.GridRows
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Main.Screens.Client.Details.Dialogs

Namespace Client.Details

    Partial Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

#Region "Fields"

        ''' <summary>
        ''' The first six slots use the COLUMN_ prefix. The same six are repeated in
        ''' ContactGrid_Columns and ClientInvoiceLineTypeGrid_Columns, and the first four of them
        ''' appear in ClientInvoiceGroupGrid_Columns.
        ''' </summary>
        Friend Structure ClientTypeItemGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' ClientID and TrafficLightID are declared separately in several structures. Assigning
            ''' ContactGrid_Columns.ClientID, for example, leaves
            ''' ClientTypeItemGrid_Columns.ClientID unchanged.
            ''' </summary>
            Public Shared Property ClientID As GridColumn
            Public Shared Property ClientTypeID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property ClientTypeName As GridColumn
            Public Shared Property IsSelected As GridColumn

        End Structure

        ''' <summary>
        ''' This is the largest set: six COLUMN_ slots followed by the contact's own fields,
        ''' recipient flags and a button column. A new contact grid column needs its slot added here
        ''' before other code can refer to it through this type.
        ''' </summary>
        Friend Structure ContactGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property AddressID As GridColumn
            Public Shared Property ClientID As GridColumn
            Public Shared Property ContactID As GridColumn
            Public Shared Property FaxNo As GridColumn
            Public Shared Property FirstName As GridColumn
            Public Shared Property IsActive As GridColumn
            Public Shared Property LastName As GridColumn
            Public Shared Property Notes As GridColumn
            Public Shared Property TitleID As GridColumn
            Public Shared Property ContactName As GridColumn
            ''' <summary>
            ''' PostSeparator102191 and PostSeparator102576 are plain GridColumn slots, declared
            ''' exactly like their neighbours.
            ''' </summary>
            Public Shared Property PostSeparator102191 As GridColumn
            Public Shared Property Position As GridColumn
            Public Shared Property Department As GridColumn
            Public Shared Property OfficePhone As GridColumn
            Public Shared Property MobilePhone As GridColumn
            Public Shared Property EmailAddress As GridColumn
            Public Shared Property ShortAddress As GridColumn
            Public Shared Property ShortNotes As GridColumn
            Public Shared Property PostSeparator102576 As GridColumn
            ''' <summary>
            ''' The Is...Recipient slots, IsWEEE and IsKeyContact sit together between
            ''' PostSeparator102576 and EditContactButton. Each is still a separate GridColumn slot.
            ''' </summary>
            Public Shared Property IsForeignAssetRecipient As GridColumn
            Public Shared Property IsRepatAssetSuggestedOwnerRecipient As GridColumn
            Public Shared Property IsRepatAssetAllOwnerRecipient As GridColumn
            Public Shared Property IsConsignmentSummaryRecipient As GridColumn
            Public Shared Property IsStatementApprovalRecipient As GridColumn
            Public Shared Property IsInvoiceRecipient As GridColumn
            Public Shared Property IsWEEE As GridColumn
            Public Shared Property IsKeyContact As GridColumn
            ''' <summary>
            ''' EditContactButton is typed GridColumn like every other member, so the declaration
            ''' itself adds no behaviour.
            ''' </summary>
            Public Shared Property EditContactButton As GridColumn

        End Structure

        ''' <summary>
        ''' This structure has the same shape as ClientTypeItemGrid_Columns. InvoiceLineTypeID and
        ''' InvoiceLineTypeName replace ClientTypeID and ClientTypeName, while ClientID,
        ''' TrafficLightID and IsSelected keep the same names.
        ''' </summary>
        Friend Structure ClientInvoiceLineTypeGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property ClientID As GridColumn
            Public Shared Property InvoiceLineTypeID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property InvoiceLineTypeName As GridColumn
            Public Shared Property IsSelected As GridColumn

        End Structure

        Partial Friend Structure ClientInvoiceGroupGrid_Columns
            ''' <summary>
            ''' Only four of the six COLUMN_ slots are declared here, and no data-column slots. The
            ''' structure is marked Partial, so other declarations of ClientInvoiceGroupGrid_Columns
            ''' may contribute members to it.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn

        End Structure


#End Region

    End Class

End Namespace
