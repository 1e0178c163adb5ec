Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Namespace DBUser_Options.Editor

    ''' <summary>
    ''' Moves saved user options between the data layer and this screen's controls, and tracks
    ''' unsaved changes through IsDirty.
    ''' </summary>
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

#Region "class Properties"

        Public Property IsDirty As Boolean = False

#End Region


#Region "Constructors"
        Sub New(ByVal configuration As GALROREN.Main.Screens.DBUser_Options.Editor.Configuration)
            'link to the command line paramater configuration
            _cfg = configuration
            IsDirty = False
        End Sub

#End Region
#Region "Configuration Code"

        Private Sub LoadScreenData()
            'simplify code usage
            With _cfg.Fields

                ' With no user ID there is no saved row to read, so the cached item is cleared
                ' instead.
                If .DBUserID.HasValue Then

                    Dim userOptionsItem As GALROREN.Common.DAL.Framework.CacheItem = APSV.DataLayer.DBUser_Options.Get(.DBUserID)

                    ' A failed read and a read that is not exactly one row both stop the load with
                    ' a ScreenDataException.
                    If Not userOptionsItem.Success Then
                        Throw New Common.Structures.ScreenDataException(userOptionsItem)
                    ElseIf Not userOptionsItem.IsSingleRow Then
                        Throw New Common.Structures.ScreenDataException(userOptionsItem, True)
                    End If

                    ' Stored in the shared SCREENDATA module, which IsValid later checks for
                    ' staleness.
                    SCREENDATA.CacheItem = userOptionsItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

#End Region
        ''' <summary>
        ''' Control events stay suppressed while values are loaded, so the load itself does not fire
        ''' change handlers. Suppression is lifted again before both normal exits.
        ''' </summary>
        Public Sub RefreshControls()
            'Programming Notes:032913 - All design time primary keys should be implemented as strings.

            'simplify code usage
            With _cfg.Fields

                'SHOULD CONTROL EVENTS BE SUPPRESSED?
                WFSV.IsSuppressEvents = True
                'SHOULD CONTROL EVENTS BE SUPPRESSED?

                If Not _cfg.IsInitialised Then

                    ' First load only: the fields are cleared, then the user ID is taken from the
                    ' spawn parameters. Later refreshes keep the current ID.
                    .DBUserID = Nothing
                    .DefaultLocationIDComboBox.SelectedValue = Nothing
                    .IsAutoCollapseFilterPanelCheckBox.IsChecked = False
                    .IsAutoCollapseLeftMenuCheckBox.IsChecked = False

                    .DBUserID = _cfg.SpawnParameters.DBUserID 'CODECLOUD - spawnparameters (PKField)

                End If

                'load data from a data table or saved data here (GUI Base Data)
                LoadScreenData()

                'was screen close before completing the load operation?
                If _cfg.IsAbortAndClose Then

                    'SHOULD CONTROL EVENTS BE SUPPRESSED?
                    WFSV.IsSuppressEvents = False
                    'SHOULD CONTROL EVENTS BE SUPPRESSED?

                    Exit Sub

                End If

                'populate combo boxes and lookup tables
                SCREENDATA.DefaultLocationIDComboBox_CACHEITEM = APSV.DataLayer.Location.Get(Nothing)

                ' The location list has to load before the combo box can be filled.
                If Not SCREENDATA.DefaultLocationIDComboBox_CACHEITEM.Success Then
                    Throw New Common.Structures.ScreenDataException(SCREENDATA.DefaultLocationIDComboBox_CACHEITEM)
                End If

                ' Items are bound here, before SelectedValue is set below, so the saved location
                ' is set on a filled list.
                .DefaultLocationIDComboBox.Initialize(SCREENDATA.DefaultLocationIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Location.Fields.LOCATIONID, Common.DAL.Silos.Location.Fields.LOCATIONNAME)
                'populate combo boxes and lookup tables

                'FIELD INITIALISATION
                If .DBUserID IsNot Nothing Then .DefaultLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.DBUser_Options.Fields.DEFAULTLOCATIONID, True)
                ' Values from the saved row are applied only when a user ID exists.
                If .DBUserID IsNot Nothing Then .IsAutoCollapseFilterPanelCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DBUser_Options.Fields.ISAUTOCOLLAPSEFILTERPANEL, True)
                ' With no user ID on first load, the box stays unchecked as the default for a new
                ' row.
                If .DBUserID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsAutoCollapseFilterPanelCheckBox.IsChecked = False
                If .DBUserID IsNot Nothing Then .IsAutoCollapseLeftMenuCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.DBUser_Options.Fields.ISAUTOCOLLAPSELEFTMENU, True)
                If .DBUserID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsAutoCollapseLeftMenuCheckBox.IsChecked = False
                'FIELD INITIALISATION

                'SHOULD CONTROL EVENTS BE SUPPRESSED?
                WFSV.IsSuppressEvents = False
                'SHOULD CONTROL EVENTS BE SUPPRESSED?

                'reset the IsDirty check after loading the screen data
                IsDirty = False

            End With
        End Sub

        Public Sub SetControlInitialValues()

            'populate any other default control values that should be set once on load

        End Sub

        ''' <summary>
        ''' No checks are added to the error list yet, so this always returns True and shows no
        ''' message. Any errors added later are shown one per line.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            Dim errorsFound As New List(Of String)()

            With _cfg.Fields

                If errorsFound.Count > 0 Then
                    'build error message string
                    MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorsFound))
                End If

            End With

            Return (errorsFound.Count = 0)
        End Function

        ''' <summary>
        ''' The same call creates or updates the row. The returned key is kept so the next save
        ''' targets that row.
        ''' </summary>
        Public Function Main_Save() As Boolean

            With _cfg.Fields

                'save or create
                Dim procResult As GALROREN.Common.DAL.Framework.ProcResult = APSV.DataLayer.DBUser_Options.Save(.DBUserID, .IsAutoCollapseFilterPanelCheckBox.IsChecked, .IsAutoCollapseLeftMenuCheckBox.IsChecked, .DefaultLocationIDComboBox.SelectedValue)

                If procResult.Success Then
                    .DBUserID = procResult.ReturnValue
                    'reset the IsDirty check after saving the screen data
                    IsDirty = False
                Else
                    ' Only non-validation failures are logged. The user sees the message in either
                    ' case.
                    If procResult.IsNotValidation Then
                        MainForm.LogScreenProcResultError(procResult)
                    End If

                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing))
                End If

                'close the screen if there is no valid ROW_VERSION
                _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

                ' The row version flag is copied above whether or not the save succeeded.
                Return procResult.Success
            End With
        End Function
    End Class

End Namespace
