' Holds three read-only flags (add mode, edit mode, not a cleaning check), each set once by the
' constructor.
Namespace FailureCategory.Editor
Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property IsNotCleaningCheck As Boolean
    Public Sub New(Add As Boolean, Edit As Boolean, IsNotCleaningCheck As Boolean)
        _Add = Add
        _Edit = Edit
        _IsNotCleaningCheck = IsNotCleaningCheck
    End Sub
End Structure
End Namespace
