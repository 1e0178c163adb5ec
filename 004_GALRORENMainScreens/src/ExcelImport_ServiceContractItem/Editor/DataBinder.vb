' Moves data between the service contract store and the editor's fields. RefreshControls is called
' from Configuration.Refresh. On first load it clears the fields and takes the contract ID and
' IsRemove from the spawn parameters. It then loads the contract row into the shared screen cache
' and copies the contract's full name, which GetScreenSubTitle returns for the header.
Imports CSISDL = RalnoRo.Intf.ServiceLocator
Imports CSWFSV = RalnoRo.WinForms.Settings.WFSV
Imports DRGA = GALROREN.Common.Helpers.APSV
Imports SCON = GALROREN.Common.DAL.Silos.ServiceContract
Imports SCONSL = GALROREN.Common.DAL.SilosLogic

Namespace ExcelImport_ServiceContractItem.Editor
	Public Class DataBinder
		Private ReadOnly _cfg As Configuration

		Public Property IsDirty As Boolean
		Public Sub New(configuration As Configuration)
			Me.IsDirty = False
			_cfg = configuration
			Me.IsDirty = False
		End Sub

		''' <summary>
		''' Throws ScreenDataException when the fetch fails or does not return exactly one row,
		''' leaving Refresh to abort the screen. With no contract ID, the cache is cleared instead.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields
				If .ServiceContractID.HasValue Then

					Dim ci As Common.DAL.Framework.CacheItem = DRGA.DataLayer.ServiceContract.Get(.ServiceContractID)

					If Not ci.Success Then
						Throw New Common.Structures.ScreenDataException(ci)
					ElseIf Not ci.IsSingleRow Then
						Throw New Common.Structures.ScreenDataException(ci, True)
					Else
						SCREENDATA.CacheItem = ci
					End If
				Else
					SCREENDATA.CacheItem = Nothing
				End If
			End With
		End Sub

		Public Sub RefreshControls()
			With _cfg.Fields
				' Events are suppressed while the fields are written so their change handlers do
				' not fire.
				CSWFSV.IsSuppressEvents = True

				If Not _cfg.IsInitialised Then
					.ServiceContractFullName = Nothing
					.ServiceContractID = Nothing
					.IsRemove = False
					.ImportProgressTextBox.Value = Nothing

					.ServiceContractID = _cfg.SpawnParameters.ServiceContractID
				End If

				LoadScreenData()

				If _cfg.IsAbortAndClose Then
					CSWFSV.IsSuppressEvents = False
					Exit Sub
				End If


				If .ServiceContractID.HasValue Then
					.ServiceContractFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(SCON.Fields.SERVICECONTRACTFULLNAME, True)
				End If


				If .ServiceContractID.HasValue AndAlso Not _cfg.IsInitialised Then
					.IsRemove = _cfg.SpawnParameters.IsRemove
				End If

				' IsRemove is taken from the spawn parameters on first load, whether or not a
				' contract is set.
				If Not .ServiceContractID.HasValue AndAlso Not _cfg.IsInitialised Then
					.IsRemove = _cfg.SpawnParameters.IsRemove
				End If

				CSWFSV.IsSuppressEvents = False
				' Clearing IsDirty lets the next Refresh skip reloading unless the binder is
				' marked dirty again or the cache becomes invalid.
				IsDirty = False
			End With
		End Sub

		Public Sub SetControlInitialValues()

		End Sub

		Public Function GetScreenSubTitle() As String
			Return _cfg.Fields.ServiceContractFullName
		End Function
	End Class
End Namespace
