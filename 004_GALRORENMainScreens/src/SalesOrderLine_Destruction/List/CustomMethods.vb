' Holds custom handlers for the list screen, which act through the configuration's DataBinder,
' BusinessLogic and Fields.
Imports RalnoRo.WinForms

Imports GALROREN.Main.Screens.SalesOrderLine_Destruction.Editor
Imports GALROREN.Common.Structures

Namespace SalesOrderLine_Destruction.List

Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Refreshes the grid first, then runs the add-button click logic with no sender or event
    ''' arguments, and always reports success.
    ''' </summary>
    Friend Function ADDSALESORDERLINE_DESTRUCTIONBUTTON_PostNav(sender As Object, e As EventArgs, dialogFields As Editor.Fields) As ICustomMethodResult
        Dim screenFields = _cfg.Fields

        _cfg.DataBinder.Refresh_Grid()

        _cfg.BusinessLogic.ADDSALESORDERLINE_DESTRUCTIONBUTTON_Click(Nothing, Nothing)

        Return New CustomMethodSuccess
    End Function

    ''' <summary>
    ''' F1 highlights the add button, and DoEvents lets pending window messages run at once. Other
    ''' keys are ignored.
    ''' </summary>
    Friend Sub KeyDown(e As KeyEventArgs)
        With _cfg.Fields
            Select Case e.KeyCode
                Case Keys.F1
                    .AddSalesOrderLine_DestructionButton.Highlight()
                    Application.DoEvents()
            End Select
        End With
    End Sub

End Class

End Namespace
