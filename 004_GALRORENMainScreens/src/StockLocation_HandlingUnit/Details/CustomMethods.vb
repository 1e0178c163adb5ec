' Prints a handling-unit label for the stock location held in the injected configuration, then
' returns a success result to the base custom-method class.
Option Explicit On
Option Infer Off
Option Strict On

Imports GALROREN.Common.Structures

Namespace StockLocation_HandlingUnit.Details
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    'Custom Method implementation

    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)

        MyBase.New()
        ' The location ID is read from this configuration at each click, not copied here.
        _cfg = config

    End Sub

    Friend Function PrintLabelButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult

        RalnoRo.WinForms.PrintHelper.PrintReport(New Common.Reports.StockLocationLabel_HandlingUnit.Custom.Report(_cfg.Fields.StockLocationID, Nothing), Nothing)
        ' Success is returned whenever PrintReport returns normally, so any exception it throws
        ' propagates.
        Return New CustomMethodSuccess

    End Function

End Class
End Namespace
