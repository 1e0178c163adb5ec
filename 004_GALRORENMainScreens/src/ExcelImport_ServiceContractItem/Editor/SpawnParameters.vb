' Both screen-specific setters raise HasSpawnCallValue when they are given a value, so the flag
' tells the receiving screen that a caller supplied at least one value. The visible-filter flag
' changes only by direct assignment.
Imports RalnoRo.WinForms.Interfaces

Namespace ExcelImport_ServiceContractItem.Editor
''' <summary>
''' Carries the service contract chosen by the caller, and whether its assets are added or
''' removed, into the dialog.
''' </summary>
Public Class SpawnParameters
    Implements ISpawnParameters

#Region "Private Fields"

    ''' <summary>
    ''' Everything starts False or Nothing, so a new instance reports no values from the caller.
    ''' </summary>
    Private _HasSpawnCallValue As Boolean = False
    Dim _HasVisibleFilterSpawnCallValue As Boolean = False
    Dim _ServiceContractID As Integer? = Nothing
    Dim _IsRemove As Boolean? = Nothing

#End Region

#Region "ISpawnParameters Standard Properties"

    Public Property HasSpawnCallValue() As Boolean Implements ISpawnParameters.HasSpawnCallValue
        Get
            Return _HasSpawnCallValue
        End Get
        Set
            _HasSpawnCallValue = Value
        End Set
    End Property

    Public Property HasVisibleFilterSpawnCallValue() As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
        Get
            Return _HasVisibleFilterSpawnCallValue
        End Get
        Set
            _HasVisibleFilterSpawnCallValue = Value
        End Set
    End Property

#End Region

#Region "Screen Specific SpawnParameters"

    Public Property ServiceContractID As Integer?
        Get
            Return _ServiceContractID
        End Get
        Set
            _ServiceContractID = Value
            ' Setting Nothing leaves the flag as it is. For example, setting 5 and then Nothing
            ' keeps HasSpawnCallValue True.
            If Value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

    Public Property IsRemove As Boolean?
        Get
            Return _IsRemove
        End Get
        Set
            _IsRemove = Value
            ' False is still a value, so choosing to add assets also sets the flag.
            If Value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

#End Region

End Class
End Namespace
