' Builds the contact tab's layout as nested sections, columns, rows and cells, then turns it into
' a scrollable Panel. The top section holds the add-contact button beside an empty stretching
' column. The middle section gives the contact grid all leftover height, and the bottom strip
' holds the cancel and save buttons. The grid and all three buttons come from _cfg.Fields, so they
' must exist before GetContactPanel runs.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace Client.Details
Partial Public Class View
    ' --------------------------------------------------------------------------------
    ' BaseView UI Component Objects
    ' --------------------------------------------------------------------------------

    ' --------------------------------------------------------------------------------
    ' View Layout Component Objects
    ' --------------------------------------------------------------------------------

    ' --------------------------------------------------------------------------------
    ' View Panels
    ' --------------------------------------------------------------------------------

    Private Function GetContactPanel() As Panel

        ' --------------------------------------------------------------------------------
        ' View CSS Definition and Layout
        ' --------------------------------------------------------------------------------

        Dim viewSections As New List(Of ViewSection) From {
            New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 39},
            New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
        }

        ' The top section gets two columns: this fixed 200-pixel one, whose 10-pixel padding on
        ' each side leaves 180 pixels, enough for the 160-pixel button placed in it.
        viewSections(0).AddViewColumn(New ViewColumn With {
            .WidthSizeType = SizeType.Absolute,
            .Width = 200,
            .Padding = New Padding(10, 10, 10, 10)
        })

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.Contact_AddContactButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 160,
            .Padding = New Padding(0, 0, 0, 6)
        })

        ' The second column takes 100 percent of the width the fixed column leaves; its single
        ' cell holds no control and only fills space.
        viewSections(0).AddViewColumn(New ViewColumn With {
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(10, 10, 10, 10)
        })

        viewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
            .WidthSizeType = SizeType.Percent,
            .Width = 100
        })

        viewSections(1).AddViewColumn(New ViewColumn With {
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(10, 10, 10, 10)
        })

        ' Percent height here and on the section lets the grid grow with the panel, while the top
        ' and bottom sections keep fixed heights of 39 and 35 pixels.
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.ContactGrid,
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(0, 0, 0, 6)
        })

        ' The bottom section is appended here rather than in the initial list, so viewSections(2)
        ' is valid only from this point on.
        viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})

        viewSections(2).AddViewColumn(New ViewColumn)
        viewSections(2).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
        ' An empty cell with no size set comes first, with the cancel and save buttons following
        ' it in that order.
        viewSections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
        viewSections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.ContactCancelButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 100,
            .Padding = New Padding(0, 0, 10, 0)
        })

        viewSections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.ContactSaveButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 100,
            .Padding = New Padding(0, 0, 10, 0)
        })

        ' With AutoScroll on, scrollbars appear once the panel is smaller than 1150 by 269 pixels,
        ' instead of the layout being squeezed further.
        Dim panel As New Panel(viewSections) With {
            .AutoScrollMinSize = New Size(1150, 269),
            .AutoScroll = True
        }

        Return panel

    End Function


End Class
End Namespace
