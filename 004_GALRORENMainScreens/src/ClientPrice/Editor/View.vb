' Builds the client price editor screen as a tree of sections, columns, rows and cells, and places
' the controls found in the configuration's Fields. CreateScreen makes the outer screen: a
' fixed-height header with a title row and a subtitle row, then a content section. That content
' section holds the panel that GetMainPanel returns. GetMainPanel stacks one fixed 600-wide column
' of labelled combo boxes and a separator, then a footer that holds the Delete, Cancel and Save
' buttons. Rows are reached by their position in the list, so the order of the AddViewRow calls
' decides which index each later line refers to.
Namespace ClientPrice.Editor
Public Class View

    ''' <summary>
    ''' Holds the Fields that supply every labelled control, title and button the layout places; the
    ''' layout itself creates only the cells and the separators.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Builds the outer screen from a header section and a content section, tags the panels with
    ''' the shared view ids, and returns them wrapped in a LayoutPanel with the screen id; each call
    ''' builds new sections and calls GetMainPanel again.
    ''' </summary>
    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

        Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
        ' Height 88 holds the column's 10 top and 10 bottom padding plus two 32-high rows: 10 + 32
        ' + 32 + 10 = 84, which leaves 4 to spare.
        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})
        sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        ' Each row is fetched by position straight after its AddViewRow, so ViewRows(0) and
        ' ViewRows(1) depend on this call order: the title row comes first, then the subtitle row.
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        ' Unlike the header, the content section sets no height of its own.
        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection())
        sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
        ' GetMainPanel runs while this row is being built, so the whole form body exists before
        ' the screen is returned; the body gets 5 padding on its left and right.
        sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

        Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Builds the form body: a fixed 600-wide column of labelled combo boxes, then a footer with
    ''' the action buttons, returned as a plain Panel with no id.
    ''' </summary>
    Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

        Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

        ' 223 is exactly seven 29-high rows plus the column's 10 top and 10 bottom padding (7 × 29
        ' + 20 = 223), so a new row here needs this height raised by 29, or the rows no longer
        ' fit.
        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 223})
        sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})

        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' Each field row pairs a label fixed at 125 wide with a combo box sized at 100 percent;
        ' the 6 bottom padding leaves each control 23 of the row's 29.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ClientIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 125, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ClientIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.InvoiceLineTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 125, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.InvoiceLineTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 125, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' Row index 3 holds a separator rather than a field, so the rows after it use indices 4 to
        ' 6; each ViewRows(n) must match the number of rows added before it.
        sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator(), .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SmartMeterGroupIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 125, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SmartMeterGroupIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HazardGroupIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 125, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HazardGroupIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetModelIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 125, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetModelIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' 55 is the separator row's 5, plus the button row's 40, plus the column's bottom padding
        ' of 10.
        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
        sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
        sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator()})
        sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
        ' The first cell is empty and has no width set; the three 100-wide buttons follow it in
        ' the order Delete, Cancel, Save.
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)
        ' Delete and Cancel carry 10 right padding to space them from the next button; Save has
        ' none, so it sits against the column's own 5 right padding.
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

        Return New RalnoRo.WinForms.Layout.Panels.Panel(sections)

    End Function

End Class
End Namespace
