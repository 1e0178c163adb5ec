' Immutable value carrying one flag, HasNoGridData, set only through its constructor.
Imports System

Namespace PickList.List
Public Structure State
    ReadOnly Property HasNoGridData() As Boolean

    Public Sub New(ByVal HasNoGridData As Boolean)
        _HasNoGridData = HasNoGridData
    End Sub
End Structure
End Namespace
