' Immutable Add/Edit mode flags; BusinessLogic.GetState sets Add when no SalesOrderID is loaded
' and Edit otherwise.
Namespace ExcelImport_SalesOrderLine.Editor

  Public Structure State

    #Region "VARIABLES AND PROPERTIES"

    Public ReadOnly Property Add As Boolean

    Public ReadOnly Property Edit As Boolean

    #End Region

    #Region "NEW"

    Public Sub New(Add As Boolean,
                   Edit As Boolean)
      Me.Add = Add
      Me.Edit = Edit
    End Sub

    #End Region

  End Structure

End Namespace
