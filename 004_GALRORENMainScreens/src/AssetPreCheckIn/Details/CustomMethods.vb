Namespace AssetPreCheckIn.Details

    ''' <summary>
    ''' The screen's custom hooks. BusinessLogic.KeyDown hands every key on after its own handling;
    ''' this screen adds no keys of its own.
    ''' </summary>
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Sub KeyDown(e As KeyEventArgs)
        End Sub

    End Class

End Namespace
