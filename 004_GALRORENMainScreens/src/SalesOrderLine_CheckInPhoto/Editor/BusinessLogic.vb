' Drives an editing dialog that records a check-in photo and a stock cage and layer for an asset
' on a sales order line. Selecting an asset fills the hidden IDs and read-only text boxes from the
' asset record. Each editable field's TextChanged handler marks the data binder dirty and
' recalculates the save and cancel buttons. RefreshState rebuilds a State snapshot from those
' fields and enables, disables or hides controls from it. Saving runs the data binder's pre-save
' and save, then PostSave recalculates line and order totals from the IDs filled in when the asset
' was chosen.
#Region "Imports"

Imports RalnoRo.WinForms
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI
Imports GALROREN.Common.APSVResult
Imports GALROREN.Common
Imports RalnoRo.WinForms.Helpers

#End Region

Namespace SalesOrderLine_CheckInPhoto.Editor

    ''' <summary>
    ''' Holds no data of its own beyond the configuration and the last state. Every handler reads
    ''' and writes field values through _cfg.Fields, so all handlers share one set of screen values.
    ''' </summary>
    Public Class BusinessLogic

#Region "Private Variables"

        ' Configuration object for this screen
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Written only by RefreshState, so it stays unset until RefreshState has run once and
        ''' keeps the values from that call until the next one.
        ''' </summary>
        Private _currentState As State

#End Region

