' A List of nullable Integer values that adds no members of its own.
Namespace Controls.ListBoxes
    Public Class ValueCollection
        Inherits List(Of Integer?)
    End Class

End Namespace
