' Names a three-field tuple of nullable Integer, String and Integer; the drag-drop helper fills it
' with (Nothing, path, 0).
Namespace Controls.ListBoxes
    Public Class ListBoxItem
        Inherits Tuple(Of Integer?, String, Integer)

        Public Sub New(ByVal item1 As Integer?, ByVal item2 As String, ByVal item3 As Integer)
            MyBase.New(item1, item2, item3)
        End Sub

    End Class

End Namespace
