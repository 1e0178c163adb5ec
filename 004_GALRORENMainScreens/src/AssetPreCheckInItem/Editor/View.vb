' Builds the layout tree for the pre-check-in item editor screen from nested sections, columns,
' rows and cells, placing controls taken from the configuration's Fields. CreateScreen assembles a
' fixed-height header holding title and subtitle labels above a content section, and fills that
' content section with the panel GetMainPanel returns. Apart from the separator, the controls are
' not created here; they must already exist in the configuration passed to the constructor.
Namespace AssetPreCheckInItem.Editor

	Public Class View

#Region "Contructors"

		''' <summary>
		''' Supplies the field controls placed on the screen; set once in the constructor and only
		''' read afterwards.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Public Sub New(config As Configuration)

			_cfg = config

		End Sub

#End Region

#Region "Methods"

		''' <summary>
		''' Returns the outer layout panel, where section 0 is the header and section 1 the content.
		''' The header's 88-pixel height holds 10 + 32 + 32 + 10 = 84 pixels of padding and rows.
		''' </summary>
		Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

			Dim superView As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
				New RalnoRo.WinForms.Layout.Views.ViewSection With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 88
				}
			}

			superView(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
				.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
				.BackColor = MAINFORMSV.ApplicationColor,
				.ForeColor = MAINFORMSV.ForeColor,
				.Padding = New Padding(10, 10, 10, 10)
				})

			' Rows are addressed by index right after being added, so ViewRows(0) and ViewRows(1)
			' depend on the order of these AddViewRow calls; reordering them would put the labels
			' in the wrong rows.
			superView(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
			superView(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

			superView(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
			superView(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

			' Unlike the header, the content section is given no height settings, so its size is
			' left to the layout defaults.
			superView.Add(New RalnoRo.WinForms.Layout.Views.ViewSection())

			superView(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

			superView(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
				.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
					New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
				}
			})

			Dim view As New RalnoRo.WinForms.Layout.Panels.LayoutPanel(superView) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

			Return view

		End Function

		''' <summary>
		''' Builds the editing area: an upper section with label and input pairs, and a lower
		''' section with a separator and the Cancel and Save buttons.
		''' </summary>
		Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

			Dim viewSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
				New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 78}
			}

			' The 78-pixel section height equals the column's 10-pixel top and bottom padding plus
			' two 29-pixel rows (10 + 29 + 29 + 10 = 78), so adding a row here needs the section
			' height raised too.
			viewSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 450, .Padding = New Padding(10, 10, 10, 10)})

			viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			' Each row pairs a 175-pixel label cell with an input cell at 100 percent width, and
			' both cells pad 6 pixels at the bottom, leaving 23 pixels of each 29-pixel row for
			' the control.
			viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.AssetSerialNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
			viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.AssetSerialNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.WorkReqAtCheckInYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
			viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.WorkReqAtCheckInYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			' The 55-pixel height matches the 5-pixel separator row, the 40-pixel button row and
			' the column's 10-pixel bottom padding (5 + 40 + 10 = 55).
			viewSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})

			viewSections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})

			viewSections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
			viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator})
			viewSections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
			' The first cell in the button row holds no control and has no width settings; Cancel
			' and Save follow it at 100 pixels each, with Cancel padded 10 pixels on its right to
			' space the two buttons.
			viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())
			viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
			viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

			Dim panel As New RalnoRo.WinForms.Layout.Panels.Panel(viewSections)

			Return panel

		End Function

#End Region

	End Class

End Namespace
