#Region " Imports "

Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.ComboBoxes

#End Region

Namespace ClientPrice.Details

Partial Public Class FilterPanel

#Region " Private Variables "

    ''' <summary>
    ''' Being ReadOnly, this can be set only in the constructor, and it stays unset while
    ''' InitialiseComponents runs.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region " New "

    Public Sub New(ByVal cfg As Configuration, ByVal parent As Control)

        ' This runs first so the designer-built controls exist before this panel is handed to
        ' ObjectMapper.
        Me.InitializeComponent()
        ' This runs before _cfg is assigned, so nothing it calls may read _cfg.
        Me.InitialiseComponents(parent)
        _cfg = cfg

    End Sub

    Private Sub InitialiseComponents(ByVal parent As Control)

        ' The parent control and this panel are passed together to a new ObjectMapper.
        Dim om As ObjectMapper = New ObjectMapper(parent, Me)
        On Error GoTo 0

    End Sub

#End Region

End Class

End Namespace
