' Builds the layout for the sales order editor screen of a client invoice from controls held in
' the Configuration passed to the constructor. CreateScreen stacks a fixed-height header, holding
' title and subtitle labels, above a content section. The content section's single cell holds the
' panel that GetMainPanel builds. That panel has a 400-wide form column with two label-and-control
' rows, then a separator and a row with the Cancel and Save buttons. Each control is read from
' _cfg.Fields at the moment the layout is built.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Views

Namespace ClientInvoice_SalesOrder.Editor

    Public Class View

        ''' <summary>
        ''' Set once in the constructor; its Fields object supplies every control placed in both
        ''' layouts.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Later lines address sections, columns and rows by position, such as ViewRows(1). The
        ''' order of the Add calls therefore decides which row each cell lands in.
        ''' </summary>
        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

#Region " Create Screen Layout "

            Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

            '------------ ADD SECTION 1
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})

            ' Add 1st Column - This is the Header
            sections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            ' Rows are indexed in the order they were added, so this second row becomes
            ' ViewRows(1) below.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            '------------ ADD SECTION 2
            sections.Add(New ViewSection)

            ' Add 1st Column - This is the Form
            sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' GetMainPanel builds a new panel on each CreateScreen call, and this cell adds 5
            ' padding on its left and right.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

            ' Only the outer LayoutPanel gets the SCREEN_PANEL Id; the inner panel from
            ' GetMainPanel gets none.
            Return New Panels.LayoutPanel(ViewSections:=sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

#End Region

        End Function

        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

#Region " Create Main Panel Layout "

            '------------ ADD SECTION 1
            Dim sections As New List(Of ViewSection)

            ' Add 1st Section
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 78})

            ' Add 1st Column - This is the Form
            sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Labels get a fixed 135 width and the control takes the Percent 100 width. The 6
            ' bottom padding spaces the rows apart.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 135, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesOrderIDSelector_Label, .WidthSizeType = SizeType.Absolute, .Width = 135, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesOrderIDSelector, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' This row has a third cell for the selector's 37-wide button. Its 6 left padding
            ' separates it from the selector.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesOrderIDSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)})

            ' Height 55 is the 5-high separator row, the 40-high button row and the 10 bottom
            ' padding.
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})

            ' Add 1st Column - This is the Separator
            sections(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Controls.Separators.Separator})

            ' Add 2nd Row - These are the buttons
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' This cell has no control and no width set, and the two fixed 100-wide buttons follow
            ' it in the row.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
            ' The 10 right padding keeps Cancel apart from Save, and both buttons use 10 top
            ' padding.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            Return New Panels.Panel(ViewSections:=sections)

#End Region

        End Function

    End Class

End Namespace
