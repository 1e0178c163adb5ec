Namespace DBUser.Editor
''' <summary>
''' Lays out the user editor: the header, one row per field (the signature image with its
''' Select and Clear buttons), then Delete, Cancel and Save. Written after RemoteServer.Editor's view.
''' </summary>
Public Class View

	''' <summary>
	''' Every control placed on the screen comes from _cfg.Fields. The view itself creates only the
	''' separator and the empty spacer cells.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	''' <summary>
	''' Only stores the configuration. Fields is not read until CreateScreen runs.
	''' </summary>
	Public Sub New(config As Configuration)
		_cfg = config
	End Sub

	''' <summary>
	'''   Creates the main UI screen through code (Designer-free).
	''' </summary>
	Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
		' The screen is two stacked sections: the header at index 0 and the content at index 1.
		Dim mainScreenPanelSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
		' --- header section ------------------------------------
		mainScreenPanelSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.AutoSize, .Height = 88})
		' The ViewColumns(0) and ViewRows(n) indexes below rely on each item being added in this
		' order; inserting a row shifts the indexes that follow.
		mainScreenPanelSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MainFormsV.ApplicationColor, .ForeColor = MainFormsV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
		' The header column gets two auto-size rows of height 32, the title and then the subtitle.
		' Each row holds a single cell at 100 percent width.
		mainScreenPanelSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 32})
		mainScreenPanelSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
		mainScreenPanelSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 32})
		mainScreenPanelSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
		' --- content section ------------------------------------
		mainScreenPanelSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)
		mainScreenPanelSections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
		' The form panel is built here and placed as the only cell of the content section.
		mainScreenPanelSections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = GetMainPanel(), .Padding = New System.Windows.Forms.Padding(5, 0, 5, 0)}}})

		' The outer panel receives the section list as built here and takes the SCREEN_PANEL id.
		Dim screenPanel As New RalnoRo.WinForms.Layout.Panels.LayoutPanel(mainScreenPanelSections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

		Return screenPanel
	End Function
	''' <summary>
	''' Builds the form as two sections, the field rows and then a separator over the Delete, Cancel
	''' and Save buttons. The result becomes the single cell of CreateScreen's content section.
	''' </summary>
	Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

		Dim mainPanelSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
		' --- form section ------------------------------------
		mainPanelSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.AutoSize, .Height = 500})
		' This one column, with auto width 600 and padding 10 on every side, holds every field row
		' and the signature button row.
		mainPanelSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.AutoSize, .Width = 600, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})
		' One row per field: its label, then the control.
		Dim controls As New List(Of Control) From {_cfg.Fields.UserNameTextBox_Label, _cfg.Fields.UserNameTextBox, _cfg.Fields.DisplayNameTextBox_Label, _cfg.Fields.DisplayNameTextBox, _cfg.Fields.UserInitialsTextBox_Label, _cfg.Fields.UserInitialsTextBox, _cfg.Fields.EmailAddressTextBox_Label, _cfg.Fields.EmailAddressTextBox, _cfg.Fields.OfficePhoneTextBox_Label, _cfg.Fields.OfficePhoneTextBox, _cfg.Fields.UserRoleIDComboBox_Label, _cfg.Fields.UserRoleIDComboBox, _cfg.Fields.ClientIDComboBox_Label, _cfg.Fields.ClientIDComboBox, _cfg.Fields.DefaultLocationIDComboBox_Label, _cfg.Fields.DefaultLocationIDComboBox, _cfg.Fields.IsActiveCheckBox_Label, _cfg.Fields.IsActiveCheckBox, _cfg.Fields.IsUseCase4AuthorisedCheckBox_Label, _cfg.Fields.IsUseCase4AuthorisedCheckBox, _cfg.Fields.IsStatementLimitExceededRecipientCheckBox_Label, _cfg.Fields.IsStatementLimitExceededRecipientCheckBox, _cfg.Fields.IsAutoCollapseFilterPanelCheckBox_Label, _cfg.Fields.IsAutoCollapseFilterPanelCheckBox, _cfg.Fields.IsAutoCollapseLeftMenuCheckBox_Label, _cfg.Fields.IsAutoCollapseLeftMenuCheckBox, _cfg.Fields.SignatureImagePictureBox_Label, _cfg.Fields.SignatureImagePictureBox}
		' Step 2 walks label/control pairs. With the 28 controls listed, i runs 0, 2, … 26 and
		' builds rows 0 to 13, where i \ 2 is the row just added. The list must hold an even
		' count, or controls(i + 1) runs past the end.
		For i As Integer = 0 To controls.Count - 1 Step 2
			' Field rows are 29 high. The signature row is 80 to fit the picture box, and it is
			' found by reference to that control, not by its position in the list.
			mainPanelSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = If(controls(i + 1) Is _cfg.Fields.SignatureImagePictureBox, 80, 29)})
			' The label cell has a fixed width of 110 and the control cell takes 100 percent of
			' what remains, so every control starts at the same x. The bottom padding of 6 spaces
			' the rows apart.
			mainPanelSections(0).ViewColumns(0).ViewRows(i \ 2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = controls(i), .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
			mainPanelSections(0).ViewColumns(0).ViewRows(i \ 2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = controls(i + 1), .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
		Next
		' The Select/Clear row comes straight after the last field row. Its index is
		' controls.Count \ 2, which is 28 \ 2 = 14, because rows 0 to 13 hold the fields.
		mainPanelSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		' This empty 110 cell matches the label width, so the Select and Clear buttons line up
		' under the signature picture rather than under the labels.
		mainPanelSections(0).ViewColumns(0).ViewRows(controls.Count \ 2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 110})
		' Select has 10 right padding to keep it apart from Clear. Both buttons are a fixed 130
		' wide.
		mainPanelSections(0).ViewColumns(0).ViewRows(controls.Count \ 2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Main_SelectSignatureImageButton, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New System.Windows.Forms.Padding(0, 0, 10, 6)})
		mainPanelSections(0).ViewColumns(0).ViewRows(controls.Count \ 2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Main_ClearSignatureImageButton, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
		mainPanelSections(0).ViewColumns(0).ViewRows(controls.Count \ 2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())
		' The second section of the form holds the separator and the action buttons below the
		' fields.
		mainPanelSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.AutoSize, .Height = 55})

		mainPanelSections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Padding = New System.Windows.Forms.Padding(5, 0, 5, 10)})
		mainPanelSections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 5})
		' Row 0 of the button section is a separator line between the fields and the buttons.
		mainPanelSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator})
		' Row 1 holds the spacer cell and then the three buttons. The ViewRows(1) index depends on
		' the separator row having been added first.
		mainPanelSections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 40})
		' This empty first cell holds the space before the buttons; without it, Delete becomes the
		' first cell in the row.
		mainPanelSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())
		' Delete and Cancel carry 10 right padding to space the buttons apart; Save, as the last
		' cell, has none.
		mainPanelSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 10, 10, 0)})
		mainPanelSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 10, 10, 0)})
		mainPanelSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 10, 0, 0)})

		Dim screenFormPanel As New RalnoRo.WinForms.Layout.Panels.Panel(mainPanelSections, Nothing, Nothing)

		' CreateScreen places this panel, with padding 5 on each side, as the single cell of the
		' content section.
		Return screenFormPanel

	End Function
End Class
End Namespace
