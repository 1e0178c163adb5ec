' Builds the stocktake asset editor screen as a tree of layout sections, columns, rows and cells,
' filled with controls taken from the configuration's Fields. CreateScreen produces the outer
' layout panel, which has two sections: an 88-pixel coloured header with a title and a subtitle
' label, and a content section whose only cell holds the panel from GetMainPanel. GetMainPanel
' lays out two side-by-side columns of label and value rows, then a footer holding Cancel and Save
' buttons. Each row and cell is reached by index after it is appended, so the order of the
' AddViewRow calls decides every later index.
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls

Namespace StocktakeAsset.Editor
''' <summary>
''' Keeps no state besides the configuration; it only turns the configuration's field controls into
''' layout objects and returns them.
''' </summary>
Public Class View

	''' <summary>
	''' Supplies every label, input control and button placed on the screen through its Fields
	''' member; it is set once in the constructor and read on each build.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	''' <summary>
	''' Only stores the reference. A Nothing configuration is not rejected here; it surfaces as a
	''' null reference error on the first _cfg.Fields access inside CreateScreen or GetMainPanel.
	''' </summary>
	Public Sub New(config As Configuration)
		_cfg = config
	End Sub

	''' <summary>
	''' The header section is added first, so it is sections(0), and the content section second, so
	''' it is sections(1); every index used below relies on that order.
	''' </summary>
	Public Function CreateScreen() As LayoutPanel

		Dim sections As New List(Of ViewSection)

		' The fixed 88-pixel header fits two 32-pixel rows plus the column's 10-pixel top and
		' bottom padding: 32 + 32 + 10 + 10 = 84, four pixels under the section height.
		sections.Add(New ViewSection With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 88
		})

		Dim accSummary = sections(0)
		' The header column takes the header-panel identifier and its back and fore colours from
		' MAINFORMSV, so the title strip follows those colour settings.
		accSummary.AddViewColumn(New ViewColumn With {
		 .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
		 .BackColor = MAINFORMSV.ApplicationColor,
		 .ForeColor = MAINFORMSV.ForeColor,
		 .Padding = New Padding(10, 10, 10, 10)
		})

		' Each header row is a fixed 32 pixels and holds a single cell set to 100 percent width,
		' so each label is sized to the whole row.
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
		  .HeightSizeType = SizeType.Absolute,
		  .Height = 32
		 })

		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.HeaderPanelTitleLabel,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100
		})

		' Appended after the title row, so it becomes index 1, which the next cell addresses;
		' swapping these two AddViewRow calls would swap which label each ViewRows index reaches.
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
		  .HeightSizeType = SizeType.Absolute,
		  .Height = 32
		 })

		sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100
		})

		' The content section is created with no height settings, unlike the header's absolute 88,
		' so its height comes from ViewSection's defaults. Its single column is tagged with the
		' content-panel identifier.
		sections.Add(New ViewSection)
		sections(1).AddViewColumn(New ViewColumn With {
		 .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
		})

		'By recreating the view everytime a work area is reopened, all the controls will have their proper parent panels with
		'removing any issues with controls being removed from screens that are not open.
		sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
		  .ViewCells = New List(Of ViewCell) From {
		   New ViewCell With {
			.Control = GetMainPanel(),
			.Padding = New Padding(5, 0, 5, 0)
		   }
		  }
		 }
		)

		' The outer panel gets the screen-panel identifier, while the header and content columns
		' carry their own, so all three can be told apart by Id.
		Return New LayoutPanel(sections) With {
		 .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
		}

	End Function

#Region "Main Panel"

	''' <summary>
	''' Builds a new Panel on each call, with two sections: sections(0) holds the two detail columns
	''' and sections(1) the footer with a separator and the Cancel and Save buttons. Every label,
	''' input and button comes from _cfg.Fields; only the three separators are created here, new on
	''' each call.
	''' </summary>
	Private Function GetMainPanel() As Panel
		Dim sections As New List(Of ViewSection)
		' 455 matches the taller left column: fifteen 29-pixel rows plus 10 pixels of padding
		' above and below, 15 × 29 + 20 = 455. A row added to that column without raising this
		' height would ask for more than the section's fixed height.
		sections.Add(New ViewSection With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 455
		})

		' The left column is a fixed 500 pixels wide; it is ViewColumns(0) because it is added
		' before the second column at the AssetFullDetails step.
		Dim pnlAssetDetails = sections(0)
		pnlAssetDetails.AddViewColumn(New ViewColumn With {
		  .WidthSizeType = SizeType.Absolute,
		  .Width = 500,
		  .Padding = New Padding(10, 10, 10, 10)
		 })

		'Asset Serial
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		' Every left-column row repeats one pattern: a 190-pixel absolute label cell, then a
		' 100-percent value cell, both with 6 pixels of bottom padding, so the labels share one
		' fixed width and the values are sized by percentage. The ViewRows index in each call must
		' equal the number of rows appended before it, because each AddViewRow adds to the end.
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.AssetSerialNoTextBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 190,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.AssetSerialNoTextBox,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		'WorkflowType Name
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.WorkflowTypeNameTextBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 190,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.WorkflowTypeNameTextBox,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		'Consignment Client
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.ConsignmentClientNameTextBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 190,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.ConsignmentClientNameTextBox,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		'Composite Owner Client
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.CompositeOwnerClientNameTextBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 190,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.CompositeOwnerClientNameTextBox,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		'Asset Type          
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.AssetTypeNameTextBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 190,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.AssetTypeNameTextBox,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		'Asset Model
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		' Model is the only combo box in the left column; it still uses the same label and value
		' cell layout as the text boxes around it.
		sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.AssetModelIDComboBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 190,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.AssetModelIDComboBox,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		'Model Group
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.ModelGroupNameTextBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 190,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.ModelGroupNameTextBox,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		'Service Contract Name
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.ServiceContractNameTextBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 190,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.ServiceContractNameTextBox,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		'Asset Status
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.AssetStatusNameTextBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 190,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.AssetStatusNameTextBox,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		'CriticalFailureCategory          
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.CriticalFailureCategoryNameTextBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 190,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.CriticalFailureCategoryNameTextBox,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		'ReturnReason          
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.ReturnReasonNameTextBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 190,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.ReturnReasonNameTextBox,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		'DispatchOrderNo
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.DispatchOrderNoTextBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 190,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.DispatchOrderNoTextBox,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		' Row 12 holds a full-width separator instead of a label and value pair, dividing the
		' fields above it from the stock location and stocktake item status rows, which are 13 and
		' 14. A row inserted anywhere above this point shifts the index of every row below it.
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {
		 .Control = New Separators.Separator,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		'StockLocationName
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.StockLocationNameTextBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 190,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.StockLocationNameTextBox,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		'Stocktake Item Status
		sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		' Row 14 is the last of the fifteen rows that the 455-pixel section height allows for.
		sections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.StocktakeItemStatusNameTextBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 190,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.StocktakeItemStatusNameTextBox,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		'**************************************************************************************************************************************************************

		Dim AssetFullDetails = sections(0)
		' AssetFullDetails names sections(0) again. This second column is therefore added to the
		' same section as the left column and sits beside it rather than starting a new section.
		' At 550 pixels it is 50 wider than the left column, and its labels use 225 pixels instead
		' of 190. Its fourteen rows need 14 × 29 + 20 = 426 pixels, 29 under the section's 455,
		' which leaves room for exactly one more row.
		AssetFullDetails.AddViewColumn(New ViewColumn With {
		  .WidthSizeType = SizeType.Absolute,
		  .Width = 550,
		  .Padding = New Padding(10, 10, 10, 10)
		 })

		'ManufacturerID
		sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		' All rows from here on address ViewColumns(1), so they depend on this column being the
		' second one added to the section.
		sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.ManufacturerIDComboBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 225,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		' Manufacturer, manufacture year, badge client and label client use combo boxes, but their
		' rows keep the same cell layout as the text box rows.
		sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.ManufacturerIDComboBox,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		'ManufactureYear
		sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.ManufactureYearComboBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 225,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.ManufactureYearComboBox,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		'ManufacturerSerialNo
		sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.ManufacturerSerialNoTextBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 225,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.ManufacturerSerialNoTextBox,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		'ModuleSerialNo
		sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.ModuleSerialNoTextBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 225,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.ModuleSerialNoTextBox,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		'BadgeClientIDs
		sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.BadgeClientIDComboBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 225,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.BadgeClientIDComboBox,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		'LabelClientIDs
		sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.LabelClientIDComboBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 225,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.LabelClientIDComboBox,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		'HasStocktakeAssetFile
		sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.HasStocktakeAssetFileCheckBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 225,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		' Row 6 mixes cell kinds. The check box gets a fixed 60 pixels instead of a percentage, an
		' empty 100-percent cell follows, and then come the two photo buttons at 90 and 60 pixels,
		' each with 6 pixels of left padding.
		sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.HasStocktakeAssetFileCheckBox,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 60,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		' This cell has no control; it takes the percentage share of the row between the check box
		' and the photo buttons, so the buttons come after a gap of variable width.
		sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell With {
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100
		})

		sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.Main_AddPhotoButton,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 90,
		 .Padding = New Padding(6, 0, 0, 6)
		})
		sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.Main_ViewPhotoButton,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 60,
		 .Padding = New Padding(6, 0, 0, 6)
		})

		sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		' A full-width separator in the right column's row 7; the stock location rows after it use
		' indexes 8 through 13.
		sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell With {
		 .Control = New Separators.Separator,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		'StockLocationFullname
		sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		sections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.StockLocationFullNameTextBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 225,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.StockLocationFullNameTextBox,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		'Parent StockLocationFullname
		sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		sections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.ParentStockLocationFullNameTextBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 225,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.ParentStockLocationFullNameTextBox,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		'Suggested StockLocationFullname
		sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.SuggestedStockLocationNameTextBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 225,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.SuggestedStockLocationNameTextBox,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		'Suggested Parent StockLocationFullname
		sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		sections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.SuggestedParentStockLocationFullNameTextBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 225,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.SuggestedParentStockLocationFullNameTextBox,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		'LayerCount
		sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		sections(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.LayerCountTextBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 225,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		' The layer count row has a third cell. After the 225-pixel label and the percentage text
		' box comes the 180-pixel add-stock-location button, with 6 pixels of left padding.
		sections(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.LayerCountTextBox,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		'Main_AddStockLocationButton
		sections(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.Main_AddStockLocationButton,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 180,
		 .Padding = New Padding(6, 0, 0, 6)
		})

		'ResortParent StockLocationFullname
		sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 29
		})
		sections(0).ViewColumns(1).ViewRows(13).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.ReSortParentStockLocationNameTextBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 225,
		 .Padding = New Padding(0, 0, 0, 6)
		})
		sections(0).ViewColumns(1).ViewRows(13).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.ReSortParentStockLocationNameTextBox,
		 .WidthSizeType = SizeType.Percent,
		 .Width = 100,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		' Row 13 holds two label and value pairs. First is the resort parent pair in the usual
		' layout, then a 65-pixel label whose 15 pixels of left padding separate it from the text
		' box before it, and finally a 50-pixel text box that ends the row.
		sections(0).ViewColumns(1).ViewRows(13).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.ReSortStockLayerStockLocationNameTextBox_Label,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 65,
		 .Padding = New Padding(15, 0, 0, 6)
		})
		sections(0).ViewColumns(1).ViewRows(13).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.ReSortStockLayerStockLocationNameTextBox,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 50,
		 .Padding = New Padding(0, 0, 0, 6)
		})

		' The footer section is fixed at 55 pixels. Its column adds 10 pixels of bottom padding
		' and its two rows are 5 and 40 pixels, so 5 + 40 + 10 = 55.
		sections.Add(New ViewSection With {
		 .HeightSizeType = SizeType.Absolute,
		 .Height = 55
		})

		sections(1).AddViewColumn(New ViewColumn With {
		 .Padding = New Padding(5, 0, 5, 10)
		 })

		' A 5-pixel row holding only a separator draws the line between the detail columns and the
		' buttons.
		sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
		  .HeightSizeType = SizeType.Absolute,
		  .Height = 5
		 })

		sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
		 .Control = New Separators.Separator
		})

		sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
		  .HeightSizeType = SizeType.Absolute,
		  .Height = 40
		 })

		' This empty cell comes before the buttons and has no size settings, so its width follows
		' ViewCell's defaults. It takes the row's first position, with the fixed 100-pixel Cancel
		' and Save cells after it.
		sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)

		' Cancel has 10 pixels of right padding that Save lacks, which keeps a gap between the two
		' buttons; both also take 10 pixels of top padding inside the 40-pixel row.
		sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.MainCancelButton,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 100,
		 .Padding = New Padding(0, 10, 10, 0)
		})
		sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
		 .Control = _cfg.Fields.MainSaveButton,
		 .WidthSizeType = SizeType.Absolute,
		 .Width = 100,
		 .Padding = New Padding(0, 10, 0, 0)
		})

		' The footer is the second section, below the 455-pixel details section, so the panel's
		' sections ask for 455 + 55 = 510 pixels of fixed height in all.
		Return New Panel(sections)

	End Function

#End Region

End Class
End Namespace
