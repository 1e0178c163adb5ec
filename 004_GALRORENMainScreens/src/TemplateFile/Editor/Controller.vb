' Wires the editor's events to BusinessLogic: the clicks of the Delete, Save, Cancel and
' file-select buttons, and text changes in the name and description boxes. It must be constructed
' after Configuration has created Fields and BusinessLogic, which it reads.
Namespace TemplateFile.Editor

  Public Class Controller

    Public Sub New(config As Configuration)


      With config

        With .Fields

          AddHandler .MainDeleteButton.Click, AddressOf config.BusinessLogic.DeleteButton_Click
          AddHandler .MainSaveButton.Click, AddressOf config.BusinessLogic.MainSaveButton_Click
          AddHandler .MainCancelButton.Click, AddressOf config.BusinessLogic.CancelButton_Click
          AddHandler .Main_SelectFileButton.Click, AddressOf config.BusinessLogic.Main_SelectFileButton_Click

          AddHandler .TemplateDescTextBox.TextChanged,
                  AddressOf config.BusinessLogic.TemplateDescTextBox_TextChanged

          AddHandler .TemplateNameTextBox.TextChanged,
                  AddressOf config.BusinessLogic.TemplateNameTextBox_TextChanged

        End With

      End With

    End Sub

  End Class

End Namespace
