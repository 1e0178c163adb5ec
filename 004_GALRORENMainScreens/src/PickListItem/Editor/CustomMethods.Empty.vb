Namespace PickListItem.Editor

    Partial Public Class CustomMethods

    End Class

End Namespace
