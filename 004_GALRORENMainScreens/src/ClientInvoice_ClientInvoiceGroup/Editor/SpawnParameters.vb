' Spawn flags required by ISpawnParameters. Both default to False, so no spawn-call or
' visible-filter value is present unless a caller sets one.
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common.Enums

Namespace ClientInvoice_ClientInvoiceGroup.Editor
    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        'Must be public for cloning
        Public Sub New()

        End Sub


    End Class

End Namespace
