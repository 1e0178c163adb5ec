' Written for SalesOrderLine_MissingFileRefID.List from its callers (Configuration, BusinessLogic.KeyDown),
' following the CustomMethods of the sibling list screen SalesOrderLine_Destruction.List.
Namespace SalesOrderLine_MissingFileRefID.List

Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>F1 highlights the Take Check In Photo button, as its caption "(F1)" tells the user.</summary>
    Friend Sub KeyDown(e As KeyEventArgs)
        With _cfg.Fields
            Select Case e.KeyCode
                Case Keys.F1
                    .AddSalesOrderLine_CheckInPhotoButton.Highlight()
                    ' Lets the highlight paint before key handling continues.
                    Application.DoEvents()
            End Select
        End With
    End Sub

End Class

End Namespace