#Region "Properties"

        ''' <summary>
        ''' Exposes the snapshot taken by the most recent RefreshState, not a live reading of the
        ''' fields. Callers that need current values must call RefreshState first.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

#Region "Constructors"

        ' Sole constructor for this class
        Public Sub New(config As Configuration)

            ' Save the configuration object for this screen
            _cfg = config

        End Sub

#End Region

#Region "Events"

#Region "MainForm Actions"

        ''' <summary>
        ''' Maps function keys and Alt shortcuts onto focus moves and the save and cancel buttons.
        ''' Each branch ends with Exit Sub, so only the first matching key is handled. Keys that
        ''' match no branch fall through with no effect.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)

            ' Exceptions raised in any branch, including those from the save and cancel handlers
            ' it calls, end up in this method's catch blocks. A failure there aborts and closes
            ' the screen.
            Try

                ' Optimise field references
                With _cfg

#Region "Custom Key Codes"

                    ' Standard tab preso
                    If e.KeyCode = Keys.F7 Then
                        ' The second argument is False here and True for F8, which gives forward
                        ' and reverse tab order for keyboard-only entry.
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                        Exit Sub
                    End If

                    ' Reverse tab preso
                    If e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                        Exit Sub
                    End If

                    ' Preso HL default button
                    If e.KeyCode = Keys.F12 Then
                        ' Only gives the save button visual emphasis; it neither saves nor checks
                        ' permissions.
                        _cfg.Fields.MainSaveButton.Highlight()
                        Exit Sub
                    End If

                    ' Preso default button
                    If e.Alt And e.KeyCode = Keys.S Then
                        ' Alt+S does nothing unless the save button is currently enabled. The
                        ' button is enabled only when the data is dirty and Main_IsValid passes,
                        ' so the shortcut cannot save incomplete data.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            ' The button is selected before the click handler runs. This moves
                            ' focus off the field being edited, which gives that field's Validated
                            ' handler a chance to run before saving. The sender and arguments are
                            ' Nothing, because MainSaveButton_Click does not read them.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

                    ' Highlight CancelButton
                    If e.KeyCode = Keys.F11 Then
                        ' As with F12, this only highlights the button and takes no action.
                        _cfg.Fields.MainCancelButton.Highlight()
                        Exit Sub
                    End If

                    ' Alt + C CancelButton
                    If e.Alt And e.KeyCode = Keys.C Then
                        ' MainCancelButton is always given an enabled modal permission in
                        ' Main_RefreshControlPermissions, so normally only a state-level
                        ' restriction could block Alt+C.
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainCancelButton.Select()
                            ' Cancels through the same path as a mouse click: it sets the dialog
                            ' result to Cancel and closes the dialog.
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

#End Region

                End With

            Catch ex As ScreenDataException

                ' ScreenDataException carries parameter text and a user-facing message. Those are
                ' passed on so the abort can report the details, while other exceptions are passed
                ' alone.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                ' The flag is checked in Finally, so it is also tested when no exception occurred
                ' here. An abort flag already set elsewhere on _cfg would still escalate to a
                ' critical screen error.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

#End Region

#Region "Control Actions"

#Region "DataChange Events"

        ''' <summary>
        ''' Copies asset-level values into hidden fields and read-only text boxes whenever the
        ''' selected asset changes. Each value gets its own Asset.Get call with the same ID. When
        ''' AssetID has no value, every target is cleared: IDs become Nothing, IsGasRegulator
        ''' becomes False and text boxes become Nothing. It does not call RefreshState or
        ''' ApplyTrafficLight, so the State snapshot and the workflow colours only change once those
        ''' are called.
        ''' </summary>
        Public Sub AssetID_TextChanged(sender As Object, e As EventArgs)

            Try

                ' Optimise field references
                With _cfg.Fields

                    ' ConsignmentClientID
                    If .AssetID.HasValue Then
                        ' ConsignmentClientID, LocationID, SalesOrderID and SalesOrderLineID are
                        ' read as nullable integers. A missing column value can therefore arrive
                        ' as Nothing even when an asset is selected.
                        .ConsignmentClientID = Helpers.APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.Asset.Fields.CONSIGNMENTCLIENTID, True)
                    Else
                        .ConsignmentClientID = Nothing
                    End If

                    ' IsGasRegulator
                    If .AssetID.HasValue Then
                        ' Read as a non-nullable Boolean, unlike the IDs. GetState later tests
                        ' this value with ExactMatch against True for the gas-regulator rules.
                        .IsGasRegulator = Helpers.APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.Asset.Fields.ISGASREGULATOR, True)
                    Else
                        .IsGasRegulator = False
                    End If

                    ' LocationID
                    If .AssetID.HasValue Then
                        .LocationID = Helpers.APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.Asset.Fields.LOCATIONID, True)
                    Else
                        .LocationID = Nothing
                    End If

                    ' SalesOrderID
                    If .AssetID.HasValue Then
                        .SalesOrderID = Helpers.APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.Asset.Fields.SALESORDERID, True)
                    Else
                        .SalesOrderID = Nothing
                    End If

                    ' SalesOrderLineID
                    If .AssetID.HasValue Then
                        .SalesOrderLineID = Helpers.APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.Asset.Fields.SALESORDERLINEID, True)
                    Else
                        .SalesOrderLineID = Nothing
                    End If

                    ' AssetNonPhotoStatusID
                    If .AssetID.HasValue Then
                        ' The value comes from the asset's PROVISIONALSTATUSID column but is
                        ' stored as AssetNonPhotoStatusID, so the two names refer to the same
                        ' value on this screen.
                        .AssetNonPhotoStatusID = Helpers.APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.Asset.Fields.PROVISIONALSTATUSID, True)
                    Else
                        .AssetNonPhotoStatusID = Nothing
                    End If
                    ' Called right after the ID is assigned so the status name and traffic-light
                    ' ID follow the new value. Moving this call above the assignment would derive
                    ' them from the previous asset's status.
                    AssetNonPhotoStatusID_TextChanged(sender, e)

                    ' AssetStatusID
                    If .AssetID.HasValue Then
                        ' AssetStatusID feeds GetState's CheckedInPhotoReq test. It must therefore
                        ' be set before RefreshState runs for the new asset to get the right
                        ' enable and disable rules.
                        .AssetStatusID = Helpers.APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.Asset.Fields.ASSETSTATUSID, True)
                    Else
                        .AssetStatusID = Nothing
                    End If
                    ' Derives the status name, its traffic light and the visible status text from
                    ' the ID just set, for the same reason as the earlier non-photo status call.
                    AssetStatusID_TextChanged(sender, e)

                    ' WorkflowTypeTrafficLightID
                    If .AssetID.HasValue Then
                        ' Stored only. ApplyTrafficLight reads this ID to colour
                        ' WorkflowTypeNameTextBox, so the colour changes only when that routine is
                        ' next called.
                        .WorkflowTypeTrafficLightID = Helpers.APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.Asset.Fields.WORKFLOWTYPETRAFFICLIGHTID, True)
                    Else
                        .WorkflowTypeTrafficLightID = Nothing
                    End If

                    ' CriticalFailureCategoryNameTextBox
                    If .AssetID.HasValue Then
                        .CriticalFailureCategoryNameTextBox.Value = Helpers.APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Asset.Fields.CRITICALFAILURECATEGORYNAME, True)
                    Else
                        .CriticalFailureCategoryNameTextBox.Value = Nothing
                    End If

                    ' AssetModelNameTextBox
                    If .AssetID.HasValue Then
                        .AssetModelNameTextBox.Value = Helpers.APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Asset.Fields.ASSETMODELNAME, True)
                    Else
                        .AssetModelNameTextBox.Value = Nothing
                    End If

                    ' AssetTypeNameTextBox
                    If .AssetID.HasValue Then
                        .AssetTypeNameTextBox.Value = Helpers.APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Asset.Fields.ASSETTYPENAME, True)
                    Else
                        .AssetTypeNameTextBox.Value = Nothing
                    End If

                    ' ConsignmentClientNameTextBox
                    If .AssetID.HasValue Then
                        .ConsignmentClientNameTextBox.Value = Helpers.APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Asset.Fields.CONSIGNMENTCLIENTNAME, True)
                    Else
                        .ConsignmentClientNameTextBox.Value = Nothing
                    End If

                    ' ModelGroupNameTextBox
                    If .AssetID.HasValue Then
                        .ModelGroupNameTextBox.Value = Helpers.APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Asset.Fields.MODELGROUPNAME, True)
                    Else
                        .ModelGroupNameTextBox.Value = Nothing
                    End If

                    ' OwnerClientNameTextBox
                    If .AssetID.HasValue Then
                        .OwnerClientNameTextBox.Value = Helpers.APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Asset.Fields.OWNERCLIENTNAME, True)
                    Else
                        .OwnerClientNameTextBox.Value = Nothing
                    End If

                    ' ServiceContractFullRefTextBox
                    If .AssetID.HasValue Then
                        .ServiceContractFullRefTextBox.Value = Helpers.APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Asset.Fields.SERVICECONTRACTFULLNAME, True)
                    Else
                        .ServiceContractFullRefTextBox.Value = Nothing
                    End If

                    ' WorkflowTypeNameTextBox
                    If .AssetID.HasValue Then
                        .WorkflowTypeNameTextBox.Value = Helpers.APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Asset.Fields.WORKFLOWTYPENAME, True)
                    Else
                        .WorkflowTypeNameTextBox.Value = Nothing
                    End If

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' A change to the serial number counts as an edit. The save button is re-evaluated at
        ''' once: it appears only if the three required text boxes now all hold values.
        ''' </summary>
        Public Sub AssetSerialNoTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                ' Optimise field references
                With _cfg.Fields

                    ' Refresh control permissions
                    _cfg.DataBinder.IsDirty = True
                    ' The dirty flag is set first so that Main_RefreshControlPermissions reads
                    ' True and switches the cancel caption to its dirty form.
                    Main_RefreshControlPermissions(UserInteractionType.DataChange)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Changing the cage resets the layer, marks the data dirty and re-runs both permission
        ''' passes. RefreshState is needed here because the gas-regulator rule for the layer field
        ''' depends on whether a cage value is present.
        ''' </summary>
        Public Sub StockCageStockLocationNameTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                ' Optimise field references
                With _cfg.Fields

                    ' Set StockLayerStockLocationNameTextBox.Value to Nothing when StockCageStockLocationNameTextBox.Value is Nothing
                    If .StockCageStockLocationNameTextBox.Value Is Nothing Then
                        ' Taken together, this check and the next one clear the layer name on
                        ' every cage change, whether the new cage value is Nothing or not.
                        .StockLayerStockLocationNameTextBox.Value = Nothing
                    End If

                    ' Set StockLayerStockLocationNameTextBox.Value to Nothing when StockCageStockLocationNameTextBox.Value is Not Nothing
                    If Not .StockCageStockLocationNameTextBox.Value Is Nothing Then
                        .StockLayerStockLocationNameTextBox.Value = Nothing
                    End If

                    ' Refresh control permissions
                    _cfg.DataBinder.IsDirty = True
                    ' Clearing the layer makes Main_IsValid fail, so right after a cage change the
                    ' save button is hidden until a layer is entered again.
                    Main_RefreshControlPermissions(UserInteractionType.DataChange)

                    ' Set SalesOrderLineState
                    RefreshState()

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Marks the data dirty and re-checks save eligibility. The layer is one of the three
        ''' values Main_IsValid requires.
        ''' </summary>
        Public Sub StockLayerStockLocationNameTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                ' Optimise field references
                With _cfg.Fields

                    ' Refresh control permissions
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.DataChange)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Layer count is not one of the values Main_IsValid requires, so editing it alone can
        ''' reveal the save button only if the other required fields are already set.
        ''' </summary>
        Public Sub LayerCountTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                ' Optimise field references
                With _cfg.Fields

                    ' Refresh control permissions
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.DataChange)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Like the layer count handler, this only marks the data dirty and refreshes the save and
        ''' cancel buttons. It does not re-run RefreshState.
        ''' </summary>
        Public Sub SuggestedParentStockLocationFullNameTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                ' Optimise field references
                With _cfg.Fields

                    ' Refresh control permissions
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.DataChange)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Derives the non-photo status name and traffic-light ID from AssetNonPhotoStatusID with
        ''' two separate AssetStatus.Get calls. Both are cleared when the ID has no value.
        ''' </summary>
        Public Sub AssetNonPhotoStatusID_TextChanged(sender As Object, e As EventArgs)

            Try

                ' Optimise field references
                With _cfg.Fields

                    ' AssetNonPhotoStatusName
                    If .AssetNonPhotoStatusID.HasValue Then
                        ' The seven False flags are passed the same way in every AssetStatus.Get
                        ' call in this class, so all status lookups here use one query shape.
                        .AssetNonPhotoStatusName = Helpers.APSV.DataLayer.AssetStatus.Get(.AssetNonPhotoStatusID, False, False, False, False, False, False, False).GetSingleValue(Of String)(AssetStatus.Fields.ASSETSTATUSNAME, True)
                    Else
                        .AssetNonPhotoStatusName = Nothing
                    End If

                    ' AssetNonPhotoStatusTrafficLightID
                    If .AssetNonPhotoStatusID.HasValue Then
                        ' Read as a nullable integer, so a status with no traffic light leaves
                        ' this field as Nothing even when the status ID is set.
                        .AssetNonPhotoStatusTrafficLightID = Helpers.APSV.DataLayer.AssetStatus.Get(.AssetNonPhotoStatusID, False, False, False, False, False, False, False).GetSingleValue(Of Integer?)(AssetStatus.Fields.TRAFFICLIGHTID, True)
                    Else
                        .AssetNonPhotoStatusTrafficLightID = Nothing
                    End If

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Fills the status traffic light, the previous-status name and the visible status text
        ''' from AssetStatusID. All three are cleared together when the ID has no value.
        ''' </summary>
        Public Sub AssetStatusID_TextChanged(sender As Object, e As EventArgs)

            Try

                ' Optimise field references
                With _cfg.Fields

                    ' AssetStatusTrafficLightID
                    If .AssetStatusID.HasValue Then
                        ' This status traffic-light ID is stored only. ApplyTrafficLight colours
                        ' the workflow box alone and does not read it.
                        .AssetStatusTrafficLightID = Helpers.APSV.DataLayer.AssetStatus.Get(.AssetStatusID, False, False, False, False, False, False, False).GetSingleValue(Of Integer?)(AssetStatus.Fields.TRAFFICLIGHTID, True)
                    Else
                        .AssetStatusTrafficLightID = Nothing
                    End If

                    ' PrevAssetStatusName
                    If .AssetStatusID.HasValue Then
                        ' PrevAssetStatusName and the status text box both get ASSETSTATUSNAME.
                        ' They hold the same text straight after an asset change, even though each
                        ' makes its own lookup.
                        .PrevAssetStatusName = Helpers.APSV.DataLayer.AssetStatus.Get(.AssetStatusID, False, False, False, False, False, False, False).GetSingleValue(Of String)(AssetStatus.Fields.ASSETSTATUSNAME, True)
                    Else
                        .PrevAssetStatusName = Nothing
                    End If

                    ' AssetStatusNameTextBox
                    If .AssetStatusID.HasValue Then
                        ' This is the only status value shown on screen; the other two are kept in
                        ' hidden fields.
                        .AssetStatusNameTextBox.Value = Helpers.APSV.DataLayer.AssetStatus.Get(.AssetStatusID, False, False, False, False, False, False, False).GetSingleValue(Of String)(AssetStatus.Fields.ASSETSTATUSNAME, True)
                    Else
                        .AssetStatusNameTextBox.Value = Nothing
                    End If

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

