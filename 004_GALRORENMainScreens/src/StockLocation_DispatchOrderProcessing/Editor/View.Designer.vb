Imports RalnoRo
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace StockLocation_DispatchOrderProcessing.Editor
    Public Class View

        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        Public Function CreateScreen() As LayoutPanel


            'define View Sections 
            Dim screenSections As New List(Of ViewSection)

            ' ----------------------------------------------------------------------------
            ' SEPARATE HEADER SECTION
            ' ----------------------------------------------------------------------------
            screenSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})

            screenSections(0).AddViewColumn(
            New ViewColumn With {.Id = Global.RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

            screenSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})

            screenSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100
                          })

            screenSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})

            screenSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
           New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100
                         })


            screenSections.Add(New ViewSection())

            screenSections(1).AddViewColumn(New ViewColumn With {.Id = Global.RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            'CONTENT
            screenSections(1).ViewColumns(0).AddViewRow(New ViewRow With
            {.ViewCells = New List(Of ViewCell)({New ViewCell With
            {
                .Control = GetMainPanel(),
                .Padding = New Padding(5, 0, 5, 0)
            }})})


            Return New LayoutPanel(screenSections) With {.Id = Global.RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        Private Function GetMainPanel() As Panel
            Dim panelSections As New List(Of ViewSection)

            'definition panel

            panelSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 223})

            panelSections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})

            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            panelSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
            panelSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            panelSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationStatusNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 70, .Padding = New Padding(15, 0, 0, 6)})
            panelSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationStatusNameTextBox, .WidthSizeType = SizeType.Absolute, .Width = 140, .Padding = New Padding(0, 0, 0, 6)})

            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})


            panelSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationStockLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
            panelSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationStockLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            panelSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 5})
            panelSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.HandlingUnitStockLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            panelSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                New ViewCell With {.Control = New Separator, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            panelSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SuggestedDispatchPalletStockLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
            panelSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SuggestedDispatchPalletStockLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            panelSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SuggestedParentStockLocationFullNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
            panelSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SuggestedParentStockLocationFullNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            panelSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LayerCountTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
            panelSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LayerCountTextBox, .WidthSizeType = SizeType.Absolute, .Width = 178, .Padding = New Padding(0, 0, 0, 6)})
            panelSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_AddStockLocationButton, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(6, 0, 0, 6)})

            panelSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            panelSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DispatchPalletStockLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
            panelSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DispatchPalletStockLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


            'button panel
            panelSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            panelSections(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})

            panelSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            panelSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator()})

            panelSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            panelSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())

            panelSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})

            panelSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            Return New Panel(panelSections)

        End Function


    End Class

End Namespace
