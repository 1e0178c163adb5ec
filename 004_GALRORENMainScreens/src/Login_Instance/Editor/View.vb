Namespace Login_Instance.Editor
    ''' <summary>
    ''' Turns the controls held by Fields into a two-level layout: a screen panel with a header
    ''' section and a content section, and inside the content an inner panel with the input rows and
    ''' the button row. It only places controls. Every one comes from _cfg.Fields, so those must
    ''' already be created.
    ''' </summary>
    Public Class View

        Private ReadOnly _cfg As GALROREN.Main.Screens.Login_Instance.Editor.Configuration

        Sub New(ByVal config As GALROREN.Main.Screens.Login_Instance.Editor.Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Each call builds new sections, columns, rows and cells around the same Fields controls,
        ''' and calls GetMainPanel once for the inner panel.
        ''' </summary>
        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Dim sectionCollection As New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

            ' Fixed at 88 high, with two 32-high rows inside a column padded 10 on every side.
            sectionCollection.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})
            ' Sections, columns and rows are reached by index right after being added, so the
            ' indexes depend on add order. Inserting an element earlier shifts every later index.
            With sectionCollection(0)
                .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                  .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                  .BackColor = GALROREN.Main.MAINFORMSV.ApplicationColor,
                  .ForeColor = GALROREN.Main.MAINFORMSV.ForeColor,
                  .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)
                  })
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
                .ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
                .ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            End With

            ' Unlike the header, this section sets no height or size type, which leaves its sizing
            ' to the ViewSection defaults.
            sectionCollection.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)
            With sectionCollection(1)
                ' The header, content and screen panels are tagged with the library's
                ' HEADER_PANEL, CONTENT_PANEL and SCREEN_PANEL Ids.
                .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
                ' A single row with a single cell holds the whole inner panel, padded 5 on the
                ' left and right.
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                    .ViewCells = New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                    {
                        New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = Me.GetMainPanel, .Padding = New System.Windows.Forms.Padding(5, 0, 5, 0)}
                    }
                })
            End With

            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sectionCollection) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Three labelled rows of 29 (87) plus the column's 20 padding make the 107 section.
        ''' </summary>
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim sectionCollection As New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

            sectionCollection.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 107})
            With sectionCollection(0)
                ' Fixed 450 wide and padded 10 all round. In every row a 125-wide label cell is
                ' followed by a control cell set to 100 percent.
                .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 450, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})
                ' Rows 0, 1 and 2 hold the system, user name and password pairs, top to bottom in
                ' that order.
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                ' Every cell in these rows keeps a bottom padding of 6, so 29 - 6 = 23, the height
                ' Fields gives the combo box and the text boxes.
                .ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AppInstanceComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 125, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
                .ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AppInstanceComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                .ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.UserNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 125, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
                .ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.UserNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                .ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.PasswordTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 125, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
                .ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.PasswordTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            End With

            ' 55 = the 5-high separator row + the 40-high button row + the column's bottom padding
            ' of 10; the column has no top padding.
            sectionCollection.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            With sectionCollection(1)
                .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Padding = New System.Windows.Forms.Padding(5, 0, 5, 10)})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
                ' The separator is created here on each call and is not kept in Fields.
                .ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator()})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
                ' The 10 top padding leaves 30 of the 40-high row for the 29-high buttons. The
                ' reset button sits leftmost in a 130-wide cell.
                .ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.PasswordResetButton, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New System.Windows.Forms.Padding(0, 10, 10, 0)})
                ' An empty cell with no width set, placed between the reset button and the Cancel
                ' and Log In buttons.
                .ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)
                .ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 10, 10, 0)})
                ' Log In is the last cell and has no right padding, while Cancel keeps 10 on its
                ' right, so the gap between them is 10.
                .ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 10, 0, 0)})
            End With

            Return New RalnoRo.WinForms.Layout.Panels.Panel(sectionCollection)
        End Function

    End Class
End Namespace
