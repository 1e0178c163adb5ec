' PostInitialise sets IsDisplayOnLoad when the spawn parameters request unconfirmed or separate
' orders, treating a null parameter as False; it never sets the flag back to False, and it always
' returns a success result.
Imports GALROREN.Common.Structures

Namespace SalesOrder.Selector
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    Friend Function PostInitialise() As ICustomMethodResult
        With _cfg.Fields
            If _cfg.SpawnParameters.Main_IsUnconfirmed.GetValueOrDefault() OrElse _cfg.SpawnParameters.Main_IsSeparate.GetValueOrDefault() Then
                _cfg.IsDisplayOnLoad = True
            End If
        End With
        Return New CustomMethodSuccess()
    End Function

End Class
End Namespace
