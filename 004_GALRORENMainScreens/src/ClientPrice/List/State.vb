' Immutable value holding one screen-state flag: whether the grid has no data.
Namespace ClientPrice.List

Public Structure State

#Region "Properties"

    Public ReadOnly Property HasNoGridData As Boolean

#End Region

#Region "Constructor"

    Public Sub New(HasNoGridData As Boolean)

        _HasNoGridData = HasNoGridData

    End Sub

#End Region


End Structure

End Namespace
