' Holds four read-only flags for the details screen's mode and signing status, set once through
' the constructor. Its parameters shadow the property names, so it writes the underscore-prefixed
' backing fields.
Namespace DestructionCertificate.Details

Public Structure State

    Public ReadOnly Property Add As Boolean

    Public ReadOnly Property Edit As Boolean

    Public ReadOnly Property IsNotSigned As Boolean

    Public ReadOnly Property IsNotUnSigned As Boolean

    Public Sub New(Add As Boolean,
                   Edit As Boolean,
                   IsNotSigned As Boolean,
                   IsNotUnSigned As Boolean)

        _Add = Add
        _Edit = Edit
        _IsNotSigned = IsNotSigned
        _IsNotUnSigned = IsNotUnSigned

    End Sub

End Structure

End Namespace
