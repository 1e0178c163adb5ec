' Keeps the GridColumn objects of the dispatch order file grid as shared properties of a structure
' nested in the partial Fields class, so any code in that class can reach a column by name without
' creating an instance.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Forms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Interfaces.Tabs


Namespace DispatchOrder.Details
Partial Public Class Fields
    Implements IFields

#Region "Grid Columns"

    ''' <summary>
    ''' Every property is Shared, so one set of column references serves all Fields instances, and
    ''' assigning a column in one place replaces it for all of them.
    ''' </summary>
    Friend Structure DispatchOrderFileGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        ''' <summary>
        ''' Data columns come after the status and error columns above.
        ''' </summary>
        Public Shared Property DispatchOrderFileID As GridColumn
        Public Shared Property DispatchOrderID As GridColumn
        Public Shared Property FileRefID As GridColumn
        Public Shared Property FileRefFullName As GridColumn
        Public Shared Property LastUpdatedText As GridColumn
        ' RalnoRoDevelopmentCode50UpdateStart
' TEMPLATE: Add Grid Column to Structure

        Public Shared Property DownloadFileButton As GridColumn
' TEMPLATE: RALNORODOWNLOADBUTTON:DownloadFileButton
        Public Shared Property ViewFileButton As GridColumn
' TEMPLATE: CUSTOMACTIONBUTTON:ViewFileButton


' RalnoRoDevelopmentCode50UpdateEnd
        Public Shared Property DeleteButton As GridColumn
' RalnoRoDevelopmentCode50UpdateStart
' TEMPLATE: GridColumns_Standard:DispatchOrderFile
    End Structure

' RalnoRoDevelopmentCode50UpdateEnd
#End Region

End Class
End Namespace
