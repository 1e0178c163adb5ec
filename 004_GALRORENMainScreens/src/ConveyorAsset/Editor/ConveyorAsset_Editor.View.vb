Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Framework
Imports GALROREN.Common.Framework
Imports RalnoRo.WinForms.GameObjects
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace ConveyorAsset.Editor
	''' <summary>
	''' The View Class
	''' </summary>
	Public Class View

		''' <summary>
		''' Source of every label, text box and button placed below; this class only arranges them
		''' and builds no controls of its own apart from the separator.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' The configuration must already hold its Fields, because CreateScreen reads them straight
		''' from _cfg.
		''' </summary>
		Sub New(config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' Creates the controls for the Popup Screen
		''' </summary>
		Public Function CreateScreen() As LayoutPanel

			' Header section is fixed at 88 pixels and holds the two 32-pixel title rows inside
			' 10-pixel padding.
			Dim viewSections As New List(Of ViewSection) From
			{
			 New ViewSection With
				{
				 .HeightSizeType = SizeType.Absolute,
				 .Height         = 88
				}
			}

      ''''''''''''''''''''''''''
      '' Main Header Panel
      ''''''''''''''''''''''''''
      viewSections(0).AddViewColumn(
      New ViewColumn With
      {
	    .Id              = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
	    .BackColor       = MAINFORMSV.ApplicationColor,
       .ForeColor       = MAINFORMSV.ForeColor,
	    .Padding         = New Padding(10, 10, 10, 10)
      }
      )

      ' Rows are indexed in the order they are added, so the title is ViewRows(0) and the subtitle
      ' ViewRows(1). Inserting a row earlier shifts both indexes.
      viewSections(0).ViewColumns(0).AddViewRow(
      New ViewRow With
			{
			 .HeightSizeType = SizeType.Absolute,
			 .Height         = 32
			}
      )

      ' ViewRows(0) exists only after the AddViewRow call above, so the row has to be added before
      ' any cell is attached to it.
      viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
			New ViewCell With
			{
			 .Control         = _cfg.Fields.HeaderPanelTitleLabel,
			 .WidthSizeType   = SizeType.Percent,
			 .Width           = 100
			}
      )

      ' The second 32-pixel row plus the first and the 10-pixel top and bottom padding make up the
      ' 88-pixel header: 32 + 32 + 10 + 10 = 84, leaving 4 pixels spare.
      viewSections(0).ViewColumns(0).AddViewRow(
			New ViewRow With
			{
			 .HeightSizeType = SizeType.Absolute,
			 .Height         = 32
			}
      )

      viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
			New ViewCell With
			{
			 .Control         = _cfg.Fields.HeaderPanelSubTitleLabel,
			 .WidthSizeType   = SizeType.Percent,
			 .Width           = 100
			}
			)

      ''''''''''''''''''''''''''
      '' Main Content Panel
      ''''''''''''''''''''''''''
      viewSections.Add(New ViewSection)

      ' Unlike the 88-pixel header, the content section sets no height type or height, so its size
      ' is whatever ViewSection uses when none is given.
      viewSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

      ' Single cell holding the nested main panel, with 5-pixel side padding.
      viewSections(1).ViewColumns(0).AddViewRow(
			New ViewRow With
			{
			 .ViewCells = New List(Of ViewCell) From
				{New ViewCell With
				 {
				  .Control = GetMainPanel(),
				  .Padding = New Padding(5, 0, 5, 0)
				 }
				}
			}
      )

		  ' The list is ordered header first, then content. Each call builds new sections and
		  ' calls GetMainPanel again.
		  Return New LayoutPanel(viewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

		End Function

		''' <summary>
		''' Builds the nested body in two sections: a 310-pixel section with the error and warning
		''' rows in a 600-pixel-wide column, then a 55-pixel strip with a separator and the Cancel
		''' button.
		''' </summary>
		Private Function GetMainPanel() As Panel
			' 310 = two 145-pixel rows + 10 top + 10 bottom padding. Change this together with the
			' row heights.
			Dim viewSections As New List(Of ViewSection) From
			{
				New ViewSection With
				{
					.HeightSizeType = SizeType.Absolute,
					.Height = 310
				}
			}


      '''''''''''''''''''''''
      '' Error Message
      '''''''''''''''''''''''
      viewSections(0).AddViewColumn(
      New ViewColumn With
      {
       .WidthSizeType = SizeType.Absolute,
       .Width         = 600,
       .Padding       = New Padding(10, 10, 10, 10)
      }
      )

      ' The 145 here and in the warning row below are the two row heights that the 310-pixel
      ' section height is built from.
      viewSections(0).ViewColumns(0).AddViewRow(
      New ViewRow With
      {
       .HeightSizeType = SizeType.Absolute,
       .Height         = 145
      }
      )

      ' The label is a fixed 100 pixels and the text box is given 100 percent width.
      viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
			New ViewCell With
			{
			 .Control         = _cfg.Fields.ErrorMessageTextBox_Label,
       .WidthSizeType   = SizeType.Absolute,
       .Width           = 100,
       .Padding       = New Padding(0, 0, 0, 6)
			}
      )

      ' The text box uses the same 6-pixel bottom padding as its label, which sits in the same
      ' row.
      viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
      New ViewCell With
      {
       .Control         = _cfg.Fields.ErrorMessageTextBox,
       .WidthSizeType   = SizeType.Percent,
       .Width           = 100,
       .Padding       = New Padding(0, 0, 0, 6)
      }
			)

      '''''''''''''''''''''''
      '' Warning Message
      '''''''''''''''''''''''
      viewSections(0).ViewColumns(0).AddViewRow(
      New ViewRow With
      {
       .HeightSizeType = SizeType.Absolute,
       .Height         = 145
      }
      )

      ' Index 1 is the warning row that was just added. It repeats the error row's layout with a
      ' 100-pixel label, a 100-percent text box and 6-pixel bottom padding.
      viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
      New ViewCell With
      {
       .Control         = _cfg.Fields.WarningMessageTextBox_Label,
       .WidthSizeType   = SizeType.Absolute,
       .Width           = 100,
       .Padding       = New Padding(0, 0, 0, 6)
      }
      )

      viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
      New ViewCell With
      {
       .Control         = _cfg.Fields.WarningMessageTextBox,
       .WidthSizeType   = SizeType.Percent,
       .Width           = 100,
       .Padding       = New Padding(0, 0, 0, 6)
      }
      )

      '''''''''''''''''''''''
      '' Button Panel
      '''''''''''''''''''''''
      viewSections.Add(
      New ViewSection With
      {
       .HeightSizeType = SizeType.Absolute,
       .Height         = 55
      }
      )

      ' The 10-pixel bottom padding leaves 45 of the section's 55 pixels, which is exactly the
      ' 5-pixel separator row plus the 40-pixel button row.
      viewSections(1).AddViewColumn(
      New ViewColumn With
      {
       .Padding       = New Padding(5, 0, 5, 10)
      }
      )

      ' If this height or the 40-pixel row below changes, the section's 55 must change with it, or
      ' the rows no longer fit.
      viewSections(1).ViewColumns(0).AddViewRow(
       New ViewRow With
      {
       .HeightSizeType = SizeType.Absolute,
       .Height         = 5
      }
      )

      ' The separator cell sets no width, unlike the other cells in this panel.
      viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
      New ViewCell With
      {
       .Control         = New Separator
      }
      )

      viewSections(1).ViewColumns(0).AddViewRow(
      New ViewRow With
      {
       .HeightSizeType = SizeType.Absolute,
       .Height         = 40
      }
      )

      ' Empty placeholder, so the button is the row's second cell.
      viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)

      ' The 10-pixel top padding pushes the Cancel button down inside its 40-pixel row, below the
      ' separator.
      viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
      New ViewCell With
      {
       .Control         = _cfg.Fields.MainCancelButton,
       .WidthSizeType   = SizeType.Absolute,
       .Width           = 100,
       .Padding         = New Padding(0, 10, 0, 0)
      }
      )

			' Returned as a plain Panel so that CreateScreen can place it inside its content cell;
			' only the outer screen is a LayoutPanel with an Id.
			Return New Panel(viewSections)

		End Function

	End Class
End Namespace