#End Region

#Region "Validation Events"

        ''' <summary>
        ''' Runs the serial-number custom method only when HasTextChanged reports an edit since the
        ''' last reset. Leaving the field without changing it does nothing.
        ''' </summary>
        Public Sub AssetSerialNoTextBox_Validated(sender As Object, e As EventArgs)

            Try

                ' Optimise field references
                With _cfg.Fields

                    ' Only validate if the setting of the field marked it as changed
                    If .AssetSerialNoTextBox.HasTextChanged Then

                        ' AssetSerialNoTextBox_Validated CustomMethod
                        _cfg.CustomMethodResult = _cfg.CustomMethods.AssetSerialNoTextBox_Validated(sender, e)

                        ' Check for errors
                        If _cfg.CustomMethodResult.IsScreenDataException Then
                            ' The exception is thrown inside the same Try, so this method's own
                            ' ScreenDataException catch handles it and aborts the screen.
                            ' ResetPrevText is skipped on that path.
                            Throw New ScreenDataException(_cfg.CustomMethodResult)
                        ElseIf _cfg.CustomMethodResult.HasMessage Then
                            ' A non-fatal message is shown, but processing goes on and the text is
                            ' still marked as handled below.
                            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                        ' Resets the change baseline. The next Validated event runs the custom
                        ' method again only if the user edits the field again.
                        .AssetSerialNoTextBox.ResetPrevText()

                    End If

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Same pattern as the serial-number validation, applied to the cage field after its
        ''' TextChanged handler has already cleared the layer.
        ''' </summary>
        Public Sub StockCageStockLocationNameTextBox_Validated(sender As Object, e As EventArgs)

            Try

                ' Optimise field references
                With _cfg.Fields

                    ' Only validate if the setting of the field marked it as changed
                    If .StockCageStockLocationNameTextBox.HasTextChanged Then

                        ' StockCageStockLocationNameTextBox_Validated CustomMethod
                        _cfg.CustomMethodResult = _cfg.CustomMethods.StockCageStockLocationNameTextBox_Validated(sender, e)

                        ' Check for errors
                        If _cfg.CustomMethodResult.IsScreenDataException Then
                            ' An error result here aborts and closes the whole screen through the
                            ' catch below, rather than just rejecting the value.
                            Throw New ScreenDataException(_cfg.CustomMethodResult)
                        ElseIf _cfg.CustomMethodResult.HasMessage Then
                            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                        ' Without this reset, every later focus change would re-run the cage
                        ' custom method on a value already validated.
                        .StockCageStockLocationNameTextBox.ResetPrevText()

                    End If

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

