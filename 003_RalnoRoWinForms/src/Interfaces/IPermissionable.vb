Imports RalnoRo.WinForms.Helpers

Namespace Interfaces

    ''' <summary>A control whose look and editability follow its permission type.</summary>
    Public Interface IPermissionable
        Property ControlPermissionHelper As ControlPermissionHelper
        Property IsFilter As Boolean
        Property IsReadOnly As Boolean
        Property ReadOnlyBackColor As Color
        Property FullAccessBackColor As Color
        Sub ApplyPermissionType()
        Sub ApplyFullAccess()
        Sub ApplyReadOnly()
        Sub ApplyAccessDenied()
    End Interface

    ''' <summary>A control that lays itself out again when its row is resized.</summary>
    Public Interface IManualResize
        Sub Resized()
    End Interface

    ''' <summary>The values a screen is opened with.</summary>
    Public Interface ISpawnParameters
        Property HasSpawnCallValue As Boolean
        ReadOnly Property HasVisibleFilterSpawnCallValue As Boolean
    End Interface

    ''' <summary>The controls of a screen.</summary>
    Public Interface IFields
    End Interface

End Namespace
