' Carries the values the editor is opened with, through ISpawnParameters.
Imports RalnoRo.WinForms.Interfaces

Namespace ClientInvoice_Manual.Editor
    Public Class SpawnParameters
        Implements ISpawnParameters

#Region " Properties "
        ''' <summary>
        ''' Both flags start False, so an instance created with defaults reports no spawn call
        ''' values.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
        ''' <summary>Nothing opens the Add form; ClientInvoice.List opens it without one.</summary>
        Public Property ClientInvoiceID As Integer?
#End Region

    End Class
End Namespace