#End Region

#End Region

#Region "CustomMethod Events"

        ''' <summary>
        ''' Unlike the data-change handlers, a failure in this custom method is only logged and
        ''' never sets the abort flag, so the screen stays open.
        ''' </summary>
        Public Sub Main_AddPhotoButton_Click(sender As Object, e As EventArgs)

            ' Optimise field references
            With _cfg.Fields

                Try

                    ' Main_AddPhotoButton_Click CustomMethod
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Main_AddPhotoButton_Click(sender, e)
                    ' A result may carry a message that is neither an error nor an exception. That
                    ' message is shown to the user, and nothing is thrown for it.
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

                Catch ex As Exception

                    ' The log call records the source location and handler name so the failing
                    ' custom method can be traced, and the exception is not re-thrown.
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_CheckInPhoto\SalesOrderLine_CheckInPhoto.Editor\BusinessLogic.vb", "Main_AddPhotoButton_Click")

                End Try

            End With

        End Sub

        ''' <summary>
        ''' Follows the same log-and-continue pattern as the add-photo handler.
        ''' </summary>
        Public Sub Main_ClearPhotoButton_Click(sender As Object, e As EventArgs)

            ' Optimise field references
            With _cfg.Fields

                Try

                    ' Main_ClearPhotoButton_Click CustomMethod
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Main_ClearPhotoButton_Click(sender, e)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

                Catch ex As Exception

                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_CheckInPhoto\SalesOrderLine_CheckInPhoto.Editor\BusinessLogic.vb", "Main_ClearPhotoButton_Click")

                End Try

            End With

        End Sub

        ''' <summary>
        ''' Has no Try block, so exceptions propagate to the caller. RefreshState hides this button
        ''' when FileRefID has no value, which normally keeps a missing ID from reaching ViewItem.
        ''' </summary>
        Public Sub Main_ViewPhotoButton_Click(sender As Object, e As EventArgs)

            ' Main_ViewPhotoButton_Click MainFormHelper
            MainFormHelpers.ViewItem(_cfg.Fields.FileRefID)

        End Sub

        ''' <summary>
        ''' Same log-and-continue pattern. RefreshState hides this button once a suggested stock
        ''' cage exists.
        ''' </summary>
        Public Sub Main_AddStockCageButton_Click(sender As Object, e As EventArgs)

            ' Optimise field references
            With _cfg.Fields

                Try

                    ' Main_AddStockCageButton_Click CustomMethod
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Main_AddStockCageButton_Click(sender, e)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

                Catch ex As Exception

                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_CheckInPhoto\SalesOrderLine_CheckInPhoto.Editor\BusinessLogic.vb", "Main_AddStockCageButton_Click")

                End Try

            End With

        End Sub

#End Region

#End Region


#Region "Helper Methods"

        ''' <summary>
        ''' Sets the save and cancel buttons through their modal permission layer, which is separate
        ''' from the state layer that RefreshState sets. The save button is enabled only when the
        ''' binder is dirty and Main_IsValid passes; otherwise it is hidden rather than disabled.
        ''' For example, dirty data with the layer empty leaves the save button hidden.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            ' A Static local keeps its value between calls on the same instance. Here it is
            ' assigned from isDirty but not read for any other purpose.
            Static wasDirty As Boolean

            ' Optimise field references
            With _cfg.Fields

                ' The dirty flag is read once into a local, so both the save and cancel decisions
                ' below see the same value.
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim rowIsValid As Boolean = True
                If Not Main_IsValid() Then rowIsValid = False

                If isDirty <> wasDirty Then wasDirty = isDirty
                ' Both conditions are needed. A valid but unchanged row and a changed but
                ' incomplete row both hide the save button.
                If isDirty = True AndAlso rowIsValid Then

                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

                Else

                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden

                End If

                ' While nothing is dirty, the cancel button returns to its default caption. Once
                ' there are edits, its caption becomes "&Cancel".
                If Not isDirty Then

                    .MainCancelButton.ResetCaption()

                Else

                    ' The ampersand makes C the button's mnemonic key in Windows Forms, matching
                    ' the Alt+C branch in KeyDown.
                    .MainCancelButton.Caption = "&Cancel"

                End If

                ' Cancel is given an enabled modal permission on every call, whatever the dirty or
                ' valid result.
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

            End With

        End Sub

        ''' <summary>
        ''' Requires the serial number, cage and layer text boxes all to hold a value. It returns
        ''' False at the first one that is Nothing, and LayerCount and the suggested parent are
        ''' never checked.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            ' Optimise field references
            With _cfg.Fields

                ' AssetSerialNoTextBox Value Check
                If .AssetSerialNoTextBox.Value Is Nothing Then
                    Return False
                End If

                ' StockCageStockLocationNameTextBox Value Check
                If .StockCageStockLocationNameTextBox.Value Is Nothing Then
                    Return False
                End If

                ' StockLayerStockLocationNameTextBox Value Check
                If .StockLayerStockLocationNameTextBox.Value Is Nothing Then
                    Return False
                End If

            End With

            ' Reached only when all three checks pass. For example, serial set, cage set and layer
            ' Nothing returns False at the layer check.
            Return True

        End Function

        ''' <summary>
        ''' Builds a fresh State from the current field values with eight positional arguments, so
        ''' their order must match State's constructor. The first and fifth arguments are the same
        ''' expression, and the third is its negation. The last one is True only for a gas regulator
        ''' whose cage is flagged as not internal and whose cage text box holds a value.
        ''' </summary>
        Protected Function GetState() As State

            ' Optimise field references
            With _cfg.Fields
                ' With an asset that has no sales order line, every argument built from
                ' SalesOrderLineID.HasValue is negated or not accordingly. The gas-regulator
                ' arguments rely only on IsGasRegulator and the cage fields.
                Return New State(
                Not .SalesOrderLineID.HasValue,
                Not GeneralHelpers.ExactMatch(.AssetStatusID, CInt(DAL.Constants.Enums.AssetStatus.CheckedInPhotoReq)),
                .SalesOrderLineID.HasValue,
                Not .FileRefID.HasValue,
                Not .SalesOrderLineID.HasValue,
                .SuggestedStockCageStockLocationID.HasValue,
                GeneralHelpers.ExactMatch(.IsGasRegulator, True),
                (GeneralHelpers.ExactMatch(.IsGasRegulator, True) AndAlso
                 GeneralHelpers.ExactMatch(.StockCageStockLocationName_IsInternal, False) AndAlso
                 Not .StockCageStockLocationNameTextBox.Value Is Nothing))
            End With

        End Function

