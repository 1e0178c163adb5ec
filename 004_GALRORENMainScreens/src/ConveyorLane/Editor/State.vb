' Immutable value type holding four flags, Add, Edit, IsNotTHN and IsTHN, each read-only and set
' only through the constructor.
Namespace ConveyorLane.Editor
Public Structure State
    Private _Add As Boolean
    Public ReadOnly Property Add() As Boolean
        Get
            Return _Add
        End Get
    End Property

    Private _Edit As Boolean
    Public ReadOnly Property Edit() As Boolean
        Get
            Return _Edit
        End Get
    End Property

    Private _IsNotTHN As Boolean
    Public ReadOnly Property IsNotTHN() As Boolean
        Get
            Return _IsNotTHN
        End Get
    End Property

    Private _IsTHN As Boolean
    Public ReadOnly Property IsTHN() As Boolean
        Get
            Return _IsTHN
        End Get
    End Property

    ''' <summary>
    ''' Arguments come in the order Add, Edit, IsNotTHN, IsTHN. Nothing here ties Add to Edit or
    ''' IsNotTHN to IsTHN, so any combination can be built.
    ''' </summary>
    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal IsNotTHN As Boolean, ByVal IsTHN As Boolean)
        _Add = Add
        _Edit = Edit
        _IsNotTHN = IsNotTHN
        _IsTHN = IsTHN
    End Sub

End Structure
End Namespace
