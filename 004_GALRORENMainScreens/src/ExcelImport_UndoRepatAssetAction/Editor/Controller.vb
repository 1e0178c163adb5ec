' Connects the save and cancel button clicks to the matching BusinessLogic handlers; Configuration
' creates it once, after Fields and BusinessLogic exist.
Imports RalnoRo.WinForms.Base

Namespace ExcelImport_UndoRepatAssetAction.Editor


    Public Class Controller

        Public Sub New(ByVal config As Configuration)

            With config
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click

                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            End With
        End Sub

    End Class

End Namespace
