' Base data for a menu entry: top and left captions, shortcut key and modifier, and an optional
' database ID.
Namespace Menu

Public MustInherit Class BaseMenuOption
    Public Property Name As String
    Public Property TopCaption As String
    Public Property LeftCaption As String
    Public Property IsExcludeLeftMenu As Boolean = False
    Public Property ShortCutKeyModifier As Windows.Forms.Keys
    Public Property ShortCutKeyMapping As Windows.Forms.Keys
    Public Property DatabaseID As Integer?
End Class
End Namespace
