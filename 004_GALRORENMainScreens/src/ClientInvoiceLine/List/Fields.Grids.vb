' Exposes one label and two separate grid controls as settable properties on a partial class that
' implements IFields.
Namespace ClientInvoiceLine.List
    Partial Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

#Region " Controls "
        Public Property StockLocationNameFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid
        ''' <summary>
        ''' Kept apart from Grid, although both use the same grid control type.
        ''' </summary>
        Public Property ClientInvoiceLine_ExportGrid As RalnoRo.WinForms.Controls.Grids.Grid
#End Region
    End Class
End Namespace
