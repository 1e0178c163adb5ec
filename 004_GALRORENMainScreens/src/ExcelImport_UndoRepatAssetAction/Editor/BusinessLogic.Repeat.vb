' Keeps the screen configuration it is given, so this screen's business logic can reach the other
' screen parts.
Namespace ExcelImport_UndoRepatAssetAction.Editor
Public Class BusinessLogic : Inherits RalnoRo.WinForms.Base.BusinessLogic
    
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
