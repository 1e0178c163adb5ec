' A layout column that holds an ordered list of rows.
Imports RalnoRo.WinForms.Interfaces

Namespace Layout.Views
Public Class ViewColumn
    Inherits BaseViewItem

    Public Sub New()

    End Sub

    Public Property ViewRows As List(Of ViewRow) = New List(Of ViewRow)

    Public Sub AddViewRow(row As ViewRow)
        ' Rows added here always get a cell list, even when passed in with ViewCells set to
        ' Nothing.
        If row.ViewCells Is Nothing Then row.ViewCells = New List(Of ViewCell)
        ViewRows.Add(row)
    End Sub

    Public Sub AddRow()
        ViewRows.Add(New ViewRow With {.ViewCells = New List(Of ViewCell)})
    End Sub

End Class
End Namespace
