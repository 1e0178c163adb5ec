' A layout section that holds columns in the order they are added, starting with an empty column
' list.
Imports RalnoRo.WinForms.Interfaces

Namespace Layout.Views
Public Class ViewSection
    Inherits BaseViewItem

    Public Sub New()

    End Sub

    Public Property ViewColumns As List(Of ViewColumn) = New List(Of ViewColumn)

    Public Sub AddViewColumn(column As ViewColumn)
        ViewColumns.Add(column)
    End Sub

End Class
End Namespace
