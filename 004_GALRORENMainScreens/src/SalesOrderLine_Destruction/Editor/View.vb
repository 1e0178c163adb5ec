' Builds the layout of the destruction-line editor screen from the controls held in the
' configuration's Fields. CreateScreen assembles a fixed-height header above a content section and
' fills the content section with the panel that GetMainPanel returns. At every level, sections
' hold columns, columns hold rows, and rows hold cells, each of which wraps one control with its
' own width rule and padding. Rows are reached by index right after they are added, so the order
' of the AddViewRow calls decides which row each later ViewCells call fills.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace SalesOrderLine_Destruction.Editor

Public Class View

    ''' <summary>
    ''' Source of every field control placed in the layout. The constructor sets it once, and
    ''' afterwards it is only read.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Each call returns a new LayoutPanel with new sections and a newly built main panel, while
    ''' the controls placed in it come from the shared Fields.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
        Dim screenSections As List(Of ViewSection) = New List(Of ViewSection)

        ' The height of 88 fits the header's content: 10 top padding + two 32-high rows + 10
        ' bottom padding = 84, leaving 4 spare.
        screenSections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88})
        screenSections(0).AddViewColumn(New ViewColumn() With {
            .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
            .BackColor = MAINFORMSV.ApplicationColor,
            .ForeColor = MAINFORMSV.ForeColor,
            .Padding = New Padding(10, 10, 10, 10)
        })
        screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 32
        })
        screenSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.HeaderPanelTitleLabel,
            .WidthSizeType = SizeType.Percent,
            .Width = 100
        })
        screenSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 32
        })
        screenSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
            .WidthSizeType = SizeType.Percent,
            .Width = 100
        })

        ' No size is set on the content section, so its height is left to the layout's default
        ' rule, unlike the fixed header above it.
        screenSections.Add(New ViewSection())
        screenSections(1).AddViewColumn(New ViewColumn() With {
            .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
        })
        screenSections(1).ViewColumns(0).AddViewRow(New ViewRow())
        ' This assigns a fresh cell list instead of calling Add. GetMainPanel runs here, so the
        ' editor fields are laid out again each time the screen is created.
        screenSections(1).ViewColumns(0).ViewRows(0).ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = GetMainPanel, .Padding = New Padding(5, 0, 5, 0)}}

        ' Nothing is passed as LayoutPanel's second argument, and the Id marks this panel as the
        ' screen panel.
        Return New LayoutPanel(screenSections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    Private Function GetMainPanel() As Panels.Panel
        Dim mainSections As List(Of ViewSection) = New List(Of ViewSection)

        ' The height of 107 is 10 top padding + three 29-high field rows + 10 bottom padding.
        ' Adding a fourth row would need this raised by 29.
        mainSections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 107})
        ' In this fixed 400-wide column, 10 padding on each side leaves 380 for each row's
        ' 120-wide label and its percent-sized input.
        mainSections(0).AddViewColumn(New ViewColumn() With {
            .WidthSizeType = SizeType.Absolute,
            .Width = 400,
            .Padding = New Padding(10, 10, 10, 10)
        })
        'column 0 row 0
        mainSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })
        ' The bottom padding of 6 in every field cell keeps a gap between consecutive 29-high
        ' rows.
        mainSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.AssetSerialNoTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 120,
            .Padding = New Padding(0, 0, 0, 6)
        })
        mainSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.AssetSerialNoTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        'column 0 row 1
        mainSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })
        mainSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.SIMRecoveredYNAnswerIDComboBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 120,
            .Padding = New Padding(0, 0, 0, 6)
        })
        mainSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.SIMRecoveredYNAnswerIDComboBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        'column 0 row 2
        mainSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
        })
        mainSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.SIMIMEINoTextBox_Label,
            .WidthSizeType = SizeType.Absolute,
            .Width = 120,
            .Padding = New Padding(0, 0, 0, 6)
        })
        mainSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.SIMIMEINoTextBox,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        ' The height of 55 is the 5-high separator row + the 40-high button row + the column's 10
        ' bottom padding.
        mainSections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
        mainSections(1).AddViewColumn(New ViewColumn() With {
            .Padding = New Padding(5, 0, 5, 10)
        })

        mainSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 5
        })
        mainSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
            .Control = New RalnoRo.WinForms.Controls.Separators.Separator()
        })

        mainSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 40
        })
        ' This empty cell keeps the default sizing and is placed before the two fixed 100-wide
        ' buttons in the same row.
        mainSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
        ' The right padding of 10 on Cancel spaces it from Save. Both buttons have a top padding
        ' of 10 inside the 40-high row.
        mainSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.MainCancelButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 100,
            .Padding = New Padding(0, 10, 10, 0)
        })

        mainSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
            .Control = _cfg.Fields.MainSaveButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 100,
            .Padding = New Padding(0, 10, 0, 0)
        })

        Return New Panels.Panel(mainSections)
    End Function

End Class

End Namespace
