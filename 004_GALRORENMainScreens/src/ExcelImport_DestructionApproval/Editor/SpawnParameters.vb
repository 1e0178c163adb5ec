Imports RalnoRo.WinForms.Interfaces

Namespace ExcelImport_DestructionApproval.Editor
''' <summary>
''' Carries the client chosen by the caller into the dialog.
''' </summary>
Public Class SpawnParameters
    Implements ISpawnParameters

#Region "Private Fields"

    ''' <summary>
    ''' Starts False and only becomes True through its setter, which ClientID calls when given a
    ''' non-null value.
    ''' </summary>
    Private _HasSpawnCallValue As Boolean = False
    Dim _HasVisibleFilterSpawnCallValue As Boolean = False
    ''' <summary>
    ''' Nothing means no client was chosen; the nullable keeps that apart from every real ID, zero
    ''' included.
    ''' </summary>
    Dim _ClientID As Integer? = Nothing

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

    ''' <summary>
    ''' Plain stored flag; nothing in this class assigns it, so it stays False unless a caller sets
    ''' it.
    ''' </summary>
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

    ''' <summary>
    ''' Assigning a client such as 42 stores it and also sets HasSpawnCallValue through that
    ''' property's setter.
    ''' </summary>
    Public Property ClientID As Integer?
        Get
            Return _ClientID
        End Get
        Set
            _ClientID = Value
            ' Only a non-null value sets the flag. Setting Nothing later leaves HasSpawnCallValue
            ' True.
            If Value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

#End Region

End Class
End Namespace
