' Carries the values the editor is opened with. Assigning InvoiceLineTypeID a non-Nothing value
' also sets HasSpawnCallValue to True.
Imports RalnoRo.WinForms.Interfaces

Namespace InvoiceLineType.Editor
Public Class SpawnParameters : Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _InvoiceLineTypeID As Integer?
    Public Property InvoiceLineTypeID As Integer?
        Get
            Return _InvoiceLineTypeID
        End Get
        Set(value As Integer?)
            _InvoiceLineTypeID = value
            ' This setter never clears the flag, so assigning Nothing after a real ID leaves
            ' HasSpawnCallValue True.
            If value IsNot Nothing Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property
End Class
End Namespace
