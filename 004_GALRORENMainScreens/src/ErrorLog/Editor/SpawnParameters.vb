' Carries the values an opener passes to the error log editor; giving ErrorLogID a value also
' raises HasSpawnCallValue, so the screen can tell a call with a record from one without.
Option Strict On
Option Explicit On

Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.WinForms.Interfaces
Imports RalnoRo.WinForms.Interfaces

Namespace ErrorLog.Editor

''' <summary>
''' Parameters passed in when the screen opens. ErrorLogID picks the record to show.
''' </summary>
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _ErrorLogID As Integer? = Nothing
    Public Property ErrorLogID() As Integer?
        Set(ByVal value As Integer?)
            _ErrorLogID = value
            ' Setting Nothing later does not lower the flag again; it stays True once any ID was
            ' given.
            If value.HasValue Then HasSpawnCallValue = True
        End Set
        Get
            Return _ErrorLogID
        End Get
    End Property

End Class
End Namespace
