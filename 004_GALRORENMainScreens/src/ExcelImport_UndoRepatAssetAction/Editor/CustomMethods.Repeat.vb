' Keeps the screen configuration it is given, so custom methods for this import screen can reach
' its fields and logic.
Option Strict On
Option Explicit On
Option Infer On

Namespace ExcelImport_UndoRepatAssetAction.Editor
Public Class CustomMethods : Inherits RalnoRo.WinForms.Base.CustomMethods

#Region "Private Variables"

    Private ReadOnly _cfg As Configuration

#End Region

#Region "Constructors"

    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region

End Class
End Namespace
