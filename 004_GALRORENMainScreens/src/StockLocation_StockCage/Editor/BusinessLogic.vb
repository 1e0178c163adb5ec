' Drives the stock cage editor screen: each public handler reacts to one field change by clearing
' dependent selections, reloading dependent drop-down lists from the data layer, marking the
' binder dirty and recomputing which controls can be used. All handlers share the Configuration
' passed to the constructor, reach controls through _cfg.Fields and keep loaded lists in
' SCREENDATA cache items. Permissions are layered: handlers set a dependency permission when a
' list can or cannot be loaded, RefreshState applies state rules from a snapshot built by
' GetState, and Main_RefreshControlPermissions sets the modal permission of save and cancel from
' dirtiness and Main_IsValid. An error in a handler sets the configuration's abort-and-close flag,
' and MainForm.ScreenCriticalError is then called. Saving runs binder and custom pre-save checks,
' then closes, refreshes or resets the screen according to configuration flags.
Option Explicit On
Option Infer Off

Imports GALROREN.Common
Imports GALROREN.Common.CustomReadOnlyScreen
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Editor
Imports RalnoRo.WinForms.Editor
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI

Namespace StockLocation_StockCage.Editor

    ''' <summary>
    ''' Keeps no screen data of its own beyond the configuration and the last state snapshot. Every
    ''' handler reads and writes controls through _cfg.Fields and calls _cfg.DataBinder and
    ''' _cfg.CustomMethods directly, so these must exist before the first event reaches this class.
    ''' </summary>
    Public Class BusinessLogic

#Region " Fields "

        ''' <summary>
        ''' Shared screen configuration. Besides the fields it carries the abort-and-close flag, the
        ''' latest custom method result and the dialog form, so methods here report through it
        ''' rather than by return values.
        ''' </summary>
        ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Snapshot of the screen's flags. It is replaced only in RefreshState, so between
        ''' refreshes it can lag behind the fields it was built from.
        ''' </summary>
        Private _currentState As State

        ''' <summary>
        ''' Gives the rest of the assembly the snapshot that RefreshState last computed, not a fresh
        ''' read of the fields.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

#Region " Constructors "


        ''' <summary>
        ''' Only stores the reference. No lists are loaded and RefreshState is not called here, so
        ''' the state snapshot stays at its default until something calls RefreshState.
        ''' </summary>
        Public Sub New(config As Configuration)

            _cfg = config

        End Sub


#End Region

#Region " KeyDown "

        ''' <summary>
        ''' Maps function keys and Alt shortcuts to focus moves and button actions. Select Case True
        ''' takes the first case whose expression is True, so the order of the cases decides any
        ''' overlap. In VB the = comparison binds tighter than And, so e.Alt And e.KeyCode = Keys.S
        ''' means Alt is held and S is pressed.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)

            Try
                With _cfg
                    Select Case True
                        Case e.KeyCode = Keys.F7
                            ' F7 moves focus to the previous control (forward argument False) and
                            ' F8 to the next one, both counted from the screen's active control.
                            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                        Case e.KeyCode = Keys.F8
                            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                        Case e.KeyCode = Keys.F11
                            ' F11 and F12 only highlight their buttons. The save or cancel itself
                            ' needs the matching Alt shortcut.
                            _cfg.Fields.MainSaveButton.Highlight()
                        Case e.Alt And e.KeyCode = Keys.S
                            With .Fields.MainSaveButton
                                ' Alt+S acts only when the save button is fully enabled, the same
                                ' gate MainSaveButton_Click checks again. Selecting the button
                                ' first moves focus onto it before the save starts.
                                If .ControlPermissions.CurrentPermissionType = PermissionType.ReadWriteDelete Then
                                    .Select()
                                    ' The click handler is reached through the configuration's
                                    ' BusinessLogic reference and gets Nothing for both sender and
                                    ' arguments, so it must not depend on either.
                                    _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                                End If
                            End With
                        Case e.KeyCode = Keys.F12
                            _cfg.Fields.MainCancelButton.Highlight()
                        Case e.Alt And e.KeyCode = Keys.C
                            With .Fields.MainCancelButton
                                ' Alt+C is gated on the cancel button's current permission in the
                                ' same way. The caption &Cancel set in
                                ' Main_RefreshControlPermissions gives that button the matching
                                ' mnemonic.
                                If .ControlPermissions.CurrentPermissionType = PermissionType.ReadWriteDelete Then
                                    .Select()
                                    _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                                End If
                            End With

                    End Select
                End With

            Catch ex As ScreenDataException

                ' A ScreenDataException carries parameter text and a user-facing message, and both
                ' are passed on to the abort report. Any other exception is passed on alone.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                ' This reads the shared flag rather than the outcome of this call, so any abort
                ' recorded on the configuration sends the screen down the critical-error path
                ' here. The same pattern closes every handler in this class.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region " ClientID "

        ''' <summary>
        ''' Rebuilds the model group list whenever the client ID changes, because ClientID is one of
        ''' the filters passed to ModelGroup.Get. The same clear, then reload-or-disable block
        ''' appears in five other handlers, so any change to its filter arguments must be made in
        ''' all six places.
        ''' </summary>
        Public Sub ClientID_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    ' The old selection is cleared first so that a model group from the previous
                    ' list cannot survive into a list it may not belong to.
                    .StockCageModelGroupIDComboBox.SelectedValue = Nothing

                    ' Both asset type and client must be set. If either is missing, the combo is
                    ' put at NoAccess through its dependency layer. And evaluates both sides here,
                    ' which makes no difference because each side is a plain HasValue read.
                    If (.AssetTypeIDComboBox.SelectedValue.HasValue And .ClientID.HasValue) Then

                        ' Raising the dependency layer before loading lets the combo become usable
                        ' again after an earlier NoAccess.
                        .StockCageModelGroupIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadWriteDelete

                        ' Arguments in order: no specific model group, the selected service
                        ' contract (which may be Nothing), the asset type, the client, the
                        ' foreign-asset tick, whether a service contract is required, the
                        ' repatriation tick, and True when StockLocationID is empty. The .Value
                        ' reads need the tick boxes and the requirement flag to hold a value; an
                        ' empty one raises an exception that the general handler turns into
                        ' abort-and-close.
                        SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM = APSV.DataLayer.ModelGroup.Get(
                                                                 Nothing,
                                                                 .StockCageServiceContractIDComboBox.SelectedValue,
                                                                 .AssetTypeIDComboBox.SelectedValue,
                                                                 .ClientID,
                                                             .IsStockCageForeignAssetCheckBox.IsChecked.Value,
                                                             .IsServiceContractReq.Value,
                                                             .IsStockCageRepatriationCheckBox.IsChecked.Value,
                                                             (Not .StockLocationID.HasValue)
                                                                  )

                        ' A failed data-layer call becomes a ScreenDataException built from the
                        ' cache item. The catch below turns it into abort-and-close, and the combo
                        ' is not initialised.
                        If Not SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM)

                        ' The suppression flag is raised only for the Initialize call and lowered
                        ' straight after it, so later code in the handler runs with events enabled
                        ' again.
                        WFSV.IsSuppressEvents = True
                        ' Initialize binds the cached data, using MODELGROUPID as the value and
                        ' MODELGROUPNAME as the display text.
                        .StockCageModelGroupIDComboBox.Initialize(SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM.Data, ModelGroup.Fields.MODELGROUPID, ModelGroup.Fields.MODELGROUPNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        ' On this path the previously loaded items stay in the combo; only its
                        ' dependency permission changes.
                        .StockCageModelGroupIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NoAccess
                    End If

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region " IsAssetStatusReq_TextChanged "

        ''' <summary>
        ''' Keeps the asset status label in step with its requirement flag. A trailing asterisk
        ''' marks the field as required, and Main_IsValid checks the same flag. A flag that is
        ''' Nothing counts as False in a VB If, so in that case the label shows no asterisk.
        ''' </summary>
        Public Sub IsAssetStatusReq_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields


                    If .IsAssetStatusReq Then
                        .StockCageAssetStatusIDComboBox_Label.Caption = "Asset Status: *"
                    Else
                        .StockCageAssetStatusIDComboBox_Label.Caption = "Asset Status: "
                    End If

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region " IsAssetTypeReq_TextChanged "

        ''' <summary>
        ''' Same label rule for the asset type: the asterisk follows IsAssetTypeReq, which
        ''' Main_IsValid uses to demand an asset type.
        ''' </summary>
        Public Sub IsAssetTypeReq_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields


                    If .IsAssetTypeReq Then
                        .AssetTypeIDComboBox_Label.Caption = "Asset Type: *"
                    Else
                        .AssetTypeIDComboBox_Label.Caption = "Asset Type: "
                    End If

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub


#End Region

#Region " IsConsignmentClientReq_TextChanged "

        ''' <summary>
        ''' Same label rule for the consignment client, tied to IsConsignmentClientReq and its check
        ''' in Main_IsValid.
        ''' </summary>
        Public Sub IsConsignmentClientReq_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields


                    If .IsConsignmentClientReq Then
                        .ConsignmentClientIDComboBox_Label.Caption = "Consignment Client: *"
                    Else
                        .ConsignmentClientIDComboBox_Label.Caption = "Consignment Client: "
                    End If

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region " IsFailureCategoryReq_TextChanged "

        ''' <summary>
        ''' Same label rule for the failure category, tied to IsFailureCategoryReq.
        ''' </summary>
        Public Sub IsFailureCategoryReq_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields


                    If .IsFailureCategoryReq Then
                        .StockCageFailureCategoryIDComboBox_Label.Caption = "Failure Category: *"
                    Else
                        .StockCageFailureCategoryIDComboBox_Label.Caption = "Failure Category: "
                    End If

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region " IsServiceContractReq_TextChanged "

        ''' <summary>
        ''' Besides updating the label, this reloads the model group list, because
        ''' IsServiceContractReq.Value is one of the ModelGroup.Get filters. Here that argument is
        ''' the value that has just changed, so the new list reflects the new requirement.
        ''' </summary>
        Public Sub IsServiceContractReq_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields


                    If .IsServiceContractReq Then
                        .StockCageServiceContractIDComboBox_Label.Caption = "Service Contract: *"
                    Else
                        .StockCageServiceContractIDComboBox_Label.Caption = "Service Contract: "
                    End If



                    .StockCageModelGroupIDComboBox.SelectedValue = Nothing

                    If (.AssetTypeIDComboBox.SelectedValue.HasValue And .ClientID.HasValue) Then

                        .StockCageModelGroupIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadWriteDelete

                        SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM = APSV.DataLayer.ModelGroup.Get(
                                                                 Nothing,
                                                                 .StockCageServiceContractIDComboBox.SelectedValue,
                                                                 .AssetTypeIDComboBox.SelectedValue,
                                                                 .ClientID,
                                                             .IsStockCageForeignAssetCheckBox.IsChecked.Value,
                                                             .IsServiceContractReq.Value,
                                                             .IsStockCageRepatriationCheckBox.IsChecked.Value,
                                                             (Not .StockLocationID.HasValue)
                                                                  )

                        If Not SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM)

                        WFSV.IsSuppressEvents = True
                        .StockCageModelGroupIDComboBox.Initialize(SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM.Data, ModelGroup.Fields.MODELGROUPID, ModelGroup.Fields.MODELGROUPNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        .StockCageModelGroupIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NoAccess
                    End If

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region " AssetTypeIDComboBox_SelectedValueChanged "

        ''' <summary>
        ''' The asset type feeds three dependent lists: asset models need only the asset type, model
        ''' groups need the asset type and the client, and service contracts need the asset type and
        ''' the consignment client. Each list is cleared and then reloaded or disabled. After that
        ''' the gas-regulator flag is looked up, the form is marked dirty, and permissions and state
        ''' are refreshed. Example: with a client ID but no consignment client, picking a type
        ''' reloads models and model groups while the service contract combo goes to NoAccess.
        ''' </summary>
        Public Sub AssetTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    .StockCageAssetModelIDComboBox.SelectedValue = Nothing

                    If .AssetTypeIDComboBox.SelectedValue.HasValue Then

                        .StockCageAssetModelIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadWriteDelete

                        ' AssetModel_InclUnknown.Get receives the asset type, True when the record
                        ' has no StockLocationID, and Nothing for its third filter. The result is
                        ' kept in SCREENDATA for the asset model combo.
                        SCREENDATA.StockCageAssetModelIDComboBox_CACHEITEM = APSV.DataLayer.AssetModel_InclUnknown.Get(
                                      .AssetTypeIDComboBox.SelectedValue,
                                      (Not .StockLocationID.HasValue),
                             Nothing
                                      )

                        If Not SCREENDATA.StockCageAssetModelIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.StockCageAssetModelIDComboBox_CACHEITEM)

                        WFSV.IsSuppressEvents = True
                        .StockCageAssetModelIDComboBox.Initialize(SCREENDATA.StockCageAssetModelIDComboBox_CACHEITEM.Data, AssetModel_InclUnknown.Fields.ASSETMODELID, AssetModel_InclUnknown.Fields.ASSETMODELNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        .StockCageAssetModelIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NoAccess
                    End If

                    .StockCageModelGroupIDComboBox.SelectedValue = Nothing

                    If (.AssetTypeIDComboBox.SelectedValue.HasValue And .ClientID.HasValue) Then

                        .StockCageModelGroupIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadWriteDelete

                        ' This reload runs before the service contract is cleared further down, so
                        ' the contract passed here is still the previous selection.
                        SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM = APSV.DataLayer.ModelGroup.Get(
                                                                 Nothing,
                                                                 .StockCageServiceContractIDComboBox.SelectedValue,
                                                                 .AssetTypeIDComboBox.SelectedValue,
                                                                 .ClientID,
                                                             .IsStockCageForeignAssetCheckBox.IsChecked.Value,
                                                             .IsServiceContractReq.Value,
                                                             .IsStockCageRepatriationCheckBox.IsChecked.Value,
                                                             (Not .StockLocationID.HasValue)
                                                                  )

                        If Not SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM)

                        WFSV.IsSuppressEvents = True
                        .StockCageModelGroupIDComboBox.Initialize(SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM.Data, ModelGroup.Fields.MODELGROUPID, ModelGroup.Fields.MODELGROUPNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        .StockCageModelGroupIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NoAccess
                    End If

                    .StockCageServiceContractIDComboBox.SelectedValue = Nothing

                    ' Service contracts need a consignment client as well as an asset type.
                    ' ServiceContract_SimpleList.Get receives no specific contract, the asset
                    ' type, Nothing for the third filter, the consignment client, the
                    ' no-StockLocationID flag and three False switches.
                    If (.AssetTypeIDComboBox.SelectedValue.HasValue And .ConsignmentClientIDComboBox.SelectedValue.HasValue) Then

                        .StockCageServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadWriteDelete

                        SCREENDATA.StockCageServiceContractIDComboBox_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(
                                           Nothing,
                                           .AssetTypeIDComboBox.SelectedValue,
                                           Nothing,
                                           .ConsignmentClientIDComboBox.SelectedValue,
                                           (Not .StockLocationID.HasValue),
                                              False,
                                              False,
                                              False
                                              )

                        If Not SCREENDATA.StockCageServiceContractIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.StockCageServiceContractIDComboBox_CACHEITEM)

                        WFSV.IsSuppressEvents = True
                        .StockCageServiceContractIDComboBox.Initialize(SCREENDATA.StockCageServiceContractIDComboBox_CACHEITEM.Data, ServiceContract_SimpleList.Fields.SERVICECONTRACTID, ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        .StockCageServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NoAccess
                    End If

                    ' Each pair of lines has complementary conditions, so together they clear the
                    ' asset model and then the model group whatever the asset type is. These
                    ' clears come after the reloads, so both combos end with fresh lists and no
                    ' selection.
                    If Not .AssetTypeIDComboBox.SelectedValue.HasValue Then .StockCageAssetModelIDComboBox.SelectedValue = Nothing

                    If .AssetTypeIDComboBox.SelectedValue.HasValue Then .StockCageAssetModelIDComboBox.SelectedValue = Nothing


                    If Not .AssetTypeIDComboBox.SelectedValue.HasValue Then .StockCageModelGroupIDComboBox.SelectedValue = Nothing

                    If .AssetTypeIDComboBox.SelectedValue.HasValue Then .StockCageModelGroupIDComboBox.SelectedValue = Nothing

                    ' IsGasRegulator must be set before RefreshState below, because GetState reads
                    ' it and a gas regulator puts the layer count box at NoAccess. The flag is
                    ' read from the single AssetType record for the selected ID; with no asset
                    ' type it is False.
                    If .AssetTypeIDComboBox.SelectedValue.HasValue Then
                        .IsGasRegulator = CType(APSV.DataLayer.AssetType.Get(.AssetTypeIDComboBox.SelectedValue), DAL.Framework.CacheItem).GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.AssetType.Fields.ISGASREGULATOR)
                    Else
                        .IsGasRegulator = False
                    End If

                    ' The form is marked dirty before Main_RefreshControlPermissions, so the save
                    ' button can be enabled if Main_IsValid also passes.
                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.ControlLeave)
                    RefreshState()

                    ' SetRequiredIf runs after the state refresh, so it sees the updated fields. A
                    ' result flagged as ScreenDataException is rethrown into the abort path. A
                    ' result that only carries a message is shown in a box, and the handler then
                    ' goes on to the next custom method.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.SetRequiredIf(sender, e)

                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

                    ' The custom hook specific to asset type runs last, and its result is handled
                    ' the same way as SetRequiredIf's.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.AssetTypeIDComboBox_SelectedValueChanged(sender, e)

                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region " ConsignmentClientIDComboBox_SelectedValueChanged "

        ''' <summary>
        ''' Reloads the service contract list, which needs both the asset type and the consignment
        ''' client, then resets the fields that depend on the client. Removing the client clears
        ''' asset type, asset model, asset status, failure category, model group and service
        ''' contract. Choosing a client unticks the internal box, the counterpart of the internal
        ''' handler, which clears the consignment client when ticked. The final pair of lines clears
        ''' the service contract either way.
        ''' </summary>
        Public Sub ConsignmentClientIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    .StockCageServiceContractIDComboBox.SelectedValue = Nothing

                    If (.AssetTypeIDComboBox.SelectedValue.HasValue And .ConsignmentClientIDComboBox.SelectedValue.HasValue) Then

                        .StockCageServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadWriteDelete

                        SCREENDATA.StockCageServiceContractIDComboBox_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(
                                                       Nothing,
                                                       .AssetTypeIDComboBox.SelectedValue,
                                                       Nothing,
                                                       .ConsignmentClientIDComboBox.SelectedValue,
                                                       (Not .StockLocationID.HasValue),
                                                          False,
                                                          False,
                                                          False
                                                          )

                        If Not SCREENDATA.StockCageServiceContractIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.StockCageServiceContractIDComboBox_CACHEITEM)

                        WFSV.IsSuppressEvents = True
                        .StockCageServiceContractIDComboBox.Initialize(SCREENDATA.StockCageServiceContractIDComboBox_CACHEITEM.Data, ServiceContract_SimpleList.Fields.SERVICECONTRACTID, ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        .StockCageServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NoAccess
                    End If

                    ' These single-condition lines act only when the client has been removed.
                    If Not .ConsignmentClientIDComboBox.SelectedValue.HasValue Then .AssetTypeIDComboBox.SelectedValue = Nothing

                    If .ConsignmentClientIDComboBox.SelectedValue.HasValue Then .IsInternalCheckBox.IsChecked = False

                    If Not .ConsignmentClientIDComboBox.SelectedValue.HasValue Then .StockCageAssetModelIDComboBox.SelectedValue = Nothing

                    If Not .ConsignmentClientIDComboBox.SelectedValue.HasValue Then .StockCageAssetStatusIDComboBox.SelectedValue = Nothing

                    If Not .ConsignmentClientIDComboBox.SelectedValue.HasValue Then .StockCageFailureCategoryIDComboBox.SelectedValue = Nothing

                    If Not .ConsignmentClientIDComboBox.SelectedValue.HasValue Then .StockCageModelGroupIDComboBox.SelectedValue = Nothing

                    If Not .ConsignmentClientIDComboBox.SelectedValue.HasValue Then .StockCageServiceContractIDComboBox.SelectedValue = Nothing

                    If .ConsignmentClientIDComboBox.SelectedValue.HasValue Then .StockCageServiceContractIDComboBox.SelectedValue = Nothing

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.ControlLeave)
                    RefreshState()

                    ' The custom SetClientID hook runs after dirtiness, permissions and state have
                    ' been refreshed, and its result is handled like the other custom calls. The
                    ' owner handler calls the same hook.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.SetClientID(sender, e)

                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region " IsInternalCheckBox_ToggleStateChanged "

        ''' <summary>
        ''' Every paired line clears its combo whichever way the box is ticked, so toggling internal
        ''' always empties asset type, asset model, asset status, failure category, model group and
        ''' service contract. Only ticking it also clears the consignment client and unticks the
        ''' foreign-asset and repatriation boxes. Together with the other two tick handlers, this
        ''' keeps the three boxes mutually exclusive. While internal stays ticked, RefreshState puts
        ''' those six fields at NoAccess.
        ''' </summary>
        Public Sub IsInternalCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    ' IsChecked is nullable. If it is Nothing, both the plain form and the Not
                    ' form evaluate to Nothing, which If treats as False, so neither line of a
                    ' pair clears anything.
                    If Not .IsInternalCheckBox.IsChecked Then .AssetTypeIDComboBox.SelectedValue = Nothing

                    If .IsInternalCheckBox.IsChecked Then .AssetTypeIDComboBox.SelectedValue = Nothing

                    If .IsInternalCheckBox.IsChecked Then .ConsignmentClientIDComboBox.SelectedValue = Nothing

                    If .IsInternalCheckBox.IsChecked Then .IsStockCageForeignAssetCheckBox.IsChecked = False

                    If .IsInternalCheckBox.IsChecked Then .IsStockCageRepatriationCheckBox.IsChecked = False

                    If Not .IsInternalCheckBox.IsChecked Then .StockCageAssetModelIDComboBox.SelectedValue = Nothing

                    If .IsInternalCheckBox.IsChecked Then .StockCageAssetModelIDComboBox.SelectedValue = Nothing

                    If Not .IsInternalCheckBox.IsChecked Then .StockCageAssetStatusIDComboBox.SelectedValue = Nothing

                    If .IsInternalCheckBox.IsChecked Then .StockCageAssetStatusIDComboBox.SelectedValue = Nothing

                    If Not .IsInternalCheckBox.IsChecked Then .StockCageFailureCategoryIDComboBox.SelectedValue = Nothing

                    If .IsInternalCheckBox.IsChecked Then .StockCageFailureCategoryIDComboBox.SelectedValue = Nothing

                    If Not .IsInternalCheckBox.IsChecked Then .StockCageModelGroupIDComboBox.SelectedValue = Nothing

                    If .IsInternalCheckBox.IsChecked Then .StockCageModelGroupIDComboBox.SelectedValue = Nothing

                    If Not .IsInternalCheckBox.IsChecked Then .StockCageServiceContractIDComboBox.SelectedValue = Nothing

                    If .IsInternalCheckBox.IsChecked Then .StockCageServiceContractIDComboBox.SelectedValue = Nothing

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.ControlLeave)
                    RefreshState()

                    _cfg.CustomMethodResult = _cfg.CustomMethods.SetRequiredIf(sender, e)

                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region " IsStockCageForeignAssetCheckBox_ToggleStateChanged "

        ''' <summary>
        ''' Reloads model groups because the foreign-asset tick is one of the ModelGroup.Get
        ''' filters. Ticking this box unticks internal and repatriation. Either way, asset status,
        ''' failure category and service contract are cleared. While the box stays ticked,
        ''' RefreshState disables asset status, failure category and service contract.
        ''' </summary>
        Public Sub IsStockCageForeignAssetCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    .StockCageModelGroupIDComboBox.SelectedValue = Nothing

                    If (.AssetTypeIDComboBox.SelectedValue.HasValue And .ClientID.HasValue) Then

                        .StockCageModelGroupIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadWriteDelete

                        ' The foreign-asset value passed is the tick box as it stands when this
                        ' handler runs.
                        SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM = APSV.DataLayer.ModelGroup.Get(
                                                                 Nothing,
                                                                 .StockCageServiceContractIDComboBox.SelectedValue,
                                                                 .AssetTypeIDComboBox.SelectedValue,
                                                                 .ClientID,
                                                             .IsStockCageForeignAssetCheckBox.IsChecked.Value,
                                                             .IsServiceContractReq.Value,
                                                             .IsStockCageRepatriationCheckBox.IsChecked.Value,
                                                             (Not .StockLocationID.HasValue)
                                                                  )

                        If Not SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM)

                        WFSV.IsSuppressEvents = True
                        .StockCageModelGroupIDComboBox.Initialize(SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM.Data, ModelGroup.Fields.MODELGROUPID, ModelGroup.Fields.MODELGROUPNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        .StockCageModelGroupIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NoAccess
                    End If

                    ' Unticking happens after the reload above, so the model group list was built
                    ' with the other tick boxes as they were before this toggle.
                    If .IsStockCageForeignAssetCheckBox.IsChecked Then .IsInternalCheckBox.IsChecked = False

                    If .IsStockCageForeignAssetCheckBox.IsChecked Then .IsStockCageRepatriationCheckBox.IsChecked = False

                    If Not .IsStockCageForeignAssetCheckBox.IsChecked Then .StockCageAssetStatusIDComboBox.SelectedValue = Nothing

                    If .IsStockCageForeignAssetCheckBox.IsChecked Then .StockCageAssetStatusIDComboBox.SelectedValue = Nothing

                    If Not .IsStockCageForeignAssetCheckBox.IsChecked Then .StockCageFailureCategoryIDComboBox.SelectedValue = Nothing

                    If .IsStockCageForeignAssetCheckBox.IsChecked Then .StockCageFailureCategoryIDComboBox.SelectedValue = Nothing

                    If Not .IsStockCageForeignAssetCheckBox.IsChecked Then .StockCageServiceContractIDComboBox.SelectedValue = Nothing

                    If .IsStockCageForeignAssetCheckBox.IsChecked Then .StockCageServiceContractIDComboBox.SelectedValue = Nothing

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.ControlLeave)
                    RefreshState()

                    _cfg.CustomMethodResult = _cfg.CustomMethods.SetRequiredIf(sender, e)

                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region " IsStockCageRepatriationCheckBox_ToggleStateChanged "

        ''' <summary>
        ''' Repatriation makes the owner required, shown by the asterisk and checked in
        ''' Main_IsValid, and it opens the asset status list. Unticking puts asset status at
        ''' NoAccess through the dependency layer. Model groups are reloaded because the tick is one
        ''' of their filters. When the box is ticked, the other two tick boxes are unticked.
        ''' </summary>
        Public Sub IsStockCageRepatriationCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields


                    If .IsStockCageRepatriationCheckBox.IsChecked Then
                        .StockCageOwnerClientIDComboBox_Label.Caption = "Owner: *"
                    Else
                        .StockCageOwnerClientIDComboBox_Label.Caption = "Owner: "
                    End If

                    .StockCageAssetStatusIDComboBox.SelectedValue = Nothing

                    If .IsStockCageRepatriationCheckBox.IsChecked Then

                        .StockCageAssetStatusIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadWriteDelete

                        ' Inside this branch the tick is True, so CBool always passes True as the
                        ' last switch. The first filter is Nothing and the other six switches are
                        ' False.
                        SCREENDATA.StockCageAssetStatusIDComboBox_CACHEITEM = APSV.DataLayer.AssetStatus.Get(
                                    Nothing,
                                    False,
                                    False,
                                    False,
                                    False,
                                    False,
                                    False,
                                    CBool(.IsStockCageRepatriationCheckBox.IsChecked)
                                    )

                        If Not SCREENDATA.StockCageAssetStatusIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.StockCageAssetStatusIDComboBox_CACHEITEM)

                        WFSV.IsSuppressEvents = True
                        .StockCageAssetStatusIDComboBox.Initialize(SCREENDATA.StockCageAssetStatusIDComboBox_CACHEITEM.Data, AssetStatus.Fields.ASSETSTATUSID, AssetStatus.Fields.ASSETSTATUSNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        .StockCageAssetStatusIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NoAccess
                    End If

                    .StockCageModelGroupIDComboBox.SelectedValue = Nothing

                    If (.AssetTypeIDComboBox.SelectedValue.HasValue And .ClientID.HasValue) Then

                        .StockCageModelGroupIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadWriteDelete

                        ' This reload runs before internal and foreign asset are unticked below,
                        ' so the foreign-asset value passed is the one from before this handler
                        ' changed it.
                        SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM = APSV.DataLayer.ModelGroup.Get(
                                                                 Nothing,
                                                                 .StockCageServiceContractIDComboBox.SelectedValue,
                                                                 .AssetTypeIDComboBox.SelectedValue,
                                                                 .ClientID,
                                                             .IsStockCageForeignAssetCheckBox.IsChecked.Value,
                                                             .IsServiceContractReq.Value,
                                                             .IsStockCageRepatriationCheckBox.IsChecked.Value,
                                                             (Not .StockLocationID.HasValue)
                                                                  )

                        If Not SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM)

                        WFSV.IsSuppressEvents = True
                        .StockCageModelGroupIDComboBox.Initialize(SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM.Data, ModelGroup.Fields.MODELGROUPID, ModelGroup.Fields.MODELGROUPNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        .StockCageModelGroupIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NoAccess
                    End If

                    If .IsStockCageRepatriationCheckBox.IsChecked Then .IsInternalCheckBox.IsChecked = False

                    If .IsStockCageRepatriationCheckBox.IsChecked Then .IsStockCageForeignAssetCheckBox.IsChecked = False

                    ' The pairs here clear asset model, failure category, owner, return reason and
                    ' service contract whichever way the box is ticked. The model group is cleared
                    ' only when the box is unticked; the ticked path relies on the clear done
                    ' before the reload above.
                    If Not .IsStockCageRepatriationCheckBox.IsChecked Then .StockCageAssetModelIDComboBox.SelectedValue = Nothing

                    If .IsStockCageRepatriationCheckBox.IsChecked Then .StockCageAssetModelIDComboBox.SelectedValue = Nothing

                    If Not .IsStockCageRepatriationCheckBox.IsChecked Then .StockCageFailureCategoryIDComboBox.SelectedValue = Nothing

                    If .IsStockCageRepatriationCheckBox.IsChecked Then .StockCageFailureCategoryIDComboBox.SelectedValue = Nothing

                    If Not .IsStockCageRepatriationCheckBox.IsChecked Then .StockCageModelGroupIDComboBox.SelectedValue = Nothing

                    If Not .IsStockCageRepatriationCheckBox.IsChecked Then .StockCageOwnerClientIDComboBox.SelectedValue = Nothing

                    If .IsStockCageRepatriationCheckBox.IsChecked Then .StockCageOwnerClientIDComboBox.SelectedValue = Nothing

                    If Not .IsStockCageRepatriationCheckBox.IsChecked Then .StockCageReturnReasonIDComboBox.SelectedValue = Nothing

                    If .IsStockCageRepatriationCheckBox.IsChecked Then .StockCageReturnReasonIDComboBox.SelectedValue = Nothing

                    If Not .IsStockCageRepatriationCheckBox.IsChecked Then .StockCageServiceContractIDComboBox.SelectedValue = Nothing

                    If .IsStockCageRepatriationCheckBox.IsChecked Then .StockCageServiceContractIDComboBox.SelectedValue = Nothing

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.ControlLeave)
                    RefreshState()

                    _cfg.CustomMethodResult = _cfg.CustomMethods.SetRequiredIf(sender, e)

                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region " LayerCountTextBox_TextChanged "

        ''' <summary>
        ''' Edits here only mark the form dirty and re-evaluate the save and cancel permissions.
        ''' Main_IsValid always requires a layer count, so an empty box keeps save read-only.
        ''' </summary>
        Public Sub LayerCountTextBox_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.ControlLeave)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region " LocationIDComboBox_SelectedValueChanged "

        ''' <summary>
        ''' Both lines clear the parent stock location name, so any change of location, including
        ''' clearing it, empties that box. Main_IsValid requires both values, so save stays
        ''' read-only until the name is entered again.
        ''' </summary>
        Public Sub LocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    If Not .LocationIDComboBox.SelectedValue.HasValue Then .ParentStockLocationNameTextBox.Value = Nothing

                    If .LocationIDComboBox.SelectedValue.HasValue Then .ParentStockLocationNameTextBox.Value = Nothing

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.ControlLeave)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region " StockCageFailureCategoryIDComboBox_SelectedValueChanged "

        ''' <summary>
        ''' Only marks the form dirty and re-evaluates the button permissions. No dependent list or
        ''' state rule reacts to the failure category itself.
        ''' </summary>
        Public Sub StockCageFailureCategoryIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.ControlLeave)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region " StockCageOwnerClientIDComboBox_SelectedValueChanged "

        ''' <summary>
        ''' Besides dirtiness and permissions, this runs the custom SetClientID hook, as the
        ''' consignment client handler does. No state refresh follows here.
        ''' </summary>
        Public Sub StockCageOwnerClientIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.ControlLeave)
                    _cfg.CustomMethodResult = _cfg.CustomMethods.SetClientID(sender, e)

                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region " StockCageReturnReasonIDComboBox_SelectedValueChanged "

        ''' <summary>
        ''' The return reason feeds nothing else here. A change only marks the form dirty and
        ''' re-evaluates the button permissions.
        ''' </summary>
        Public Sub StockCageReturnReasonIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.ControlLeave)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region " ParentStockLocationNameTextBox_TextChanged "

        ''' <summary>
        ''' Marks the form dirty and re-checks validity. Main_IsValid requires this name, so typing
        ''' one can enable save.
        ''' </summary>
        Public Sub ParentStockLocationNameTextBox_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.ControlLeave)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region " StockCageAssetModelIDComboBox_SelectedValueChanged "

        ''' <summary>
        ''' Picking an asset model clears the model group, and the model group handler does the
        ''' reverse, so at most one of the two keeps a selection. If a clear raises the other
        ''' handler, that handler's HasValue guard is False, so the exchange stops after one step.
        ''' </summary>
        Public Sub StockCageAssetModelIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    If .StockCageAssetModelIDComboBox.SelectedValue.HasValue Then .StockCageModelGroupIDComboBox.SelectedValue = Nothing

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.ControlLeave)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region " StockCageAssetStatusIDComboBox_SelectedValueChanged "

        ''' <summary>
        ''' The selected status supplies two flags read from its AssetStatus record,
        ''' IsAllCriticalFailWithWarranty and IsCheckedInServiceContractReq. Both are False when no
        ''' status is chosen. Their handlers are called directly rather than through a field event,
        ''' so their clears take effect before this handler refreshes permissions and state.
        ''' </summary>
        Public Sub StockCageAssetStatusIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    ' Together this pair clears the failure category on every status change.
                    If Not .StockCageAssetStatusIDComboBox.SelectedValue.HasValue Then .StockCageFailureCategoryIDComboBox.SelectedValue = Nothing

                    If .StockCageAssetStatusIDComboBox.SelectedValue.HasValue Then .StockCageFailureCategoryIDComboBox.SelectedValue = Nothing

                    ' Single-line If/Else: the status record is looked up only when a status is
                    ' selected.
                    If .StockCageAssetStatusIDComboBox.SelectedValue.HasValue Then .IsAllCriticalFailWithWarranty = CType(APSV.DataLayer.AssetStatus.Get(.StockCageAssetStatusIDComboBox.SelectedValue), DAL.Framework.CacheItem).GetSingleValue(Of Boolean)(AssetStatus.Fields.ISALLCRITICALFAILWITHWARRANTY) Else .IsAllCriticalFailWithWarranty = False

                    ' This call also runs RefreshState, before IsCheckedInServiceContractReq is
                    ' updated below. The second RefreshState later in this handler picks up that
                    ' flag as well.
                    IsAllCriticalFailWithWarranty_TextChanged(sender, e)

                    ' The same AssetStatus lookup is made a second time for this flag.
                    If .StockCageAssetStatusIDComboBox.SelectedValue.HasValue Then .IsCheckedInServiceContractReq = CType(APSV.DataLayer.AssetStatus.Get(.StockCageAssetStatusIDComboBox.SelectedValue), DAL.Framework.CacheItem).GetSingleValue(Of Boolean)(AssetStatus.Fields.ISCHECKEDINSERVICECONTRACTREQ) Else .IsCheckedInServiceContractReq = False

                    ' When the status requires a checked-in service contract, the called handler
                    ' clears the model group and the service contract. RefreshState then puts the
                    ' service contract combo at NoAccess.
                    IsCheckedInServiceContractReq_TextChanged(sender, e)

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.ControlLeave)
                    RefreshState()

                    _cfg.CustomMethodResult = _cfg.CustomMethods.SetRequiredIf(sender, e)

                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region " StockCageServiceContractIDComboBox_SelectedValueChanged "

        ''' <summary>
        ''' The contract is one of the ModelGroup.Get filters, so the model group list is rebuilt
        ''' with the same block as in ClientID_TextChanged. Choosing a contract unticks the
        ''' foreign-asset box; RefreshState, for its part, disables the contract combo while foreign
        ''' asset is ticked. This handler does not call RefreshState itself.
        ''' </summary>
        Public Sub StockCageServiceContractIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    .StockCageModelGroupIDComboBox.SelectedValue = Nothing

                    If (.AssetTypeIDComboBox.SelectedValue.HasValue And .ClientID.HasValue) Then

                        .StockCageModelGroupIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadWriteDelete

                        ' The contract just selected, or Nothing if it was cleared, is passed as
                        ' the second filter.
                        SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM = APSV.DataLayer.ModelGroup.Get(
                                                                 Nothing,
                                                                 .StockCageServiceContractIDComboBox.SelectedValue,
                                                                 .AssetTypeIDComboBox.SelectedValue,
                                                                 .ClientID,
                                                             .IsStockCageForeignAssetCheckBox.IsChecked.Value,
                                                             .IsServiceContractReq.Value,
                                                             .IsStockCageRepatriationCheckBox.IsChecked.Value,
                                                             (Not .StockLocationID.HasValue)
                                                                  )

                        If Not SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM)

                        WFSV.IsSuppressEvents = True
                        .StockCageModelGroupIDComboBox.Initialize(SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM.Data, ModelGroup.Fields.MODELGROUPID, ModelGroup.Fields.MODELGROUPNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        .StockCageModelGroupIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NoAccess
                    End If

                    ' Unticking comes after the reload, so the model group list above was built
                    ' with the foreign-asset tick as it was before.
                    If .StockCageServiceContractIDComboBox.SelectedValue.HasValue Then .IsStockCageForeignAssetCheckBox.IsChecked = False

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.ControlLeave)

                    _cfg.CustomMethodResult = _cfg.CustomMethods.SetRequiredIf(sender, e)

                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region " IsAllCriticalFailWithWarranty_TextChanged "

        ''' <summary>
        ''' Called directly by the asset status handler. When every critical failure falls under
        ''' warranty, the failure category is cleared. RefreshState then rebuilds the state from the
        ''' updated fields, including this flag.
        ''' </summary>
        Public Sub IsAllCriticalFailWithWarranty_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields


                    If .IsAllCriticalFailWithWarranty Then .StockCageFailureCategoryIDComboBox.SelectedValue = Nothing

                    RefreshState()

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region " IsCheckedInServiceContractReq_TextChanged "

        ''' <summary>
        ''' Called directly by the asset status handler. When the status needs a checked-in service
        ''' contract, both the model group and the service contract selections are cleared. The
        ''' state refresh is left to the caller.
        ''' </summary>
        Public Sub IsCheckedInServiceContractReq_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    If .IsCheckedInServiceContractReq Then .StockCageModelGroupIDComboBox.SelectedValue = Nothing

                    If .IsCheckedInServiceContractReq Then .StockCageServiceContractIDComboBox.SelectedValue = Nothing

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region " StockCageModelGroupIDComboBox_SelectedValueChanged "

        ''' <summary>
        ''' The counterpart of the asset model handler. Choosing a model group clears the asset
        ''' model, so only one of the two stays selected.
        ''' </summary>
        Public Sub StockCageModelGroupIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    If .StockCageModelGroupIDComboBox.SelectedValue.HasValue Then .StockCageAssetModelIDComboBox.SelectedValue = Nothing

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.ControlLeave)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region " Main_RefreshControlPermissions "

        ''' <summary>
        ''' Copy of the dirty flag as of the latest permission refresh. Unlike the local variable
        ''' below, it keeps its value between calls.
        ''' </summary>
        Dim tb As Boolean

        ''' <summary>
        ''' Sets the modal permission layer of the two main buttons. Save is ReadWriteDelete only
        ''' when the binder is dirty and Main_IsValid passes. For example, a dirty form with an
        ''' empty layer count gives ReadOnly, and a clean but valid form also gives ReadOnly. Cancel
        ''' always gets ReadWriteDelete. Its caption becomes &amp;Cancel while there are unsaved
        ''' changes and is reset otherwise.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            With _cfg.Fields

                Dim IsDirtyFormValue As Boolean = _cfg.DataBinder.IsDirty

                Dim IsValid As Boolean = True

                ' Validation runs on every call, even when the form is clean and the result cannot
                ' enable save.
                If Main_IsValid() = False Then IsValid = False

                ' Assigns only when the values differ, which leaves tb equal to the current dirty
                ' flag.
                If Not IsDirtyFormValue = tb Then tb = IsDirtyFormValue

                If IsDirtyFormValue AndAlso IsValid <> False Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWriteDelete
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                End If


                ' For a clean form, ResetCaption restores the button's own caption instead of
                ' setting text here.
                If Not IsDirtyFormValue Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If


                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWriteDelete


            End With

        End Sub

#End Region

#Region " Main_IsValid() "

        ''' <summary>
        ''' Returns False at the first missing value. Layer count, location and parent stock
        ''' location name are always required. Asset type, consignment client, failure category,
        ''' asset status and service contract are required only when their requirement flag is True,
        ''' and the owner only when repatriation is ticked. Example: with repatriation ticked, no
        ''' owner and everything else filled, the result is False and save stays ReadOnly. A flag
        ''' that is Nothing never causes a failure, because Nothing AndAlso anything is at most
        ''' Nothing, which If treats as False.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            With _cfg.Fields

                If .IsAssetTypeReq AndAlso .AssetTypeIDComboBox.SelectedValue Is Nothing Then Return False

                If .IsConsignmentClientReq AndAlso .ConsignmentClientIDComboBox.SelectedValue Is Nothing Then Return False

                ' Is Nothing is True for an empty value. For the nullable selections below, it is
                ' True when they hold no value.
                If .LayerCountTextBox.Value Is Nothing Then Return False

                If .LocationIDComboBox.SelectedValue Is Nothing Then Return False
                If .IsFailureCategoryReq AndAlso .StockCageFailureCategoryIDComboBox.SelectedValue Is Nothing Then Return False

                If .IsStockCageRepatriationCheckBox.IsChecked AndAlso .StockCageOwnerClientIDComboBox.SelectedValue Is Nothing Then Return False

                If .ParentStockLocationNameTextBox.Value Is Nothing Then Return False

                If .IsAssetStatusReq AndAlso .StockCageAssetStatusIDComboBox.SelectedValue Is Nothing Then Return False

                If .IsServiceContractReq AndAlso .StockCageServiceContractIDComboBox.SelectedValue Is Nothing Then Return False

                Return True

            End With

        End Function

#End Region

#Region " Current State "

        ''' <summary>
        ''' Builds a new State from the current fields on each call. The first two arguments say
        ''' whether StockLocationID is empty or set. The third is True when there is no consignment
        ''' client and repatriation matches False. Each remaining argument matches one flag or tick
        ''' box against a fixed Boolean through GeneralHelpers.ExactMatch. The arguments are
        ''' positional, so their order must follow the State constructor.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(
                    Not .StockLocationID.HasValue,
                    .StockLocationID.HasValue,
                    Not .ConsignmentClientIDComboBox.SelectedValue.HasValue AndAlso
                        GeneralHelpers.ExactMatch(.IsStockCageRepatriationCheckBox.IsChecked, False),
                GeneralHelpers.ExactMatch(.IsCheckedInServiceContractReq, True),
GeneralHelpers.ExactMatch(.IsGasRegulator, True),
GeneralHelpers.ExactMatch(.IsInternalCheckBox.IsChecked, True),
GeneralHelpers.ExactMatch(.IsAllCriticalFailWithWarranty, False),
GeneralHelpers.ExactMatch(.IsStockCageRepatriationCheckBox.IsChecked, False),
GeneralHelpers.ExactMatch(.IsStockCageForeignAssetCheckBox.IsChecked, True),
GeneralHelpers.ExactMatch(.IsStockCageRepatriationCheckBox.IsChecked, True)
)
            End With
        End Function

        ''' <summary>
        ''' Rebuilds the state permission layer in three phases: reset every managed control, set
        ''' StatePermissionType to NoAccess for each rule that matches, then apply. The reset must
        ''' come first so that a rule matched last time does not carry over. Several rules can
        ''' target one control, and any match leaves it at NoAccess because nothing raises a state
        ''' permission in between. Example: with internal ticked, asset type, asset model, asset
        ''' status, failure category, model group and service contract all end at NoAccess.
        ''' </summary>
        Public Sub RefreshState()

            Try
                With _cfg.Fields

                    ' The snapshot is taken before any rule runs, and every rule below reads this
                    ' one snapshot.
                    _currentState = GetState()

                    ' The save button is reset and applied with no state rule of its own, so its
                    ' permission comes from the other layers.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .AssetTypeIDComboBox.ControlPermissions.ResetState()
                    .LayerCountTextBox.ControlPermissions.ResetState()
                    .StockCageFailureCategoryIDComboBox.ControlPermissions.ResetState()
                    .StockCageOwnerClientIDComboBox.ControlPermissions.ResetState()
                    .StockCageReturnReasonIDComboBox.ControlPermissions.ResetState()
                    .StockCageAssetModelIDComboBox.ControlPermissions.ResetState()
                    .StockCageAssetStatusIDComboBox.ControlPermissions.ResetState()
                    .StockCageServiceContractIDComboBox.ControlPermissions.ResetState()
                    .StockCageModelGroupIDComboBox.ControlPermissions.ResetState()
                    ' The consignment client and the three tick boxes are inputs (their changes drive the rules below).
                    .ConsignmentClientIDComboBox.ControlPermissions.ResetState()
                    .IsInternalCheckBox.ControlPermissions.ResetState()
                    .IsStockCageForeignAssetCheckBox.ControlPermissions.ResetState()
                    .IsStockCageRepatriationCheckBox.ControlPermissions.ResetState()
                    ' Rules are grouped by target control. Their order does not matter, because
                    ' every rule can only set NoAccess.
                    If _currentState.IsInternal Then _
                      .AssetTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
                    If _currentState.IsGasRegulator Then _
                      .LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
                    ' This combined condition gates asset model, failure category, model group and
                    ' service contract together.
                    If _currentState.HasNoConsignmentClientIDAndNotIsStockCageReoatriation Then _
                      .StockCageAssetModelIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
                    If _currentState.IsInternal Then _
                      .StockCageAssetModelIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
                    If _currentState.IsStockCageRepatriation Then _
                      .StockCageAssetModelIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
                    If _currentState.IsInternal Then _
                      .StockCageAssetStatusIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
                    If _currentState.IsStockCageForeignAsset Then _
                      .StockCageAssetStatusIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
                    If _currentState.HasNoConsignmentClientIDAndNotIsStockCageReoatriation Then _
                      .StockCageFailureCategoryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
                    If _currentState.IsInternal Then _
                      .StockCageFailureCategoryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
                    ' The failure category has the most rules here; any one of five conditions
                    ' closes it.
                    If _currentState.IsNotAllCriticalFailWithWarranty Then _
                      .StockCageFailureCategoryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
                    If _currentState.IsStockCageForeignAsset Then _
                      .StockCageFailureCategoryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
                    If _currentState.IsStockCageRepatriation Then _
                      .StockCageFailureCategoryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
                    If _currentState.HasNoConsignmentClientIDAndNotIsStockCageReoatriation Then _
                      .StockCageModelGroupIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
                    If _currentState.IsInternal Then _
                      .StockCageModelGroupIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
                    ' Owner and return reason are open only while repatriation is ticked, which
                    ' matches the owner requirement in Main_IsValid.
                    If _currentState.IsNotStockCageRepatriation Then _
                      .StockCageOwnerClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
                    If _currentState.IsNotStockCageRepatriation Then _
                      .StockCageReturnReasonIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
                    If _currentState.HasNoConsignmentClientIDAndNotIsStockCageReoatriation Then _
                      .StockCageServiceContractIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
                    If _currentState.IsCheckedInServiceContractReq Then _
                      .StockCageServiceContractIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
                    If _currentState.IsInternal Then _
                      .StockCageServiceContractIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
                    If _currentState.IsStockCageForeignAsset Then _
                      .StockCageServiceContractIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
                    If _currentState.IsStockCageRepatriation Then _
                      .StockCageServiceContractIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
                    ' Apply runs only after all rules, so each control is applied once with its
                    ' final state value.
                    .AssetTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .LayerCountTextBox.ControlPermissions.ApplyPermissionType()
                    .StockCageFailureCategoryIDComboBox.ControlPermissions.ApplyPermissionType()
                    .StockCageOwnerClientIDComboBox.ControlPermissions.ApplyPermissionType()
                    .StockCageReturnReasonIDComboBox.ControlPermissions.ApplyPermissionType()
                    .StockCageAssetModelIDComboBox.ControlPermissions.ApplyPermissionType()
                    .StockCageAssetStatusIDComboBox.ControlPermissions.ApplyPermissionType()
                    .StockCageServiceContractIDComboBox.ControlPermissions.ApplyPermissionType()
                    .StockCageModelGroupIDComboBox.ControlPermissions.ApplyPermissionType()
                    .ConsignmentClientIDComboBox.ControlPermissions.ApplyPermissionType()
                    .IsInternalCheckBox.ControlPermissions.ApplyPermissionType()
                    .IsStockCageForeignAssetCheckBox.ControlPermissions.ApplyPermissionType()
                    .IsStockCageRepatriationCheckBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region " MainSaveButton_Click "

        ''' <summary>
        ''' Saves in stages: permission gate, binder pre-save, custom pre-save, binder save, then
        ''' the post-save action. If the custom pre-save reports failure, the save stops and its
        ''' message, if any, is shown. If it throws, the exception is only logged and the save goes
        ''' on. After a successful save, close-on-save sets DialogResult OK; otherwise the screen is
        ''' marked uninitialised and refreshed once, whether or not reset-on-save is set.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

            Dim SaveSuccess As Boolean = True

            ' The check is repeated here because both the keyboard shortcut and the button reach
            ' this method.
            If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.ReadWriteDelete Then Exit Sub

            ' If DataBinder.Main_PreSave returns False, the click ends before any custom code
            ' runs.
            If Not _cfg.DataBinder.Main_PreSave Then Exit Sub

            Try

                _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)

                If Not _cfg.CustomMethodResult.Success Then
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    Exit Sub
                End If

            Catch ex As Exception

                ' An exception from the custom pre-save is logged and swallowed, so the flow
                ' continues to Main_Save instead of taking the abort path the other handlers use.
                MainForm.LogCustomMethodException(ex)

            End Try

            Dim SaveResult As Boolean = _cfg.DataBinder.Main_Save

            ' Trace: close True and reset False gives DialogResult OK only. Close False and reset
            ' False refreshes here. Close False and reset True skips this refresh and refreshes in
            ' the block below. Close True and reset True sets OK and also refreshes below.
            If SaveResult And SaveSuccess Then
                If _cfg.IsCloseOnSave Then
                    CType(_cfg.DialogForm, Form).DialogResult = DialogResult.OK
                Else
                    If Not _cfg.IsResetOnSave Then
                        ' IsInitialised is cleared first, so Refresh runs with the configuration
                        ' marked as not yet initialised.
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If
            End If

            ' Both sides of And here are plain Booleans already computed, so evaluating both does
            ' no extra work.
            If SaveResult And SaveSuccess AndAlso _cfg.IsResetOnSave Then
                _cfg.IsInitialised = False
                _cfg.Refresh()
            End If

        End Sub

#End Region

#Region " CancelButton_Click "

        ''' <summary>
        ''' Closes the dialog with Cancel as its result. This method makes no dirty check and asks
        ''' for no confirmation.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)

            Dim formvalue As Fields = _cfg.Fields

            CType(_cfg.DialogForm, Form).DialogResult = DialogResult.Cancel
            CType(_cfg.DialogForm, Form).Close()

        End Sub

#End Region

    End Class

End Namespace
