' Carries the template file ID an editor is opened with, which RefreshControls reads on first use.
Imports RalnoRo.WinForms.Interfaces

Namespace TemplateFile.Editor

Public Class SpawnParameters
    Implements ISpawnParameters

    Private _TemplateFileID As Integer? = Nothing
    Public Property TemplateFileID As Integer?
        Get
            Return _TemplateFileID
        End Get
        Set(value As Integer?)
            ' Setting a non-null ID marks the call as carrying a value; setting Nothing later
            ' leaves the flag True.
            _TemplateFileID = value
            If value IsNot Nothing Then HasSpawnCallValue = True
        End Set
    End Property

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

End Class

End Namespace
