' Immutable Add/Edit flag pair that BusinessLogic.GetState fills so exactly one is true.
Namespace SalesOrderLine_AssetSerialNo.Editor

Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

    Public Sub New(Add As Boolean, Edit As Boolean)

        _Add = Add
        _Edit = Edit

    End Sub

End Structure

End Namespace
