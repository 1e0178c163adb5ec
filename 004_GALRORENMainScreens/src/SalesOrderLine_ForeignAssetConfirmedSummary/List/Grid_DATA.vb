' Keeps one shared cache reference, two spawn flags and the layout of a list screen for confirmed
' foreign asset summaries. Grid_DATA drops its CacheItem once the data layer no longer holds that
' cache ID or its expiry time has passed. View takes a Configuration and arranges its fields:
' CreateScreen stacks a fixed-height header above a content area whose tab dock holds a scrollable
' grid panel under the key "Grid". Initialise selects the tab by that same key.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetConfirmedSummaryList
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.Helpers.GeneralHelpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.Enums
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetOriginatorDetail
Imports GALROREN.Common.Helpers.FileHelpers
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetActionValueEntry
Imports GALROREN.Common.DAL.Silos.EntityAttachmentLink
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetRecoveryDetail
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.DAL.Silos.Clients

Namespace SalesOrderLine_ForeignAssetConfirmedSummary.List

#Region "Grid_DATA"

	''' <summary>
	''' Because this is a Module, CacheItem is one value shared across the whole application, not
	''' one per screen instance.
	''' </summary>
	Module Grid_DATA

		Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

		Public Function IsValid() As Boolean

			If CacheItem Is Nothing Then Return False

			'Fail if cache empty or not found
			If Not APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
				' An ExpiryDateTime equal to the current time already counts as expired. Clearing
				' the reference makes later calls fail at the null check without asking the data
				' layer again, until a new CacheItem is assigned.
				CacheItem = Nothing
				Return False
			End If

			Return True

		End Function

	End Module

#End Region

#Region "SpawnParameters"

	''' <summary>
	''' Both interface flags start as False, and nothing in this class changes them, so only the
	''' code that creates the object can set them.
	''' </summary>
	Public Class SpawnParameters
		Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

		''' <summary>
		''' Is the Spawn Parameter Object passed with a spawn call?
		''' </summary>
		Public Property HasSpawnCallValue() As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
	End Class

#End Region

#Region "View"

	Public Class View

		Private ReadOnly _cfg As Configuration

		Sub New(config As Configuration)
			_cfg = config
		End Sub

		Public Sub Initialise()
			' The "Grid" key must match the one CreateScreen passes to AddTabToTabDock, or a
			' different tab is selected.
			_cfg.Fields.Tabs.SelectTab("Grid")
		End Sub

		Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

			' Sections are reached by index below, so vs(0) is the header because it is added
			' first and vs(1) is the content because it is added second. Reordering the Add calls
			' changes which block configures which section.
			Dim vs = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

			' The three header rows (32 + 32 + 29 = 93 pixels) plus the 20 points of vertical
			' column padding must fit inside this fixed 118-pixel band.
			vs.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 118
			   })

			vs(0).AddViewColumn(
			  New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
			' AddViewRow appends, so ViewRows(0), (1) and (2) below are the title, subtitle and
			' button rows, in the order they are added here.
			vs(0).ViewColumns(0).AddViewRow(
			  New RalnoRo.WinForms.Layout.Views.ViewRow With {
				 .HeightSizeType = SizeType.Absolute,
				 .Height = 32
			  })
			' The title takes 100 percent of the row, which is the width left after the fixed
			' 300-pixel user info cell.
			vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
			  New RalnoRo.WinForms.Layout.Views.ViewCell With {
				.Control = _cfg.Fields.HeaderPanelTitleLabel,
				.WidthSizeType = SizeType.Percent,
				.Width = 100
			  })
			vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
			  New RalnoRo.WinForms.Layout.Views.ViewCell With {
				.Control = _cfg.Fields.HeaderPanelUserInfoLabel,
				.WidthSizeType = SizeType.Absolute,
				.Width = 300
			  })

			vs(0).ViewColumns(0).AddViewRow(
			  New RalnoRo.WinForms.Layout.Views.ViewRow With {
				 .HeightSizeType = SizeType.Absolute,
				 .Height = 32
			  })
			vs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
			  New RalnoRo.WinForms.Layout.Views.ViewCell With {
				.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
				.WidthSizeType = SizeType.Percent,
				.Width = 100
			  })

			vs(0).ViewColumns(0).AddViewRow(
			  New RalnoRo.WinForms.Layout.Views.ViewRow With {
				 .HeightSizeType = SizeType.Absolute,
				 .Height = 29
			  })
			vs(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
			  New RalnoRo.WinForms.Layout.Views.ViewCell With {
				.Control = _cfg.Fields.ForeignAssetOriginatorClientEmailer_AllClientsButton,
				.WidthSizeType = SizeType.Absolute,
				.Width = 206,
				 .Padding = New Padding(0, 0, 10, 0)
			  })
			' This empty cell fills the rest of the row, so the e-mail button keeps its fixed
			' 206-pixel width at the left.
			vs(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)

			vs.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)
			vs(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

			' The grid panel is registered under the key Initialise selects, and it is added
			' before the tab dock is placed in the content row.
			_cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

			vs(1).ViewColumns(0).AddViewRow(
			  New RalnoRo.WinForms.Layout.Views.ViewRow() With {
				.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
				  New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}
				}
			  })

			Dim screen As New RalnoRo.WinForms.Layout.Panels.LayoutPanel(vs) With {
			  .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
			}

			Return screen

		End Function

		Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel

			Dim vs = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

			vs.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {
					 .HeightSizeType = SizeType.Percent,
					 .Height = 100
			   })
			' The 10-pixel padding on each side frames the grid, and the grid cell adds another 6
			' pixels below it.
			vs(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

			vs(0).ViewColumns(0).AddViewRow(
				  New RalnoRo.WinForms.Layout.Views.ViewRow With {
					.HeightSizeType = SizeType.Percent,
					.Height = 100
				  })
			vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
				New RalnoRo.WinForms.Layout.Views.ViewCell With {
				  .Control = _cfg.Fields.Grid,
				  .WidthSizeType = SizeType.Percent,
				  .Width = 100,
				  .Padding = New Padding(0, 0, 0, 6)
				})

			Dim panel = New RalnoRo.WinForms.Layout.Panels.Panel(vs)
			' Once the panel is smaller than 1150 by 200 pixels it scrolls instead of shrinking
			' the grid further.
			panel.AutoScrollMinSize = New Drawing.Size(1150, 200)
			panel.AutoScroll = True

			Return panel

		End Function

	End Class

#End Region

End Namespace
