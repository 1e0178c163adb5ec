' Holds screen-specific steps that run during the selector's first refresh.
Namespace SalesOrderLoad.Selector

    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Function PostInitialise() As Common.Structures.ICustomMethodResult

            Dim _fields = _cfg.Fields

            ' A missing Main_IsActive counts as False, so only an explicit True makes the grid
            ' load on open. The method returns success in every case.
            If _cfg.SpawnParameters.Main_IsActive.GetValueOrDefault Then
                _cfg.IsDisplayOnLoad = True
            End If

            Return New Common.Structures.CustomMethodSuccess()

        End Function

    End Class

End Namespace
