Namespace RepatAssetAction.Details

	''' <summary>
	''' Wires control events to BusinessLogic handlers. It holds no state, so all of its work
	''' happens in the constructor.
	''' </summary>
	Public Class Controller

		''' <summary>
		''' Each construction attaches every handler once more, so building two Controllers over the
		''' same config would make each event run its handler twice.
		''' </summary>
		Public Sub New(ByVal config As Configuration)
			' Fields and every control it exposes must already exist, or construction stops
			' partway, leaving the earlier handlers attached.
			With config
				' Every handler target is taken from config.BusinessLogic, so Configuration must
				' build BusinessLogic before this class.
				AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

				'Buttons
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				' MainCancelButton is routed to CancelButton_Click, the one button here whose
				' handler name does not repeat the control name.
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

				' Each of the four import buttons gets its own handler, so changing one button's
				' behaviour touches only its target method.
				AddHandler .Fields.CancelImportButton.Click, AddressOf .BusinessLogic.CANCELIMPORTBUTTON_Click
				AddHandler .Fields.RepatAssetAction_ValidImport_CommitImportButton.Click, AddressOf .BusinessLogic.REPATASSETACTION_VALIDIMPORT_COMMITIMPORTBUTTON_Click
				AddHandler .Fields.RepatAssetAction_InvalidImport_ExportRepatAssetActionImportButton.Click, AddressOf .BusinessLogic.RepatAssetAction_InvalidImport_ExportRepatAssetActionImportButton_Click
				AddHandler .Fields.RepatAssetAction_InvalidImport_DiscardInvalidRowsButton.Click, AddressOf .BusinessLogic.RepatAssetAction_InvalidImport_DiscardInvalidRowsButton_Click

				'FileGrid - Grid
				AddHandler .Fields.RepatAssetActionFileGrid.ButtonClick, AddressOf .BusinessLogic.RepatAssetActionFileGrid_ButtonClick
				' The file grid is the only control wired for change, focus-loss and single-click
				' events, so those reactions exist only for it.
				AddHandler .Fields.RepatAssetActionFileGrid.GridChanged, AddressOf .BusinessLogic.RepatAssetActionFileGrid_GridChanged
				AddHandler .Fields.RepatAssetActionFileGrid.Leave, AddressOf .BusinessLogic.RepatAssetActionFileGrid_Leave
				AddHandler .Fields.RepatAssetActionFileGrid.RowClick, AddressOf .BusinessLogic.RepatAssetActionFileGrid_RowClick
				AddHandler .Fields.RepatAssetActionFileGrid.RowDoubleClick, AddressOf .BusinessLogic.RepatAssetActionFileGrid_RowDoubleClick

				'RepatAssetAction_InvalidImportGrid - Grid
				AddHandler .Fields.RepatAssetAction_InvalidImportGrid.ButtonClick, AddressOf .BusinessLogic.RepatAssetAction_InvalidImportGrid_ButtonClick
				' The invalid-import grid reacts only to button clicks and double-clicks; its
				' other events reach no handler from this class.
				AddHandler .Fields.RepatAssetAction_InvalidImportGrid.RowDoubleClick, AddressOf .BusinessLogic.RepatAssetAction_InvalidImportGrid_RowDoubleClick

				'ActionText
				AddHandler .Fields.ActionTextTextBox.TextChanged, AddressOf .BusinessLogic.ActionTextTextBox_TextChanged

				'FileListBox - ListBox Control
				AddHandler .Fields.FileListBox.DragDrop, AddressOf .BusinessLogic.FileListBox_DragDrop

			End With
		End Sub

	End Class 'Controller

End Namespace