#End Region

#Region "State Sub"

        ' Runs the state sub that tests all walk-on conditions
        Public Sub RefreshState()

            ' Rebuilds permissions in three phases: take a new State, reset every state-controlled
            ' permission, set restrictions, then apply all of them. A rule only ever sets Disabled
            ' or Hidden and nothing sets Enabled back, so several matching rules combine as a
            ' logical OR and their order does not matter.
            Try

                ' Optimise field references
                With _cfg.Fields

                    ' Determine and store the state of the screen
                    _currentState = GetState()

                    ' Reset all control permissions
                    .MainSaveButton.ControlPermissions.ResetState()
                    ' The reset clears restrictions left by the previous state. Without it, a
                    ' control disabled once would stay disabled after the condition stopped
                    ' holding.
                    .StockCageStockLocationNameTextBox.ControlPermissions.ResetState()
                    .StockLayerStockLocationNameTextBox.ControlPermissions.ResetState()
                    .LayerCountTextBox.ControlPermissions.ResetState()
                    .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.ResetState()
                    .Main_AddPhotoButton.ControlPermissions.ResetState()
                    .Main_ClearPhotoButton.ControlPermissions.ResetState()
                    .Main_ViewPhotoButton.ControlPermissions.ResetState()
                    .Main_AddStockCageButton.ControlPermissions.ResetState()

                    ' StockCageStockLocationNameTextBox must be Disabled when AssetStatusID is GetState.NoCheckedInPhotoReq
                    If _currentState.AssetStatusID_NotCheckedInPhotoReq Then
                        ' For example, an asset with no sales order line matches
                        ' HasNoSalesOrderLineID, which disables the cage, layer, layer count and
                        ' suggested-parent fields. The same condition hides the add, clear and
                        ' view photo buttons and the add-cage button.
                        .StockCageStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' StockCageStockLocationNameTextBox must be Disabled when HasSalesOrderLineID is GetState.HasNoSalesorderLineID
                    If _currentState.HasNoSalesOrderLineID Then
                        .StockCageStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' StockLayerStockLocationNameTextBox must be Disabled when AssetStatusID is GetState.NoCheckedInPhotoReq
                    If _currentState.AssetStatusID_NotCheckedInPhotoReq Then
                        .StockLayerStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' StockLayerStockLocationNameTextBox must be Disabled when HasSalesOrderLineID is GetState.HasNoSalesorderLineID
                    If _currentState.HasNoSalesOrderLineID Then
                        .StockLayerStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' StockLayerStockLocationNameTextBox must be Disabled when IsGasRegulatorAndNotStockCageStockLocationName_IsInternal is GetState.IsGasRegulatorAndNotStockCageStockLocationName_IsInternal
                    If _currentState.IsGasRegulatorAndNotStockCageStockLocationName_IsInternal Then
                        ' For a gas regulator whose chosen cage is not internal, the layer field
                        ' is disabled. The layer is still one of the values Main_IsValid requires,
                        ' and it was cleared when the cage changed.
                        .StockLayerStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' LayerCountTextBox must be Disabled when HasFileRefID is GetState.HasNoFileRefID
                    If _currentState.HasNoFileRefID Then
                        .LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' LayerCountTextBox must be Disabled when HasSalesOrderLineID is GetState.HasNoSalesorderLineID
                    If _currentState.HasNoSalesOrderLineID Then
                        .LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' LayerCountTextBox must be Disabled when HasSuggestedStockCageStockLocationID is GetState.HasSuggestedStockCageStockLocationID
                    If _currentState.HasSuggestedStockCageStockLocationID Then
                        ' Once a suggested cage exists, the layer count and suggested-parent
                        ' fields are locked and the add-cage button is hidden, as the later rules
                        ' show.
                        .LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' LayerCountTextBox must be Disabled when IsGasRegulator is GetState.IsGasRegulator
                    If _currentState.IsGasRegulator Then
                        .LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' SuggestedParentStockLocationFullNameTextBox must be Disabled when HasFileRefID is GetState.HasNoFileRefID
                    If _currentState.HasNoFileRefID Then
                        .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' SuggestedParentStockLocationFullNameTextBox must be Disabled when HasSalesOrderLineID is GetState.HasNoSalesorderLineID
                    If _currentState.HasNoSalesOrderLineID Then
                        .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' SuggestedParentStockLocationFullNameTextBox must be Disabled when SuggestedStockCageStockLocationID is GetState.HasSuggestedStockCageStockLocationID
                    If _currentState.HasSuggestedStockCageStockLocationID Then
                        .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' Main_AddPhotoButton must be Hidden when AssetStatusID is GetState.NoCheckedInPhotoReq
                    If _currentState.AssetStatusID_NotCheckedInPhotoReq Then
                        ' The photo buttons are hidden rather than disabled, so they disappear
                        ' from the screen when the asset status is not CheckedInPhotoReq.
                        .Main_AddPhotoButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    End If

                    ' Main_AddPhotoButton must be Hidden when HasSalesOrderLineID is GetState.HasNoSalesorderLineID
                    If _currentState.HasNoSalesOrderLineID Then
                        .Main_AddPhotoButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    End If

                    ' Main_ClearPhotoButton must be Hidden when AssetStatusID is GetState.NoCheckedInPhotoReq
                    If _currentState.AssetStatusID_NotCheckedInPhotoReq Then
                        .Main_ClearPhotoButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    End If

                    ' Main_ClearPhotoButton must be Hidden when HasSalesOrderLineID is GetState.HasNoSalesorderLineID
                    If _currentState.HasNoSalesOrderLineID Then
                        .Main_ClearPhotoButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    End If

                    ' Main_ViewPhotoButton must be Hidden when AssetStatusID is GetState.NoCheckedInPhotoReq
                    If _currentState.AssetStatusID_NotCheckedInPhotoReq Then
                        .Main_ViewPhotoButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    End If

                    ' Main_ViewPhotoButton must be Hidden when HasFileRefID is GetState.HasNoFileRefID
                    If _currentState.HasNoFileRefID Then
                        .Main_ViewPhotoButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    End If

                    ' Main_ViewPhotoButton must be Hidden when HasSalesOrderLineID is GetState.HasNoSalesorderLineID
                    If _currentState.HasNoSalesOrderLineID Then
                        .Main_ViewPhotoButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    End If

                    ' Main_AddStockCageButton must be Hidden when HasFileRefID is GetState.HasNoFileRefID
                    If _currentState.HasNoFileRefID Then
                        .Main_AddStockCageButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    End If

                    ' Main_AddStockCageButton must be Hidden when HasSalesOrderLineID is GetState.HasNoSalesorderLineID
                    If _currentState.HasNoSalesOrderLineID Then
                        .Main_AddStockCageButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    End If

                    ' Main_AddStockCageButton must be Hidden when HasSuggestedStockCageStockLocationID is GetState.HasSuggestedStockCageStockLocationID
                    If _currentState.HasSuggestedStockCageStockLocationID Then
                        .Main_AddStockCageButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    End If

                    ' Apply all control permissions
                    .StockCageStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                    ' Apply pushes the combined permission onto each control. A rule set earlier
                    ' has no visible effect until this call.
                    .StockLayerStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                    .LayerCountTextBox.ControlPermissions.ApplyPermissionType()
                    .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.ApplyPermissionType()
                    .Main_AddPhotoButton.ControlPermissions.ApplyPermissionType()
                    .Main_ClearPhotoButton.ControlPermissions.ApplyPermissionType()
                    .Main_ViewPhotoButton.ControlPermissions.ApplyPermissionType()
                    .Main_AddStockCageButton.ControlPermissions.ApplyPermissionType()
                    ' The save button takes part in the reset and apply steps even though no state
                    ' rule here restricts it. Its visible permission comes from the modal layer
                    ' set in Main_RefreshControlPermissions.
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As ScreenDataException

                ' Any failure while computing the state or applying permissions aborts the screen,
                ' the same way a failure in the data-change handlers does.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

