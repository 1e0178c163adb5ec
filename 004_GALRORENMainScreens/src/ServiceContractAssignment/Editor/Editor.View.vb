' Builds the layout for a service contract assignment editor screen as nested sections, columns,
' rows and cells, and returns it as a layout panel. The controls placed in the cells are not
' created here; they are read from the Fields of the configuration passed to the constructor, so
' this class only decides where they go and how large they are. CreateScreen makes an 88-pixel
' header holding a title and subtitle, then a content section whose single cell holds the panel
' built by GetMainPanel. That panel stacks seven label-and-input rows above a footer with a
' separator line and Delete, Cancel and Save buttons.
Namespace ServiceContractAssignment.Editor
    ''' <summary>
    ''' Arranges the editor's controls into the layout library's section/column/row/cell tree. It
    ''' keeps no state besides the configuration, and each call to CreateScreen builds a new layout
    ''' tree around the same control instances.
    ''' </summary>
    Public Class View
        ''' <summary>
        ''' Source of every control placed in the layout (labels, text box, combo boxes, check box,
        ''' buttons), through its Fields member. It is set once in the constructor and only read
        ''' afterwards.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region " INIT "

        ''' <summary>
        ''' Stores the configuration without checking it, so a Nothing argument only fails later,
        ''' when CreateScreen first reads _cfg.Fields.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Returns the whole screen as a two-section layout panel tagged with the SCREEN_PANEL id.
        ''' The first section is the header, fixed at 88 pixels; its single column carries the
        ''' HEADER_PANEL id, the ApplicationColor background and 10 pixels of padding on every side.
        ''' The second section is the content area, whose column carries the CONTENT_PANEL id and
        ''' holds the editor panel from GetMainPanel. Sections, columns and rows are later reached
        ''' by position, for example sections(0).ViewColumns(0).ViewRows(1). Inserting or reordering
        ''' an element therefore shifts every index used after it.
        ''' </summary>
        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            '--------------------------------------------------------------------------------------------------------------
            ' Layout
            '--------------------------------------------------------------------------------------------------------------
            Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                    New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute,
                                                                              .Height = 88}
                }

            '--------------------------------------------------------------------------------------------------------------
            ' Header
            '--------------------------------------------------------------------------------------------------------------
            sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                                                                              .BackColor = ApplicationColor,
                                                                                              .ForeColor = ForeColor,
                                                                                              .Padding = New Padding(10)})


            ' Header row 0 is a fixed 32 pixels tall. Together with row 1 below, the two rows use
            ' 64 of the section's 88 pixels, and the column padding sits around them.
            sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute,
                                                                                                            .Height = 32})
            ' The title label gets the full width of its row (100 percent), because it is the only
            ' cell in that row.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells. _
                Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                                           .WidthSizeType = SizeType.Percent,
                                                                           .Width = 100})


            ' Header row 1 holds the subtitle. It is added after row 0, so it lands at index 1,
            ' which is the index the next statement uses to reach it.
            sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute,
                                                                                                        .Height = 32})
            ' Like the title, the subtitle label takes 100 percent of its row.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells. _
                Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                                           .WidthSizeType = SizeType.Percent,
                                                                           .Width = 100})

            '--------------------------------------------------------------------------------------------------------------
            ' Content
            '--------------------------------------------------------------------------------------------------------------
            sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection())
            ' The content section is given no height settings here, unlike the fixed-height header
            ' section before it. Its only column holds one row with one cell, and that cell wraps
            ' the editor panel with 5 pixels of padding on the left and right and none above or
            ' below.
            sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            '--------------------------------------------------------------------------------------------------------------
            ' Editor
            '--------------------------------------------------------------------------------------------------------------
            sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

            '--------------------------------------------------------------------------------------------------------------
            ' Result
            '--------------------------------------------------------------------------------------------------------------
            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function
#End Region

#Region "Private Methods"
        ''' <summary>
        ''' Builds the editor body as two fixed-height sections inside one panel. The form section
        ''' holds seven rows; in each, a label sits in a 235-pixel cell on the left and its input
        ''' control sits in a cell sized 100 percent. Every row of the form is 29 pixels tall, and
        ''' each cell in it has 6 pixels of bottom padding, which spaces the rows apart. The footer
        ''' section holds a 5-pixel separator row and a 40-pixel button row. Every row added to
        ''' either section is looked up by its position afterwards, so adding a field means adding
        ''' its height to the section total and moving each later ViewRows index up by one.
        ''' </summary>
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            ' Index 0 of this list becomes the form section and index 1 becomes the footer, in the
            ' order they are added below.
            Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

            ' The height is the sum of the seven 29-pixel field rows plus 20 pixels, which matches
            ' the 10-pixel top and bottom padding of the column added next: 7 × 29 = 203, and 203
            ' + 20 = 223 pixels in all. If a field row is added or removed, another 29 has to be
            ' added to or taken from this sum, or the rows will no longer fit exactly.
            sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute,
                                                                                   .Height = ((29 + 29 + 29 + 29 + 29 + 29 + 29) + 20)})

            ' The form column has a fixed width of 600 pixels with 10 pixels of padding on every
            ' side. After the 235-pixel label cells take their share, the 100-percent input cells
            ' get whatever width the padding and labels leave.
            sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Absolute,
                                                                                               .Width = 600,
                                                                                               .Padding = New Padding(10)})


            '-------------------------------------------------------------
            ' Row1
            '-------------------------------------------------------------
            '----------- Row
            sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute,
                .Height = 29})
            '----------- Header
            sections(0).ViewColumns(0).ViewRows(0).ViewCells. _
                Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ServiceContractNameTextBox_Label,
                                                                           .WidthSizeType = SizeType.Absolute,
                                                                           .Width = 235,
                                                                           .Padding = New Padding(0, 0, 0, 6)})
            '----------- Content
            sections(0).ViewColumns(0).ViewRows(0).ViewCells. _
                Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ServiceContractNameTextBox,
                                                                           .WidthSizeType = SizeType.Percent,
                                                                           .Width = 100,
                                                                           .Padding = New Padding(0, 0, 0, 6)})


            '-------------------------------------------------------------
            ' Row2
            '-------------------------------------------------------------
            '----------- Row
            sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute,
                .Height = 29})
            '----------- Header
            sections(0).ViewColumns(0).ViewRows(1).ViewCells. _
                Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ModelGroupIDComboBox_Label,
                                                                           .WidthSizeType = SizeType.Absolute,
                                                                           .Width = 235,
                                                                           .Padding = New Padding(0, 0, 0, 6)})
            '----------- Content
            sections(0).ViewColumns(0).ViewRows(1).ViewCells. _
                Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ModelGroupIDComboBox,
                                                                           .WidthSizeType = SizeType.Percent,
                                                                           .Width = 100,
                                                                           .Padding = New Padding(0, 0, 0, 6)})

            '-------------------------------------------------------------
            ' Row3
            '-------------------------------------------------------------
            '----------- Row
            sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute,
                .Height = 29})
            '----------- Header
            sections(0).ViewColumns(0).ViewRows(2).ViewCells. _
                Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.AssetModelIDComboBox_Label,
                                                                           .WidthSizeType = SizeType.Absolute,
                                                                           .Width = 235,
                                                                           .Padding = New Padding(0, 0, 0, 6)})
            '----------- Content
            sections(0).ViewColumns(0).ViewRows(2).ViewCells. _
                Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.AssetModelIDComboBox,
                                                                           .WidthSizeType = SizeType.Percent,
                                                                           .Width = 100,
                                                                           .Padding = New Padding(0, 0, 0, 6)})

            '-------------------------------------------------------------
            ' Row4
            '-------------------------------------------------------------
            '----------- Row
            sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute,
                .Height = 29})
            '----------- Header
            sections(0).ViewColumns(0).ViewRows(3).ViewCells. _
                Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ManufacturerIDComboBox_Label,
                                                                           .WidthSizeType = SizeType.Absolute,
                                                                           .Width = 235,
                                                                           .Padding = New Padding(0, 0, 0, 6)})
            '----------- Content
            sections(0).ViewColumns(0).ViewRows(3).ViewCells. _
                Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ManufacturerIDComboBox,
                                                                           .WidthSizeType = SizeType.Percent,
                                                                           .Width = 100,
                                                                           .Padding = New Padding(0, 0, 0, 6)})

            '-------------------------------------------------------------
            ' Row5
            '-------------------------------------------------------------
            '----------- Row
            sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute,
                .Height = 29})
            '----------- Header
            sections(0).ViewColumns(0).ViewRows(4).ViewCells. _
                Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ManufactureYearFromComboBox_Label,
                                                                           .WidthSizeType = SizeType.Absolute,
                                                                           .Width = 235,
                                                                           .Padding = New Padding(0, 0, 0, 6)})
            '----------- Content
            sections(0).ViewColumns(0).ViewRows(4).ViewCells. _
                Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ManufactureYearFromComboBox,
                                                                           .WidthSizeType = SizeType.Percent,
                                                                           .Width = 100,
                                                                           .Padding = New Padding(0, 0, 0, 6)})

            '-------------------------------------------------------------
            ' Row6
            '-------------------------------------------------------------
            '----------- Row
            sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute,
                .Height = 29})
            '----------- Header
            sections(0).ViewColumns(0).ViewRows(5).ViewCells. _
                Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ManufactureYearToComboBox_Label,
                                                                           .WidthSizeType = SizeType.Absolute,
                                                                           .Width = 235,
                                                                           .Padding = New Padding(0, 0, 0, 6)})
            '----------- Content
            sections(0).ViewColumns(0).ViewRows(5).ViewCells. _
                Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ManufactureYearToComboBox,
                                                                           .WidthSizeType = SizeType.Percent,
                                                                           .Width = 100,
                                                                           .Padding = New Padding(0, 0, 0, 6)})
            '-------------------------------------------------------------
            ' Row7 
            '-------------------------------------------------------------
            '----------- Row
            sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute,
                .Height = 29})
            '----------- Header
            sections(0).ViewColumns(0).ViewRows(6).ViewCells. _
                Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.IsInclUnknownManufactureYearCheckBox_Label,
                                                                           .WidthSizeType = SizeType.Absolute,
                                                                           .Width = 235,
                                                                           .Padding = New Padding(0, 0, 0, 6)})
            '----------- Content
            sections(0).ViewColumns(0).ViewRows(6).ViewCells. _
                Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.IsInclUnknownManufactureYearCheckBox,
                                                                           .WidthSizeType = SizeType.Percent,
                                                                           .Width = 100,
                                                                           .Padding = New Padding(0, 0, 0, 6)})


            '-------------------------------------------------------------
            ' Footer
            '-------------------------------------------------------------
            sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute,
                                                                                   .Height = (5 + 40 + 10)
                                                                                    })

            ' The footer height of 55 is split into the 5-pixel separator row, the 40-pixel button
            ' row, and the 10 pixels of bottom padding set on this column. The 5-pixel left and
            ' right padding keeps the separator and buttons slightly inside the section's edges.
            sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})

            '----------- Line
            sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute,
                                                                                                        .Height = 5})
            ' The separator is the only control in this view that is created here rather than
            ' taken from _cfg.Fields, so each call to GetMainPanel makes a new one.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator})

            '----------- Buttons
            sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute,
                                                                                                        .Height = 40})
            '----------- Header
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())

            '----------- Content
            sections(1).ViewColumns(0).ViewRows(1).ViewCells. _
                Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainDeleteButton,
                                                                           .WidthSizeType = SizeType.Absolute,
                                                                           .Width = 100,
                                                                           .Padding = New Padding(0, 10, 10, 0)})

            ' The buttons appear in the order Delete, Cancel, Save, following the order of these
            ' Add calls, after an empty cell that holds no control. Delete and Cancel each have 10
            ' pixels of right padding, which leaves a gap before the next button, and all three
            ' have 10 pixels of top padding inside the 40-pixel row.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells. _
                Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainCancelButton,
                                                                           .WidthSizeType = SizeType.Absolute,
                                                                           .Width = 100,
                                                                           .Padding = New Padding(0, 10, 10, 0)})

            ' Save is the last cell and the only button with no right padding, so the column's own
            ' 5-pixel right padding is all that separates it from the section's edge.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells. _
                Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainSaveButton,
                                                                           .WidthSizeType = SizeType.Absolute,
                                                                           .Width = 100,
                                                                           .Padding = New Padding(0, 10, 0, 0)})

            ' The panel takes the whole two-section list, form first and footer second.
            ' CreateScreen places this panel as the single cell of its content section.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections)
        End Function

#End Region

    End Class
End Namespace
