Namespace DBUserRole.List
''' <summary>
''' Screen-specific steps of the User Roles list. Configuration calls Initialise once the parts
''' exist and PostInitialise on the first refresh; this screen adds nothing at either point.
''' Written after StockLocation_AssignDispatchLoad.Details' custom methods.
''' </summary>
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration
    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    Friend Function PostInitialise() As GALROREN.Common.Structures.ICustomMethodResult
        Return New GALROREN.Common.Structures.CustomMethodSuccess()
    End Function

End Class
End Namespace
