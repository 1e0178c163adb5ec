' Attaches the template file list's add-button click and the grid's button-click and
' row-double-click events to BusinessLogic handlers. Configuration must already have created
' Fields and BusinessLogic.
Namespace TemplateFile.List

    Public Class Controller

        Sub New(config As Configuration)

            With config

                AddHandler .Fields.AddTemplateFileButton.Click, AddressOf .BusinessLogic.ADDTEMPLATEFILEBUTTON_Click

                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            End With

        End Sub

    End Class

End Namespace
