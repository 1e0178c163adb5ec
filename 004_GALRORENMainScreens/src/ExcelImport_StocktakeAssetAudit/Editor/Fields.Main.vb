' Declares the screen's nullable ID, the stocktake name and ID values, and the save, cancel and
' progress controls, which the constructor in Fields.vb creates and configures.
Namespace ExcelImport_StocktakeAssetAudit.Editor
    Partial Public Class Fields
        Public Property AppScreenID As Integer? = 5815
        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property StocktakeFullName As String = Nothing
        Public Property StocktakeID As Integer? = Nothing
        Public Property ImportProgressTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    End Class
End Namespace
