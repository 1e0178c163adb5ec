' Builds the layout tree for an editor form out of sections, columns, rows and cells, placing
' controls taken from the Configuration's Fields rather than creating them. CreateScreen assembles
' the outer screen: a fixed 88-pixel header with a title and subtitle, then a content section
' whose single cell holds the panel that GetMainPanel returns. GetMainPanel lays out a
' 600-pixel-wide form of label and control rows, followed by a separator and a Cancel/Save button
' row. Rows and cells are reached by position, so each AddViewRow must run before the ViewRows
' index that refers to it.
Imports RalnoRo.WinForms

Namespace ClientInvoice_StatementApproved.Editor

    Public Class View
        ''' <summary>
        ''' Set once in the constructor and read by both layout methods; its Fields supply every
        ''' control placed here except the separator.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Calls GetMainPanel while building the tree, so each call returns a new outer panel with
        ''' a new inner panel.
        ''' </summary>
        Public Function CreateScreen() As Layout.Panels.LayoutPanel
            ' The header is fixed at 88 pixels: 10 pixels of top and bottom column padding plus
            ' two 32-pixel rows use 84 of them.
            Dim sections = New List(Of Layout.Views.ViewSection) From {
                    New Layout.Views.ViewSection With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 88}}
            ' The header column carries the HEADER_PANEL id and the application colors, so the
            ' title band is colored apart from the content below it.
            sections(0).AddViewColumn(New Layout.Views.ViewColumn With {
                                                     .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                                     .BackColor = MAINFORMSV.ApplicationColor,
                                                     .ForeColor = MAINFORMSV.ForeColor,
                                                     .Padding = New Padding(10, 10, 10, 10)})
            ' AddViewRow appends, so this row becomes ViewRows(0) and the next becomes
            ' ViewRows(1); cells are then added through those indexes.
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                                 .Height = 32})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {
                                                                 .Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                                 .WidthSizeType = SizeType.Percent,
                                                                 .Width = 100})
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                                 .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell With {
                                                                 .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                                 .WidthSizeType = SizeType.Percent,
                                                                 .Width = 100})

            sections.Add(New Layout.Views.ViewSection())
            sections(1).AddViewColumn(New Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' The whole main panel sits in one cell with 5 pixels of left and right padding.
            sections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {
                                                      .ViewCells = New List(Of Layout.Views.ViewCell) From {
                                                          New Layout.Views.ViewCell With {
                                                              .Control = GetMainPanel(),
                                                              .Padding = New Padding(5, 0, 5, 0)}}})

            ' The SCREEN_PANEL id marks the returned panel as the outer screen that wraps the
            ' header and content ids set above.
            Return New Layout.Panels.LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        ''' <summary>
        ''' Builds the inner form as a Panel of two sections: the field rows first, then the
        ''' separator and buttons.
        ''' </summary>
        Private Function GetMainPanel() As Layout.Panels.Panel
            ' The fields section is 330 pixels high. Rows of 29, 29, 145, 29 and 78 add to 310,
            ' and the column's 10 pixels of top and bottom padding bring the total to 330, so any
            ' change to a row height needs a matching change here.
            Dim sections = New List(Of Layout.Views.ViewSection) From {
                    New Layout.Views.ViewSection With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 330}}
            ' The column is a fixed 600 pixels wide. Each field row pairs a 205-pixel absolute
            ' label cell with a 100-percent cell that takes the width left over.
            sections(0).AddViewColumn(New Layout.Views.ViewColumn With {
                                                     .WidthSizeType = SizeType.Absolute,
                                                     .Width = 600,
                                                     .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                                 .Height = 29})
            ' Each label and control cell has 6 pixels of bottom padding, which separates the
            ' stacked 29-pixel rows.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {
                                                                 .Control = _cfg.Fields.StatementApprovedByContactIDComboBox_Label,
                                                                 .WidthSizeType = SizeType.Absolute,
                                                                 .Width = 205,
                                                                 .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {
                                                                 .Control = _cfg.Fields.StatementApprovedByContactIDComboBox,
                                                                 .WidthSizeType = SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                                 .Height = 29})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell With {
                                                                 .Control = _cfg.Fields.ApprovalMethodIDComboBox_Label,
                                                                 .WidthSizeType = SizeType.Absolute,
                                                                 .Width = 205,
                                                                 .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell With {
                                                                 .Control = _cfg.Fields.ApprovalMethodIDComboBox,
                                                                 .WidthSizeType = SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)})
            ' The notes row is 145 pixels high, giving the notes text box far more height than the
            ' combo box rows.
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                                 .Height = 145})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell With {
                                                                 .Control = _cfg.Fields.ApprovalNotesTextBox_Label,
                                                                 .WidthSizeType = SizeType.Absolute,
                                                                 .Width = 205,
                                                                 .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell With {
                                                                 .Control = _cfg.Fields.ApprovalNotesTextBox,
                                                                 .WidthSizeType = SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)})
            ' The file row has three cells: the label, an empty 100-percent spacer and a 70-pixel
            ' clear button. The spacer takes the free width so the button sits at the right end of
            ' the row. The button's 6 pixels of left padding keep it off the spacer.
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                                 .Height = 29})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell With {
                                                                 .Control = _cfg.Fields.FileListBox_Label,
                                                                 .WidthSizeType = SizeType.Absolute,
                                                                 .Width = 205,
                                                                 .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell With {
                                                                 .WidthSizeType = SizeType.Percent,
                                                                 .Width = 100})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell With {
                                                                  .Control = _cfg.Fields.Main_ClearListBoxButton,
                                                                  .WidthSizeType = SizeType.Absolute,
                                                                  .Width = 70,
                                                                  .Padding = New Padding(6, 0, 0, 6)})

            ' The file list box gets its own 78-pixel row below its label row and spans the full
            ' column width instead of sitting beside the label.
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                                 .Height = 78})
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New Layout.Views.ViewCell With {
                                                                 .Control = _cfg.Fields.FileListBox,
                                                                 .WidthSizeType = SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 0, 0, 6)})


            ' The footer is fixed at 55 pixels: a 5-pixel separator row and a 40-pixel button row
            ' make 45, and the column's 10 pixels of bottom padding make 55.
            sections.Add(New Layout.Views.ViewSection() With {
                             .HeightSizeType = SizeType.Absolute,
                             .Height = 55})
            sections(1).AddViewColumn(New Layout.Views.ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
            sections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                                 .Height = 5})
            ' The separator is the only control created in this class rather than taken from
            ' Fields.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New Layout.Views.ViewCell With {.Control = New Controls.Separators.Separator})
            sections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                                 .Height = 40})
            ' An empty cell with no size set comes first, followed by Cancel and then Save.
            ' Cancel's 10 pixels of right padding separate it from Save, and both buttons have 10
            ' pixels of top padding below the separator.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell)
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell With {
                                                                 .Control = _cfg.Fields.MainCancelButton,
                                                                 .WidthSizeType = SizeType.Absolute,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 10, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell With {
                                                                 .Control = _cfg.Fields.MainSaveButton,
                                                                 .WidthSizeType = SizeType.Absolute,
                                                                 .Width = 100,
                                                                 .Padding = New Padding(0, 10, 0, 0)})

            ' Returned as a plain Panel with no id, unlike the LayoutPanel that CreateScreen
            ' builds around it.
            Return New Layout.Panels.Panel(sections)
        End Function
    End Class

End Namespace
