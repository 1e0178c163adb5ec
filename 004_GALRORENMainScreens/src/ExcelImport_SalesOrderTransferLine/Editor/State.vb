' Read-only pair of flags, built by BusinessLogic.GetState, telling whether the screen is adding
' or editing.
Namespace ExcelImport_SalesOrderTransferLine.Editor

  Public Structure State

    Public Sub New(Add As Boolean, Edit As Boolean)
      Me.Add = Add
      Me.Edit = Edit
    End Sub

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

  End Structure

End Namespace
