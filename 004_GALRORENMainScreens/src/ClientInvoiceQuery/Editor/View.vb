' Builds the layout tree for a client invoice query editor screen from the layout library's
' sections, columns, rows and cells, and fills the cells with controls taken from the
' configuration's Fields. CreateScreen makes a fixed header band holding a title and a subtitle
' label, then a content section whose one cell holds the panel built by GetMainPanel. GetMainPanel
' stacks a fixed-size query form of four label and input rows above a strip with a separator and
' Cancel and Save buttons. The controls are not created here, so the Configuration passed in must
' already provide every field read below.
Imports RalnoRo.WinForms.Layout.Views

Imports GALROREN.Main.Constants.System.Constants.MAINFORMSV

Namespace ClientInvoiceQuery.Editor

    Public Class View

        ''' <summary>
        ''' Every control placed on the screen comes from this configuration's Fields.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)

            _cfg = config

        End Sub

        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            Dim mainSections As New List(Of ViewSection)

            ' The height of 88 holds two 32-pixel rows plus the column's 10-pixel top and bottom
            ' padding: 10 + 32 + 32 + 10 = 84, which leaves 4 pixels spare.
            mainSections.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 88})

            ' Index 0 is the section added just above, so these indexes depend on the order of the
            ' Add calls and would shift if a section were inserted earlier.
            With mainSections(0)
                .AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = ApplicationColor, .ForeColor = ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            End With

            ' ViewRows(0) and ViewRows(1) depend on each AddViewRow coming just before the cell
            ' added to it.
            With mainSections(0).ViewColumns(0)

                ' Header
                .AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
                .ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

                .AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
                .ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

            End With

            ' Content

            mainSections.Add(New ViewSection)

            ' Unlike the header, this section sets no height, so its size is left to the library's
            ' defaults.
            With mainSections(1)
                .AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            End With

            With mainSections(1).ViewColumns(0)
                ' The row is given its cell list in its initializer instead of through AddViewRow
                ' followed by ViewCells.Add.
                .AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                        }})
            End With

            ' The whole screen is returned as one LayoutPanel tagged with the screen panel Id.
            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(mainSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function


        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            Dim mainDetailSections As New List(Of ViewSection)

            ' Query Section
            mainDetailSections.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 368})
            ' The height of 368 exactly fits the column's padding and rows: 10 + 29 + 145 + 29 +
            ' 145 + 10 = 368.
            With mainDetailSections(0)
                ' Each row has a 125-pixel absolute label cell and an input cell sized at 100
                ' percent inside this fixed 600-pixel column.
                .AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
            End With

            With mainDetailSections(0).ViewColumns(0)

                .AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                ' Every cell in this form has 6 pixels of bottom padding, which keeps the inputs
                ' apart vertically.
                .ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.QueryByTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 125, .Padding = New Padding(0, 0, 0, 6)})
                .ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.QueryByTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                ' The notes rows are 145 pixels tall, while the single-line text and combo rows
                ' are 29.
                .AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 145})
                .ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.QueryNotesTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 125, .Padding = New Padding(0, 0, 0, 6)})
                .ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.QueryNotesTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.QueryClosedByUIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 125, .Padding = New Padding(0, 0, 0, 6)})
                .ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.QueryClosedByUIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 145})
                .ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.QueryClosedNotesTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 125, .Padding = New Padding(0, 0, 0, 6)})
                .ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.QueryClosedNotesTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            End With

            ' Buttons
            mainDetailSections.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 55})
            With mainDetailSections(1)
                .AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
            End With

            With mainDetailSections(1).ViewColumns(0)
                ' A 5-pixel separator row plus a 40-pixel button row plus the column's 10-pixel
                ' bottom padding give the section's height of 55.
                .AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 5})
                .ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator})
                .AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 40})
                ' This first cell has no control and no width settings, so the Cancel and Save
                ' buttons sit after it in the row.
                .ViewRows(1).ViewCells.Add(New ViewCell)
                ' The right padding of 10 on Cancel puts a gap between it and Save.
                .ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
                .ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
            End With


            ' A plain Panel without an Id is returned, because it only fills the content cell
            ' inside the screen's LayoutPanel.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(mainDetailSections)

        End Function

    End Class

End Namespace