#End Region

#Region "Button Methods"

        ''' <summary>
        ''' Saves only when the button is currently enabled and Main_PreSave returns True. It has no
        ''' Try block, so exceptions reach the caller; when called from KeyDown they end in
        ''' KeyDown's abort handling.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

            ' Always True in this method, so every test that combines it with saveStatus depends
            ' only on saveStatus.
            Dim validationPassed As Boolean = True
            Dim successfulUpdate As Boolean = False

            ' Save only when the save button is enabled and the pre-save check passes
            If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                If _cfg.DataBinder.Main_PreSave Then

                    ' The save result decides everything after this point. A False result skips
                    ' the close, the refresh, PostSave and the reset.
                    Dim saveStatus As Boolean = _cfg.DataBinder.Main_Save()
                    If saveStatus Then successfulUpdate = True
                    If saveStatus And validationPassed Then
                        ' Close-on-save takes priority over the no-reset refresh. Setting the
                        ' dialog result on a modal Windows Forms dialog closes it.
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = DialogResult.OK
                        ElseIf Not _cfg.IsResetOnSave Then
                            ' Clearing IsInitialised before Refresh makes the screen reload. This
                            ' branch runs only when the screen neither closes nor resets on save,
                            ' and it runs before PostSave.
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If

                    ' Totals are recalculated after a successful save whatever the close and reset
                    ' settings. The Boolean that PostSave returns is not used here.
                    If successfulUpdate Then
                        _cfg.BusinessLogic.PostSave()
                    End If
                    ' The reset-on-save refresh runs after PostSave. The totals procedures have
                    ' finished by the time the screen reloads in this mode.
                    If saveStatus And validationPassed AndAlso _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If

                End If
            End If

        End Sub

        ''' <summary>
        ''' Setting DialogResult before Close means the caller sees Cancel however the dialog
        ''' closes. Unsaved edits are discarded without a prompt.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)

            ' Optimise field references
            With _cfg.Fields

                ' Set Screen.DialogResult
                _cfg.DialogForm.DialogResult = DialogResult.Cancel

                ' Cancel
                _cfg.DialogForm.Close()

            End With

        End Sub

#End Region

#Region "Sub Routines"

#Region "Apply Traffic Light"

        ' Apply TrafficLight Routine
        Friend Sub ApplyTrafficLight()

            ' Optimise field references
            With _cfg.Fields

                ' Reset WorkflowTypeNameTextBox.ForeColor
                .WorkflowTypeNameTextBox.ForeColor = Nothing

                ' Reset WorkflowTypeNameTextBox.ReadOnlyBackColor
                .WorkflowTypeNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)

                ' Set WorkflowTypeNameTextBox.ForeColor
                If .WorkflowTypeTrafficLightID.HasValue Then
                    ' Both colours are first reset to defaults: no fore colour and the background
                    ' for traffic-light code 12. They are then replaced only when
                    ' WorkflowTypeTrafficLightID has a value, so an asset with no workflow traffic
                    ' light keeps the defaults.
                    .WorkflowTypeNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.WorkflowTypeTrafficLightID.Value)
                End If

                ' Set WorkflowTypeNameTextBox.ReadOnlyBackColor
                If .WorkflowTypeTrafficLightID.HasValue Then
                    ' The foreground and background both come from the same traffic-light ID, so
                    ' the text and its read-only background always change together.
                    .WorkflowTypeNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.WorkflowTypeTrafficLightID.Value)
                End If

                ' Apply permission type
                .WorkflowTypeNameTextBox.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

#End Region

#End Region

#Region "PostSave Method"

        ''' <summary>
        ''' Runs two totals procedures in order, first for the sales order line and then for its
        ''' order. The second runs even if the first fails. Returns False if either fails, and each
        ''' failure shows its own message.
        ''' </summary>
        Friend Function PostSave() As Boolean

            ' Optimise field references
            With _cfg.Fields

                Dim resultSuccess As Boolean = True
                Dim result As ProcResult

                ' SalesOrderLineID comes from the asset record loaded in AssetID_TextChanged, so
                ' the totals are recalculated for the line linked to the selected asset.
                result = Helpers.APSV.DataLayer.SalesOrderLine_CalcTotals.Execute(
                    .SalesOrderLineID,
                    False,
                    Nothing,
                    Nothing,
                    False,
                    Nothing,
                    Nothing)

                If Not result.Success Then

                    resultSuccess = False
                    ' Only failures marked as not validation are logged. Both kinds still show the
                    ' user the error message on the next line.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_CheckInPhoto\SalesOrderLine_CheckInPhoto.Editor\BusinessLogic.vb", "PostSave")
                    MessageBoxHelper.ShowOK(result.UserErrorMessage())

                End If

                ' Uses SalesOrderID, also taken from the asset record, so the order-level totals
                ' follow the line-level totals.
                result = Helpers.APSV.DataLayer.SalesOrder_CalcTotals.Execute(
                    .SalesOrderID,
                    Nothing,
                    Nothing,
                    Nothing,
                    False,
                    Nothing)

                ' The same rule as the line-level check: the result is marked as failed and the
                ' message is shown, and no earlier step is undone.
                If Not result.Success Then

                    resultSuccess = False
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_CheckInPhoto\SalesOrderLine_CheckInPhoto.Editor\BusinessLogic.vb", "PostSave")
                    MessageBoxHelper.ShowOK(result.UserErrorMessage())

                End If

                ' True only when both procedures succeeded.
                Return resultSuccess

            End With

        End Function

#End Region

    End Class

End Namespace
