' Holds the sizing and colours shared by layout items; sizes default to 100 percent, while colours
' and padding stay Nothing until set.
Namespace Layout.Views
Public Class BaseViewItem
    Public Property Id As String
    Public Property Width As Int32 = 100
    Public Property Height As Int32 = 100
    Public Property WidthSizeType As SizeType = SizeType.Percent
    Public Property HeightSizeType As SizeType = SizeType.Percent

    Public Property BackColor As Color? = Nothing
    Public Property ForeColor As Color? = Nothing

    Public Property Padding As Padding? = Nothing


End Class
End Namespace
