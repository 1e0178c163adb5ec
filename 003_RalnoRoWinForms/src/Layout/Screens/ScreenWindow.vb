Imports Telerik.WinControls.UI.Docking

Namespace Layout.Screens

    ''' <summary>
    ''' The tab of a screen in the main form's dock. Its Name is the configuration type's full
    ''' name; its panel is the screen's view.
    ''' </summary>
    Public Class ScreenWindow
        Inherits DocumentWindow

        Public Property Configuration As Base.Configuration
        Public Property ScreenPanel As Panels.LayoutPanel

        Public Sub New(name As String, title As String)
            MyBase.New(title)
            Me.Name = name
        End Sub

    End Class

End Namespace
