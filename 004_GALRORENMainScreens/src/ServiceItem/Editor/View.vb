' Builds the layout tree for the service item editor screen out of sections, columns, rows and
' cells, and returns it as a LayoutPanel. CreateScreen stacks a fixed-height header holding the
' title and subtitle labels above a content section. That section's single cell holds the panel
' GetMainPanel builds. GetMainPanel places the labels and inputs from the configuration's Fields
' into a 500-wide form block, followed by a separator and a button row. Every control comes from
' the Configuration given to the constructor, so its Fields must be set before CreateScreen runs;
' this class only arranges those controls.
Imports RalnoRo.WinForms.Layout.Panels.ExtensionMethods
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Separators
Imports System.Windows.Forms

Namespace ServiceItem.Editor
Public Class View

    ''' <summary>
    ''' Source of every control placed on the screen; its Fields are read only inside CreateScreen
    ''' and GetMainPanel, not when the view is constructed.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Each call builds a new section list and calls GetMainPanel again, but the controls placed in
    ''' the cells are the ones held by _cfg.Fields at the time of the call.
    ''' </summary>
    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

        ' Sections are reached later by list position, so the header must be added first (index 0)
        ' and the content second (index 1).
        Dim viewSections As New List(Of ViewSection)

        ' Header
        viewSections.Add(New ViewSection With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 88
        })
        ' The header column gets 10 padding on every side, so its two 32-high rows (64) plus top
        ' and bottom padding (20) use 84 of the section's 88.
        viewSections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        ' Rows are added with AddViewRow and then fetched by index, so ViewRows(0) and ViewRows(1)
        ' refer to the rows in the order they were added here.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        ' Content
        viewSections.Add(New ViewSection)
        ' No height is set on the content section, unlike the 88-high header, so its size follows
        ' the ViewSection defaults rather than a fixed value.
        viewSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
        ' The row's cell list is supplied whole through an initializer. Its one cell sets no
        ' width, and pads the main panel by 5 on the left and right.
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
            .ViewCells = New List(Of ViewCell) From
                {
                    New ViewCell With {
                        .Control = GetMainPanel(),
                        .Padding = New Padding(5, 0, 5, 0)
                    }
                }
        })

        ' The outer panel is tagged SCREEN_PANEL; the header and content columns carry
        ' HEADER_PANEL and CONTENT_PANEL ids inside it.
        Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(viewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Returns a plain Panel, not a LayoutPanel, because it is nested in the content cell of
    ''' CreateScreen rather than used as a screen on its own.
    ''' </summary>
    Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

        ' Main panel with everything
        Dim viewSectionsContentPanel As New List(Of ViewSection)

        ' The height matches the form rows exactly: eight rows of 29 give 232, plus 10 top and 10
        ' bottom column padding gives 252. Adding a row means raising this value by 29.
        viewSectionsContentPanel.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 252})
        ' With 10 padding on each side, 480 of the 500 width is left for cells; in a two-cell row
        ' the 220 label leaves the 100 percent input the remaining 260.
        viewSectionsContentPanel(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})

        viewSectionsContentPanel(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' The 6 bottom padding on every field cell leaves each control 23 of its row's 29 height,
        ' spacing the rows apart.
        viewSectionsContentPanel(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ServiceItemTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 220, .Padding = New Padding(0, 0, 0, 6)})
        viewSectionsContentPanel(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ServiceItemTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSectionsContentPanel(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSectionsContentPanel(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ServiceItemNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 220, .Padding = New Padding(0, 0, 0, 6)})
        viewSectionsContentPanel(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ServiceItemNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSectionsContentPanel(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSectionsContentPanel(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InvoiceLineTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 220, .Padding = New Padding(0, 0, 0, 6)})
        viewSectionsContentPanel(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InvoiceLineTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSectionsContentPanel(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSectionsContentPanel(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsAutoDestructionApprovedOnCriticalFailCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 220, .Padding = New Padding(0, 0, 0, 6)})
        viewSectionsContentPanel(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsAutoDestructionApprovedOnCriticalFailCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSectionsContentPanel(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSectionsContentPanel(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HasSoftwareCodeCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 220, .Padding = New Padding(0, 0, 0, 6)})
        viewSectionsContentPanel(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HasSoftwareCodeCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSectionsContentPanel(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSectionsContentPanel(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsTestResultDiffCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 220, .Padding = New Padding(0, 0, 0, 6)})
        viewSectionsContentPanel(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsTestResultDiffCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSectionsContentPanel(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSectionsContentPanel(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MinTestResultDiffTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 220, .Padding = New Padding(0, 0, 0, 6)})
        viewSectionsContentPanel(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MinTestResultDiffTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        ' This row holds four cells: the 220 min label, the min box, the 80 max label and the max
        ' box. The max label's 15 left padding separates it from the min box, and the two 100
        ' percent boxes share the width the fixed cells leave (480 − 220 − 80 = 180).
        viewSectionsContentPanel(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MaxTestResultDiffTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(15, 0, 0, 6)})
        viewSectionsContentPanel(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MaxTestResultDiffTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSectionsContentPanel(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSectionsContentPanel(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsActiveCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 220, .Padding = New Padding(0, 0, 0, 6)})
        viewSectionsContentPanel(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsActiveCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' Separator
        viewSectionsContentPanel.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})

        ' The section's 55 height covers the 5-high separator row, the 40-high button row and the
        ' column's 10 bottom padding.
        viewSectionsContentPanel(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
        viewSectionsContentPanel(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
        viewSectionsContentPanel(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator})

        viewSectionsContentPanel(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
        ' This empty cell sits before the three 100-wide buttons in the row, so the buttons follow
        ' it toward the right end instead of starting at the left.
        viewSectionsContentPanel(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
        ' Buttons run Delete, Cancel, Save from left to right. Each has 10 top padding, and the
        ' first two also have 10 right padding as the gap between buttons.
        viewSectionsContentPanel(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        viewSectionsContentPanel(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        ' Save has no right padding, so its right edge lines up with the column's 5 right padding.
        viewSectionsContentPanel(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

        Return New RalnoRo.WinForms.Layout.Panels.Panel(viewSectionsContentPanel)

    End Function

End Class
End Namespace
