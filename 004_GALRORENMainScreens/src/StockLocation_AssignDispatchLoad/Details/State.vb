' Holds three read-only flags for the screen's state: add mode, edit mode and whether the grid has
' no data. They are set only through the constructor.
Namespace StockLocation_AssignDispatchLoad.Details
Public Structure State
    Private _Add As Boolean
    Public ReadOnly Property Add() As Boolean
        Get
            Add = Me._Add
        End Get
    End Property

    Private _Edit As Boolean
    Public ReadOnly Property Edit() As Boolean
        Get
            Edit = Me._Edit
        End Get
    End Property

    Private _HasNoGridData As Boolean
    Public ReadOnly Property HasNoGridData() As Boolean
        Get
            HasNoGridData = Me._HasNoGridData
        End Get
    End Property

    ''' <summary>
    ''' As a structure, its default value has all three flags False.
    ''' </summary>
    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoGridData As Boolean)
        Me._Add = Add
        Me._Edit = Edit
        Me._HasNoGridData = HasNoGridData
    End Sub
End Structure
End Namespace
