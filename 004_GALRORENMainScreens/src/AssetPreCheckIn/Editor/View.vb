' Builds the editor screen for an asset pre check-in as a layout tree of sections, columns, rows
' and cells, which the RalnoRo layout panels turn into a screen. CreateScreen places a
' fixed-height header holding the title and subtitle labels above a content section. That content
' section holds the panel built by GetMainPanel, which stacks three label-and-input rows over a
' separator and a Cancel and Save button row. Every labelled control and button comes from the
' Fields of the Configuration given to the constructor; this code only arranges them, creating
' nothing itself but the separator and one blank cell.
Option Explicit On
Option Strict On

Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms

Namespace AssetPreCheckIn.Editor

  Public Class View

    ''' <summary>
    ''' Configuration whose Fields supply every label, input and button placed on the screen; set
    ''' once in the constructor and only read afterwards.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Returns the whole screen tagged with the shared screen-panel Id. Sections, columns and rows
    ''' are reached by position, as in Sections(0).ViewColumns(0).ViewRows(1), so each index depends
    ''' on the order of the Add calls before it; inserting or reordering an Add shifts every later
    ''' index and puts controls in the wrong row.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

      Dim Sections As New List(Of ViewSection)

      ' The header height of 88 leaves room for the column's 10-pixel top and bottom padding
      ' around two 32-pixel rows: 10 + 32 + 32 + 10 = 84, four pixels short of 88.
      Sections.Add(New ViewSection With
                   {
                     .HeightSizeType = Windows.Forms.SizeType.Absolute,
                     .Height = 88
                   })

      ' Header Panel
      '-----------------------------------------------------------------------------------------------------------------
      Sections(0).AddViewColumn(New ViewColumn With
                                {
                                  .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                  .BackColor = MAINFORMSV.ApplicationColor,
                                  .ForeColor = MAINFORMSV.ForeColor,
                                  .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
                                })

      ' The first header row is index 0, and its single cell stretches the title label across 100
      ' percent of the row's width.
      Sections(0).ViewColumns(0).AddViewRow(New ViewRow With
                                            {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 32
                                            })
      Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
        New ViewCell With
        {
          .Control = _cfg.Fields.HeaderPanelTitleLabel,
          .WidthSizeType = Windows.Forms.SizeType.Percent,
          .Width = 100
        })

      Sections(0).ViewColumns(0).AddViewRow(New ViewRow With
                                            {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 32
                                            })
      ' This row is index 1 because it is added after the title row; it carries the subtitle label
      ' at full width.
      Sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
        New ViewCell With
        {
          .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
          .WidthSizeType = Windows.Forms.SizeType.Percent,
          .Width = 100
        })

      ' Content Panel
      '-----------------------------------------------------------------------------------------------------------------
      Sections.Add(New ViewSection)
      ' Unlike the header, the content section sets no height. Its one column holds a single row
      ' whose only cell is the main panel, padded 5 pixels on the left and right.
      Sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
      Sections(1).ViewColumns(0).AddViewRow(New ViewRow With
                                            {
                                              .ViewCells = New List(Of ViewCell) From {
                                                New ViewCell With {
                                                  .Control = GetMainPanel(),
                                                  .Padding = New Windows.Forms.Padding(5, 0, 5, 0)
                                                }
                                              }
                                            })

      ' Wraps the header and content sections in the outer layout panel and tags it with the
      ' screen-panel Id constant.
      Return New LayoutPanel(Sections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}


    End Function

    ''' <summary>
    ''' Builds the editor body as a 107-pixel input block above a 55-pixel button block. Each call
    ''' creates new layout objects, but they hold the same configured controls from _cfg.
    ''' </summary>
    Private Function GetMainPanel() As Panel
      Dim Sections As New List(Of ViewSection)

      ' The height of 107 fits three 29-pixel rows plus the column's 10-pixel top and bottom
      ' padding: 3 × 29 + 10 + 10 = 107.
      Sections.Add(New ViewSection With
         {
           .HeightSizeType = Windows.Forms.SizeType.Absolute,
           .Height = 107
         })

      ' The input column has an absolute width of 450 pixels, so its label and input cells share a
      ' fixed width rather than the full panel width.
      Sections(0).AddViewColumn(New ViewColumn With
                                {
                                  .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                  .Width = 450,
                                  .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
                                })

      With Sections(0).ViewColumns(0)
        .AddViewRow(New ViewRow With
                                            {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29
                                            })
        ' Each input row pairs a label in a fixed 145-pixel cell with its input in a 100-percent
        ' cell that takes the rest of the column width. The 6-pixel bottom padding spaces one
        ' row's controls from the next.
        .ViewRows(0).ViewCells.Add(
          New ViewCell With
          {
            .Control = _cfg.Fields.ConsignmentClientNameTextBox_Label,
            .WidthSizeType = Windows.Forms.SizeType.Absolute,
            .Width = 145,
            .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
          })
        .ViewRows(0).ViewCells.Add(
          New ViewCell With
          {
            .Control = _cfg.Fields.ConsignmentClientNameTextBox,
            .WidthSizeType = Windows.Forms.SizeType.Percent,
            .Width = 100,
            .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
          })
        .AddViewRow(New ViewRow With
                             {
                               .HeightSizeType = Windows.Forms.SizeType.Absolute,
                               .Height = 29
                             })
        .ViewRows(1).ViewCells.Add(
          New ViewCell With
          {
            .Control = _cfg.Fields.TrackingCodeTextBox_Label,
            .WidthSizeType = Windows.Forms.SizeType.Absolute,
            .Width = 145,
            .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
          })
        .ViewRows(1).ViewCells.Add(
          New ViewCell With
          {
            .Control = _cfg.Fields.TrackingCodeTextBox,
            .WidthSizeType = Windows.Forms.SizeType.Percent,
            .Width = 100,
            .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
          })
        .AddViewRow(New ViewRow With
                             {
                               .HeightSizeType = Windows.Forms.SizeType.Absolute,
                               .Height = 29
                             })
        ' The third row, index 2, follows the same label-and-input pattern for the return reason
        ' combo box.
        .ViewRows(2).ViewCells.Add(
          New ViewCell With
          {
            .Control = _cfg.Fields.ReturnReasonIDComboBox_Label,
            .WidthSizeType = Windows.Forms.SizeType.Absolute,
            .Width = 145,
            .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
          })
        .ViewRows(2).ViewCells.Add(
          New ViewCell With
          {
            .Control = _cfg.Fields.ReturnReasonIDComboBox,
            .WidthSizeType = Windows.Forms.SizeType.Percent,
            .Width = 100,
            .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
          })
      End With


      ' The height of 55 covers a 5-pixel separator row, a 40-pixel button row and the column's
      ' 10-pixel bottom padding: 5 + 40 + 10 = 55.
      Sections.Add(New ViewSection With
         {
           .HeightSizeType = Windows.Forms.SizeType.Absolute,
           .Height = 55
         })

      ' Buffer
      '---------------------------------------------------------------------------------------------------------------
      Sections(1).AddViewColumn(New ViewColumn With
                                {
                                  .Padding = New Windows.Forms.Padding(5, 0, 5, 10)
                                })
      ' This 5-pixel row holds only the separator line between the input block and the buttons.
      Sections(1).ViewColumns(0).AddViewRow(New ViewRow With
                                            {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 5
                                            })

      ' Separator
      '---------------------------------------------------------------------------------------------------------------
      Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
        New ViewCell With
        {
          .Control = New Separator
        })
      ' Buttons
      '---------------------------------------------------------------------------------------------------------------
      Sections(1).ViewColumns(0).AddViewRow(New ViewRow With
                                            {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 40
                                            })
      ' A blank cell with no size set is added first in row 1, so it comes ahead of the two
      ' buttons.
      Sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
        New ViewCell)
      ' Both buttons are fixed at 100 pixels wide and pushed down by 10 pixels of top padding.
      ' Cancel also has 10 pixels of right padding, which keeps it apart from Save.
      Sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
        New ViewCell With
        {
          .Control = _cfg.Fields.MainCancelButton,
          .WidthSizeType = Windows.Forms.SizeType.Absolute,
          .Width = 100,
          .Padding = New Windows.Forms.Padding(0, 10, 10, 0)
        })
      Sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
        New ViewCell With
        {
          .Control = _cfg.Fields.MainSaveButton,
          .WidthSizeType = Windows.Forms.SizeType.Absolute,
          .Width = 100,
          .Padding = New Windows.Forms.Padding(0, 10, 0, 0)
        })

      ' Unlike CreateScreen, this returns a plain Panel with both extra constructor arguments
      ' passed as Nothing.
      Return New Panel(Sections, Nothing, Nothing)

    End Function

  End Class

End Namespace
