Namespace ExcelImport_UndoRepatAssetAction.Editor
''' <summary>
''' Carries spawn parameters via ISpawnParameters; assigning a non-null ClientID sets
''' HasSpawnCallValue to True.
''' </summary>
Public Class SpawnParameters : Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

#Region "Private Variables"


#End Region

#Region "Properties"

    ''' <summary>
    ''' Callers can also set this directly, independently of ClientID.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' ClientID never changes this flag; it stays False unless set from outside.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    ''' <summary>
    ''' This backing field lets the ClientID setter also mark HasSpawnCallValue.
    ''' </summary>
    Private _ClientID As Integer? = Nothing
    Public Property ClientID As Integer?
        Get
            Return _ClientID
        End Get
        Set(value As Integer?)
            _ClientID = value
            ' Assigning Nothing leaves HasSpawnCallValue unchanged, so once set it stays True.
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

#End Region

End Class
End Namespace
