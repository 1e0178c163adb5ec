' Holds references to the triage report text boxes, a label and five grids for a sales order
' detail screen, as part of a partial class implementing IFields. The properties have no logic of
' their own.
Imports RalnoRo
Imports CS = RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common.Extensions.String
Imports GALROREN.Main.Common
Imports Telerik.WinControls.UI

Namespace SalesOrder.Details
Partial Public Class Fields
    Implements IFields


#Region " Triage "
    ''' <summary>
    ''' Each auto-property is Nothing until a control is assigned, so callers must set it before
    ''' use.
    ''' </summary>
    Public Property TriageConsignmentReportSentTextTextBox As CS.TextBoxes.NonMaskedTextBox
    Public Property TriageOriginatorReportSentTextTextBox_Label As CS.Labels.Label
    Public Property TriageOriginatorReportSentTextTextBox As CS.TextBoxes.NonMaskedTextBox
#End Region


#Region " Grids "
    ''' <summary>
    ''' The grids are stored separately so each can be reached directly by name.
    ''' </summary>
    Public Property SalesOrderLineGrid As RalnoRo.WinForms.Controls.Grids.Grid
    Public Property SalesOrderTransferLineGrid As RalnoRo.WinForms.Controls.Grids.Grid
    Public Property StockLocation_DeliveryPalletGrid As RalnoRo.WinForms.Controls.Grids.Grid
    Public Property SalesOrderAssetTypeGrid As RalnoRo.WinForms.Controls.Grids.Grid
    Public Property SalesOrderFileGrid As RalnoRo.WinForms.Controls.Grids.Grid
#End Region

End Class
End Namespace
