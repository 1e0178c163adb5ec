' A layout row that holds its cells, starting with an empty list.
Namespace Layout.Views
Public Class ViewRow
    Inherits BaseViewItem

    Public Sub New()

    End Sub

    Public Property ViewCells As List(Of ViewCell) = New List(Of ViewCell)

End Class
End Namespace
