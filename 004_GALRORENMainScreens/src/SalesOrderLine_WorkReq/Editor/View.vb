' Builds an editor screen as a tree of layout objects: sections hold columns, columns hold rows,
' and rows hold cells that each wrap one control. CreateScreen lays out a fixed-height header with
' a title and subtitle. Below it sits a content section, which it fills by calling GetMainPanel.
' That panel arranges label and field pairs in two 500-wide columns, then adds a footer with a
' separator and the Cancel and Save buttons. Almost every control is read from the Configuration
' given to the constructor, so its Fields must be populated before CreateScreen runs. The
' exceptions are the two separators, one empty cell and the nested main panel.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace SalesOrderLine_WorkReq.Editor
    ''' <summary>
    ''' Positions controls and sets no values on them. Changing which controls exist or how they
    ''' behave is a matter for the configuration; changing where they sit happens here.
    ''' </summary>
    Public Class View
        ''' <summary>
        ''' Set once in the constructor and never replaced. Every cell below reads its control
        ''' through this field's Fields member, on each CreateScreen and GetMainPanel call.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The argument is not checked. A null config is stored as is and only fails with a
        ''' NullReferenceException when CreateScreen first reads _cfg.Fields, at the header title
        ''' cell.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Returns the root panel for the whole screen. Each call builds a fresh section list and a
        ''' fresh main panel, but the cells point at the same control instances held by the
        ''' configuration. A second call therefore yields a tree that shares those controls with the
        ''' first.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' Sections are addressed by position below: sections(0) is the header and sections(1)
            ' the content. The order of the Add calls fixes which section each later index refers
            ' to.
            Dim sections As New List(Of ViewSection)

            ' Header height is fixed at 88. Two 32-high rows plus the column's 10 top and 10
            ' bottom padding come to 84, leaving 4 to spare. A third header row would need this
            ' height raised.
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88})
            ' The header colours come from the ApplicationColor and ForeColor names in scope, not
            ' from the configuration. The column is tagged with the library's header-panel id
            ' constant, and its padding runs left, top, right, bottom like every Padding in this
            ' file.
            sections(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                                             .BackColor = ApplicationColor,
                                                             .ForeColor = ForeColor,
                                                             .Padding = New Padding(10, 10, 10, 10)})
            ' Rows are later reached by index. ViewRows(0) means the title row only because this
            ' row is added first; inserting a row before it would move the title cell into the
            ' wrong row.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() _
                                                   With {.HeightSizeType = SizeType.Absolute,
                                                         .Height = 32})
            ' A percent width of 100 lets the title fill the row, inset by the column's 10 left
            ' and right padding.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                                                      .WidthSizeType = SizeType.Percent,
                                                                                      .Width = 100})
            ' Second header row, index 1. It is added before its cell is filled on the next
            ' statement, so ViewRows(1) exists when read.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() _
                                                   With {.HeightSizeType = SizeType.Absolute,
                                                         .Height = 32})
            ' The subtitle sits directly below the title, with the same 32 height and full width.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                                                      .WidthSizeType = SizeType.Percent,
                                                                                      .Width = 100})

            ' Unlike the header and the sections built in GetMainPanel, the content section is
            ' given no height settings here. Its height comes from whatever ViewSection defaults
            ' to.
            sections.Add(New ViewSection())
            ' A single column, tagged with the content-panel id constant, holds the entire body of
            ' the screen.
            sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' GetMainPanel is written without parentheses, which Visual Basic still treats as a
            ' call to the parameterless function. A new main panel is therefore built at this
            ' point on each CreateScreen call. Padding of 5 left and right insets it from the
            ' screen edges and leaves it flush at top and bottom.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {
                                                                      New ViewCell() With {.Control = GetMainPanel,
                                                                                           .Padding = New Padding(5, 0, 5, 0)}
                                                                     }})
            ' The finished list goes to LayoutPanel together with the screen-panel id constant.
            ' Nothing is added to sections afterwards, so the order built above is the order
            ' passed in.
            Dim layoutPanel As New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
            Return layoutPanel
        End Function

        ''' <summary>
        ''' Builds the body. Section 0 holds two fixed-width columns of label and field rows;
        ''' section 1 holds a separator and the two buttons. Rows and cells are addressed by index,
        ''' so each ViewRows(n) must equal the count of rows already added to that column.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            Dim sections As New List(Of ViewSection)

            ' 339 matches each column exactly: 11 rows of 29 give 319, plus 10 top and 10 bottom
            ' column padding gives 339. Adding a row to either column without raising this by 29
            ' makes that column taller than its section.
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 339})
            ' Left column, index 0, 500 wide with 10 padding on every side, giving 480 of inner
            ' width. Its labels are all 165 wide, which leaves 315 for the percent-sized field in
            ' each row.
            sections(0).AddViewColumn(New ViewColumn() With {
                                      .WidthSizeType = SizeType.Absolute,
                                      .Width = 500,
                                      .Padding = New Padding(10, 10, 10, 10)})
            ' Every field row in both columns is 29 high. With each cell's 6 bottom padding, 23
            ' remains for the control and 6 becomes the gap to the next row.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Every row follows the same pattern: a fixed-width label cell first, then its field
            ' at percent width, both with bottom padding 6. The order of the two Add calls sets
            ' which cell is on the left.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.AssetSerialNoTextBox_Label,
                                                                  .WidthSizeType = SizeType.Absolute,
                                                                  .Width = 165,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            ' Percent width 100 gives this field the part of the row the fixed 165 label leaves.
            ' Because every left-column label has that same width, all the fields start at the
            ' same x and line up.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.AssetSerialNoTextBox,
                                                                  .WidthSizeType = SizeType.Percent,
                                                                  .Width = 100,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            ' Row index 1. Rows 1 to 10 repeat the add-row-then-two-cells pattern. Each
            ' ViewRows(n) must match the AddViewRow just before it, or the cell lands in another
            ' row or fails because n is past the last row.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.WorkFlowTypeNameTextBox_Label,
                                                                  .WidthSizeType = SizeType.Absolute,
                                                                  .Width = 165,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.WorkFlowTypeNameTextBox,
                                                                  .WidthSizeType = SizeType.Percent,
                                                                  .Width = 100,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            ' Row index 2. Like every left-column label this one is 165 wide; changing one label
            ' width without the others would break the vertical alignment of the fields.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.ConsignmentClientNameTextBox_Label,
                                                                  .WidthSizeType = SizeType.Absolute,
                                                                  .Width = 165,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.ConsignmentClientNameTextBox,
                                                                  .WidthSizeType = SizeType.Percent,
                                                                  .Width = 100,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.CompositeOwnerClientNameTextBox_Label,
                                                                  .WidthSizeType = SizeType.Absolute,
                                                                  .Width = 165,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.CompositeOwnerClientNameTextBox,
                                                                  .WidthSizeType = SizeType.Percent,
                                                                  .Width = 100,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.AssetTypeNameTextBox_Label,
                                                                  .WidthSizeType = SizeType.Absolute,
                                                                  .Width = 165,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.AssetTypeNameTextBox,
                                                                  .WidthSizeType = SizeType.Percent,
                                                                  .Width = 100,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.AssetModelNameTextBox_Label,
                                                                  .WidthSizeType = SizeType.Absolute,
                                                                  .Width = 165,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.AssetModelNameTextBox,
                                                                  .WidthSizeType = SizeType.Percent,
                                                                  .Width = 100,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.ModelGroupNameTextBox_Label,
                                                                  .WidthSizeType = SizeType.Absolute,
                                                                  .Width = 165,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.ModelGroupNameTextBox,
                                                                  .WidthSizeType = SizeType.Percent,
                                                                  .Width = 100,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.ServiceContractFullNameTextBox_Label,
                                                                  .WidthSizeType = SizeType.Absolute,
                                                                  .Width = 165,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.ServiceContractFullNameTextBox,
                                                                  .WidthSizeType = SizeType.Percent,
                                                                  .Width = 100,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.AssetStatusNameTextBox_Label,
                                                                  .WidthSizeType = SizeType.Absolute,
                                                                  .Width = 165,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.AssetStatusNameTextBox,
                                                                  .WidthSizeType = SizeType.Percent,
                                                                  .Width = 100,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            ' Row index 9. All eleven left-column rows are label and text box pairs, with no
            ' separator or extra control, unlike the right column.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.CriticalFailureCategoryNameTextBox_Label,
                                                                  .WidthSizeType = SizeType.Absolute,
                                                                  .Width = 165,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.CriticalFailureCategoryNameTextBox,
                                                                  .WidthSizeType = SizeType.Percent,
                                                                  .Width = 100,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            ' Row index 10, the last of the left column. Its eleven rows of 29 are what the 339
            ' section height is built around.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.ReturnReasonNameTextBox_Label,
                                                                  .WidthSizeType = SizeType.Absolute,
                                                                  .Width = 165,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.ReturnReasonNameTextBox,
                                                                  .WidthSizeType = SizeType.Percent,
                                                                  .Width = 100,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            ' Right column, index 1, also 500 wide with the same padding. Its labels are 185 wide,
            ' 20 more than on the left, so its fields start further right and get 295 of the 480
            ' inner width instead of 315.
            sections(0).AddViewColumn(New ViewColumn() With {
                                      .WidthSizeType = SizeType.Absolute,
                                      .Width = 500,
                                      .Padding = New Padding(10, 10, 10, 10)})
            ' Numbering starts at 0 again because each column keeps its own ViewRows list.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Each column keeps one label width shared by all its labels, 185 here. The fields
            ' align within this column but not with the left column's.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.NoOfCapsTextBox_Label,
                                                                  .WidthSizeType = SizeType.Absolute,
                                                                  .Width = 185,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.NoOfCapsTextBox,
                                                                  .WidthSizeType = SizeType.Percent,
                                                                  .Width = 100,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            ' Rows 1 to 3 hold combo boxes instead of text boxes, with the same 185 label and
            ' percent field widths.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.ReverseRepairYNAnswerIDComboBox_Label,
                                                                  .WidthSizeType = SizeType.Absolute,
                                                                  .Width = 185,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.ReverseRepairYNAnswerIDComboBox,
                                                                  .WidthSizeType = SizeType.Percent,
                                                                  .Width = 100,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.RepairAtCheckInYNAnswerIDComboBox_Label,
                                                                  .WidthSizeType = SizeType.Absolute,
                                                                  .Width = 185,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.RepairAtCheckInYNAnswerIDComboBox,
                                                                  .WidthSizeType = SizeType.Percent,
                                                                  .Width = 100,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.CleanAtCheckInYNAnswerIDComboBox_Label,
                                                                  .WidthSizeType = SizeType.Absolute,
                                                                  .Width = 185,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.CleanAtCheckInYNAnswerIDComboBox,
                                                                  .WidthSizeType = SizeType.Percent,
                                                                  .Width = 100,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            ' Row 4 holds only a full-width separator instead of a label and field pair. It still
            ' takes a 29-high row and is one of the eleven rows counted in the 339 height.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = New Separator(),
                                                                  .WidthSizeType = SizeType.Percent,
                                                                  .Width = 100,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            ' Rows after the separator are shifted by one, so the first location field is row 5.
            ' Adding a row above means renumbering every ViewRows index from here to the end of
            ' the column.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.ParentStockLocationFullNameTextBox_Label,
                                                                  .WidthSizeType = SizeType.Absolute,
                                                                  .Width = 185,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.ParentStockLocationFullNameTextBox,
                                                                  .WidthSizeType = SizeType.Percent,
                                                                  .Width = 100,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.StockLocationFullNameTextBox_Label,
                                                                  .WidthSizeType = SizeType.Absolute,
                                                                  .Width = 185,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.StockLocationFullNameTextBox,
                                                                  .WidthSizeType = SizeType.Percent,
                                                                  .Width = 100,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.SuggestedStockCageStockLocationNameTextBox_Label,
                                                                  .WidthSizeType = SizeType.Absolute,
                                                                  .Width = 185,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.SuggestedStockCageStockLocationNameTextBox,
                                                                  .WidthSizeType = SizeType.Percent,
                                                                  .Width = 100,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.SuggestedParentStockLocationFullNameTextBox_Label,
                                                                  .WidthSizeType = SizeType.Absolute,
                                                                  .Width = 185,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.SuggestedParentStockLocationFullNameTextBox,
                                                                  .WidthSizeType = SizeType.Percent,
                                                                  .Width = 100,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            ' Row 9 has three cells: label, field and a button, added in that left-to-right order.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.LayerCountTextBox_Label,
                                                                  .WidthSizeType = SizeType.Absolute,
                                                                  .Width = 185,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.LayerCountTextBox,
                                                                  .WidthSizeType = SizeType.Percent,
                                                                  .Width = 100,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            ' Of the column's 480 inner width, the fixed 185 label and 180 button take 365, so the
            ' percent-sized layer count field between them gets about 115. The 6 left padding
            ' separates the button from that field.
            sections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.Main_AddStockCageButton,
                                                                  .WidthSizeType = SizeType.Absolute,
                                                                  .Width = 180,
                                                                  .Padding = New Padding(6, 0, 0, 6)})

            ' Row 10, the last of the right column, puts two locations on one line. A 185 label
            ' and a percent field come first, then a 65 label and a 50 field.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.StockCageStockLocationNameTextBox_Label,
                                                                  .WidthSizeType = SizeType.Absolute,
                                                                  .Width = 185,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.StockCageStockLocationNameTextBox,
                                                                  .WidthSizeType = SizeType.Percent,
                                                                  .Width = 100,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            ' The 15 left padding separates this second label from the field before it. With 185,
            ' 65 and 50 fixed, the percent field between them gets about 480 − 300 = 180.
            sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.StockLayerStockLocationNameTextBox_Label,
                                                                  .WidthSizeType = SizeType.Absolute,
                                                                  .Width = 65,
                                                                  .Padding = New Padding(15, 0, 0, 6)})

            ' The fixed 50 width keeps this field narrow at the end of the row. It is the only
            ' text box in section 0 with an absolute width instead of a percent width.
            sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell() With
                                                                  {
                                                                  .Control = _cfg.Fields.StockLayerStockLocationNameTextBox,
                                                                  .WidthSizeType = SizeType.Absolute,
                                                                  .Width = 50,
                                                                  .Padding = New Padding(0, 0, 0, 6)})

            ' Footer section, index 1 of this list. Its 55 height equals its two rows, 5 and 40,
            ' plus the column's 10 bottom padding; the column's top padding is 0.
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            ' Padding is 5 left and right, 0 top and 10 bottom. The 5 sides match the inset
            ' CreateScreen gives the whole main panel cell.
            sections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
            ' A 5-high row holding only a separator divides the fields from the buttons.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            ' This cell sets no size, so its width and padding come from the ViewCell defaults.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separator()})

            ' Row index 1 holds the buttons. At 40 high, the buttons' 10 top padding still leaves
            ' 30 for the buttons themselves.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' This cell holds no control and sets no size. It takes the row's first position, and
            ' the two buttons follow it in the order they are added.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            ' Cancel is added before Save, so it sits to its left. Its 10 right padding is the gap
            ' between the two 100-wide buttons.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton,
                                                                                      .WidthSizeType = SizeType.Absolute,
                                                                                      .Width = 100,
                                                                                      .Padding = New Padding(0, 10, 10, 0)})

            ' Save is the last cell and has no right padding, so its right edge meets the column's
            ' 5 right padding.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton,
                                                                                      .WidthSizeType = SizeType.Absolute,
                                                                                      .Width = 100,
                                                                                      .Padding = New Padding(0, 10, 0, 0)})

            ' The section list has the same shape as CreateScreen's but is wrapped in Panel,
            ' matching the declared return type that CreateScreen places in its content cell.
            Dim layoutPanel As New Panel(sections)
            Return layoutPanel
        End Function

    End Class
End Namespace
