Namespace Asset_TypeUpdate.Editor

    ''' <summary>
    ''' Builds the editor's layout from the designer configuration. It holds no state beyond that
    ''' configuration.
    ''' </summary>
    Public Class View

#Region " Auto-Generated Code "

        'initialise the designer config
        Private ReadOnly _cfg As GALROREN.Main.Screens.Asset_TypeUpdate.Editor.Configuration

        Sub New(ByVal config As GALROREN.Main.Screens.Asset_TypeUpdate.Editor.Configuration)

            'set the cfg
            _cfg = config

        End Sub

        'create the screen controls
        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            'set the layout collection
            Dim sectionCollection As New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

            'create the layout sections
            sectionCollection.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})
            ' Header height 88 fits two 32-high rows plus 10 padding above and below: 32 + 32 + 10
            ' + 10 = 84, leaving 4 to spare.
            With sectionCollection(0)

                'create the fields layout column
                .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                  .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                  .BackColor = GALROREN.Main.MAINFORMSV.ApplicationColor,
                  .ForeColor = GALROREN.Main.MAINFORMSV.ForeColor,
                  .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)
                  })

                'create the row layout row (0)
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})

                'create the cell layout row ()(0)
                .ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

                'create the row layout row (1)
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})

                'create the cell layout row ()(1)
                .ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            End With

            'create the content layout section
            sectionCollection.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)
            ' No height is given for the content section, unlike the header, so it keeps the
            ' framework's default sizing for the area below the header.
            With sectionCollection(1)

                'create the fields layout column
                .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

                'create the row layout row ()
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                    .ViewCells = New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                    {
                        New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = Me.GetMainPanel, .Padding = New System.Windows.Forms.Padding(5, 0, 5, 0)}
                    }
                })

            End With

            'return the control
            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sectionCollection) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

#End Region

#Region " Custom Code "

        ''' <summary>
        ''' Builds the editing fields and the Cancel/Save button bar. The Height, Width and Padding
        ''' values here are what keep each row inside its section.
        ''' </summary>
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            'set the layout collection
            Dim sectionCollection As New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

            'create the main panel section layout section
            sectionCollection.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 78})
            ' Section height 78 equals two 29-high field rows plus the column's 10 top and 10
            ' bottom padding: 29 + 29 + 10 + 10 = 78. Adding a field row means raising this height
            ' too.
            With sectionCollection(0)

                'create the main panel section layout column (0)
                .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})

                'create the section layout row ()(0)
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

                'create the section layout cell (0)
                .ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetTypeNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 125, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})

                'create the section layout cell (1)
                .ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetTypeNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})

                'create the section layout row ()(1)
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

                'create the section layout cell (0)
                .ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.NewAssetTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 125, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})

                'create the section layout cell (1)
                .ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.NewAssetTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})

            End With

            'create the button panel section layout section
            sectionCollection.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            ' Section height 55 equals the 5-high separator row, the 40-high button row and the 10
            ' bottom padding: 5 + 40 + 10 = 55.
            With sectionCollection(1)

                'create the section layout column (1)
                .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Padding = New System.Windows.Forms.Padding(5, 0, 5, 10)})

                'create the section layout row (0)
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})

                'create the section layout cell (0)
                .ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator()})

                'create the section layout row ()(1)
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})

                'create the section layout cell (0)
                .ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)

                'create the section layout cell (1)
                .ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 10, 10, 0)})

                'create the section layout cell (2)
                .ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 10, 0, 0)})

            End With

            'return the control
            Return New RalnoRo.WinForms.Layout.Panels.Panel(sectionCollection)

        End Function

#End Region

    End Class

End Namespace
