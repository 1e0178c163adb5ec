' Moves data between the data layer and the editor's controls. RefreshControls loads the existing
' record and the asset type and model lists into SCREENDATA, then copies their values into Fields.
' Main_PreSave validates the input, while Main_Save and Delete send Fields values back and show
' failures to the user. A DispatchOrderAssetTypeID in Fields means an existing record is being
' edited; without one, a new line is being added for the spawning dispatch order.
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Structures

Namespace DispatchOrderAssetType.Editor
''' <summary>
''' Immutable set of three flags fixed at construction. The ReadOnly auto-properties are filled
''' through their backing fields.
''' </summary>
Public Structure State

	Public ReadOnly Property Add As Boolean
	Public ReadOnly Property Edit As Boolean
	Public ReadOnly Property IsComplete As Boolean

	Public Sub New(Add As Boolean, Edit As Boolean, IsComplete As Boolean)

		_Add = Add
        _Edit = Edit
        _IsComplete = IsComplete
	End Sub

End Structure
Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Cleared on construction, after each RefreshControls and after a successful save.
    ''' Configuration.Refresh reloads the controls while it is True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
        Me._cfg = configuration
        Me.IsDirty = False
    End Sub

    ''' <summary>
    ''' Fills SCREENDATA.CacheItem with the single record for the current ID, or clears it when
    ''' adding. A failed fetch and a result that is not exactly one row both throw
    ''' ScreenDataException, differing only in the second flag. Configuration.Refresh catches these
    ''' and turns them into an abort.
    ''' </summary>
    Private Sub LoadScreenData()

        Dim Fields As Fields = _cfg.Fields

        ' Get the cache items
        If Fields.DispatchOrderAssetTypeID.HasValue Then

			Dim CacheItem_ As GALROREN.Common.DAL.Framework.CacheItem = APSV.DataLayer.DispatchOrderAssetType.Get(Fields.DispatchOrderAssetTypeID)

			If Not CacheItem_.Success Then
				Throw New Common.Structures.ScreenDataException(CacheItem_, False, False)

			ElseIf Not CacheItem_.IsSingleRow Then
				Throw New Common.Structures.ScreenDataException(CacheItem_, True, False)
			End If

			SCREENDATA.CacheItem = CacheItem_
        Else
            SCREENDATA.CacheItem = Nothing
        End If

        ' Free the local resources
        Fields = Nothing

    End Sub

    Public Sub RefreshControls()

        Dim Cfg As Configuration = _cfg
        Dim Fields As Fields = _cfg.Fields

        WFSV.IsSuppressEvents = True

        ' Initialise the screen data members
        If Not Cfg.IsInitialised Then
            ' Only on the first load are the inputs blanked and the record ID taken from the spawn
            ' parameters. Later refreshes keep the current ID, which after a save is the saved
            ' record's ID.
            Fields.DispatchOrderAssetTypeID = Nothing
			Fields.DispatchOrderID = Nothing
			Fields.IsComplete = False
			Fields.AssetTypeIDComboBox.SelectedValue = Nothing
			Fields.MaxAssetCountTextBox.Value = Nothing
			Fields.AssetModelIDComboBox.SelectedValue = Nothing
			Fields.DispatchOrderAssetTypeID = Cfg.SpawnParameters.DispatchOrderAssetTypeID
		End If

		LoadScreenData()

		' Events are re-enabled before leaving early, so the screen is not left with its handlers
		' silenced.
		If Cfg.IsAbortAndClose Then
			WFSV.IsSuppressEvents = False
			Exit Sub
		End If

		If Fields.DispatchOrderAssetTypeID.HasValue Then Fields.DispatchOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.DispatchOrderAssetType.Fields.DISPATCHORDERID, True)
		' When adding, the owning dispatch order comes from the spawn parameters on the first load
		' only. Later refreshes keep the value already in Fields.
		If Not Fields.DispatchOrderAssetTypeID.HasValue AndAlso
		 Not Cfg.IsInitialised Then Fields.DispatchOrderID = Cfg.SpawnParameters.DispatchOrderID
		If Fields.DispatchOrderAssetTypeID.HasValue Then Fields.IsComplete = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.DispatchOrderAssetType.Fields.ISCOMPLETE, True)
		SCREENDATA.AssetTypeIDComboBox_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
		If Not SCREENDATA.AssetTypeIDComboBox_CACHEITEM.Success Then

			Throw New Common.Structures.ScreenDataException(SCREENDATA.AssetTypeIDComboBox_CACHEITEM, False, False)

		End If
		Fields.AssetTypeIDComboBox.Initialize(SCREENDATA.AssetTypeIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID, GALROREN.Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)
		If Fields.DispatchOrderAssetTypeID.HasValue Then Fields.AssetTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.DispatchOrderAssetType.Fields.ASSETTYPEID, True)
		If Fields.DispatchOrderAssetTypeID.HasValue Then Fields.MaxAssetCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.DispatchOrderAssetType.Fields.MAXASSETCOUNT, True)
		' The model list depends on the chosen type. With a type, the model combo gets Mixed
		' dependency permission and a list for that type; the second argument is True only when
		' adding. With no type, as on a new record, the combo is Denied and no model list is
		' fetched.
		If Fields.AssetTypeIDComboBox.SelectedValue.HasValue Then

			Fields.AssetModelIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Mixed
			SCREENDATA.AssetModelIDComboBox_CACHEITEM = APSV.DataLayer.AssetModel_InclAllModels.Get(Fields.AssetTypeIDComboBox.SelectedValue, Not Fields.DispatchOrderAssetTypeID.HasValue)
			If Not SCREENDATA.AssetModelIDComboBox_CACHEITEM.Success Then

				Throw New Common.Structures.ScreenDataException(SCREENDATA.AssetModelIDComboBox_CACHEITEM, False, False)

			End If
			Fields.AssetModelIDComboBox.Initialize(SCREENDATA.AssetModelIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetModel_InclAllModels.Fields.ASSETMODELID, GALROREN.Common.DAL.Silos.AssetModel_InclAllModels.Fields.ASSETMODELNAME)
		Else
			'== Data is not present; disable dependent controls/labels
			Fields.AssetModelIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Denied
		End If
		If Fields.DispatchOrderAssetTypeID.HasValue Then Fields.AssetModelIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.DispatchOrderAssetType.Fields.ASSETMODELID, True)

		' Events are restored and the edit flag is cleared only after every control holds its
		' loaded value, so the loaded values start out unedited.
		WFSV.IsSuppressEvents = False
		IsDirty = False
		Fields = Nothing
    End Sub

    ''' <summary>
    ''' Empty hook, called from ShowScreen after the first Refresh.
    ''' </summary>
    Public Sub SetControlInitialValues()
    End Sub

    ''' <summary>
    ''' Collects one line per failed check, shows them together joined by new lines, and returns
    ''' True only when there are none. Only the maximum count is checked, and an empty value passes.
    ''' For example, with a MinValue of 1, an entry of 0 adds "* Max Assets is less than the minimum
    ''' value (1)" and returns False.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        Dim Fields As Fields = _cfg.Fields
        Dim StringBuilder As New List(Of String)
    	If Fields.MaxAssetCountTextBox.Value IsNot Nothing AndAlso Fields.MaxAssetCountTextBox.Value < Fields.MaxAssetCountTextBox.MinValue Then StringBuilder.Add(String.Format("* Max Assets is less than the minimum value ({0})", Fields.MaxAssetCountTextBox.MinValue))
    	If StringBuilder.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, StringBuilder), False)

        Return (StringBuilder.Count = 0)

    End Function

    ''' <summary>
    ''' Sends the current field values to the data layer. On success, the returned value becomes
    ''' DispatchOrderAssetTypeID, so later reloads fetch that record, and IsDirty is cleared. A
    ''' failure is logged only when it is not a validation failure, but its user message is always
    ''' shown. The row-version flag is copied to the configuration in both cases.
    ''' </summary>
    Public Function Main_Save() As Boolean

        Dim Fields As Fields = _cfg.Fields

        Dim ProcResult As ProcResult = APSV.DataLayer.DispatchOrderAssetType.Save(Fields.AssetModelIDComboBox.SelectedValue, Fields.AssetTypeIDComboBox.SelectedValue, Fields.DispatchOrderAssetTypeID, Fields.DispatchOrderID, Fields.MaxAssetCountTextBox.Value)

        If ProcResult.Success Then

            'ByRef Validation
            Fields.DispatchOrderAssetTypeID = ProcResult.ReturnValue

            IsDirty = False

        Else

            If ProcResult.IsNotValidation Then MainForm.LogScreenProcResultError(ProcResult, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrderAssetType\DispatchOrderAssetType.Editor\DataBinder.vb", NameOf(Main_Save))
            MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage, False)

        End If

        'Validation post save action
        _cfg.HasRowVersionValidation = ProcResult.HasRowVersionValidation

        'Save is complete here.

        Main_Save = ProcResult.Success

    End Function

    ''' <summary>
    ''' Deletes the record with the current ID and returns True on success. A failure is logged
    ''' unless it is a validation failure, and its message is shown to the user.
    ''' </summary>
    Public Function Delete() As Boolean

        Dim ProcResult As ProcResult = APSV.DataLayer.DispatchOrderAssetType.Delete(_cfg.Fields.DispatchOrderAssetTypeID)

        If ProcResult.Success Then

            Delete = True

        Else

            If ProcResult.IsNotValidation Then MainForm.LogScreenProcResultError(ProcResult, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrderAssetType\DispatchOrderAssetType.Editor\DataBinder.vb", NameOf(Delete))

            MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage, False)
            Delete = False

        End If

    End Function

End Class
End Namespace
