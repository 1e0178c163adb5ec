' Drives a work-request editor for a sales order line: it looks up an asset by serial number,
' fills in a suggested stock cage, creates a new cage when none is suggested, saves on certain
' Enter presses and picks the screen to open after saving. Every method reads and writes the field
' set held in the configuration given to the constructor. Most of them finish by asking the
' business logic to refresh its state. PostInitialise wires the Enter-key handlers and, if an
' asset is already set, runs the same serial validation and cage suggestion that typing a serial
' would. Each method returns an ICustomMethodResult, and a failed result from a nested call is
' passed back unchanged, so the caller stops at the first failure.
Namespace SalesOrderLine_WorkReq.Editor
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

#Region " Constructor / PostInitialise "

    ''' <summary>
    ''' Holds the fields, business logic, data binder and spawn parameters for one screen instance.
    ''' It is set once in the constructor and shared by every method here.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    Friend Function PostInitialise() As GALROREN.Common.Structures.ICustomMethodResult
        With _cfg.Fields
            'Add Enter key handlers
            RemoveHandler .AssetSerialNoTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress  'SendTabKeyPress moves to the next control
            AddHandler .AssetSerialNoTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress  'SendTabKeyPress moves to the next control

            RemoveHandler .NoOfCapsTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress  'SendTabKeyPress moves to the next control
            AddHandler .NoOfCapsTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress  'SendTabKeyPress moves to the next control

            RemoveHandler .StockCageStockLocationNameTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress  'SendTabKeyPress moves to the next control
            AddHandler .StockCageStockLocationNameTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress  'SendTabKeyPress moves to the next control

            ' On the stock layer box, Enter saves rather than moving on. SaveButtonClick only
            ' clicks Save when the binder is dirty, so pressing Enter on an unchanged form does
            ' nothing.
            RemoveHandler .StockLayerStockLocationNameTextBox.EnterKeyPressed, AddressOf SaveButtonClick
            AddHandler .StockLayerStockLocationNameTextBox.EnterKeyPressed, AddressOf SaveButtonClick

            '/////////////////////////////////////////////////////////////////////////////
            'when spawned from checkin Order for 2 separate spawns with 2 separate worrequests we need to pass throughthe true falsefor close on save
            If Not _cfg.SpawnParameters.IsCloseOnSave Then
                ' The spawn parameter can only turn close-on-save off. When it is True, the
                ' configuration keeps whatever value it already had.
                _cfg.IsCloseOnSave = False
            End If
            '/////////////////////////////////////////////////////////////////////////////

            If .AssetID.HasValue Then
                ' Passes Nothing for sender and args. These reach SalesOrderLineID_TextChanged
                ' unchanged if the lookup succeeds.
                Dim r = AssetSerialNoTextBox_Validated(Nothing, Nothing)
                If Not r.Success Then Return r

                r = SetSuggestedStockLocationName(Nothing, Nothing)
                If Not r.Success Then Return r
            Else
                ' With no asset there is nothing to base a suggestion on, so both suggestion boxes
                ' are cleared.
                .SuggestedStockCageStockLocationNameTextBox.Value = Nothing
                .SuggestedParentStockLocationFullNameTextBox.Value = Nothing
            End If
        End With

        Return New Common.Structures.CustomMethodSuccess
    End Function

#End Region

#Region " Events / Methods "

    Friend Function AssetSerialNoTextBox_Validated(sender As Object, e As EventArgs) As GALROREN.Common.Structures.ICustomMethodResult
        With _cfg.Fields
            ' The search runs only while no sales order line is set and a serial has been entered.
            ' A successful match sets SalesOrderLineID, so validating again afterwards skips the
            ' search and goes straight to the conveyor defaults.
            If .SalesOrderLineID Is Nothing AndAlso .AssetSerialNoTextBox.Value IsNot Nothing Then
                Dim cacheItem = APSV.DataLayer.Asset_SimpleSearch.Get(CStr(.AssetSerialNoTextBox.Value))

                If Not cacheItem.Success Then Return New Common.Structures.CustomMethodError(cacheItem)

                Dim dt As DataTable
                Dim hasUpdated As Boolean = False

                If cacheItem.IsEmpty Then
                    Return New Common.Structures.CustomMethodValidation(String.Format("'{0}' has not been checked in", .AssetSerialNoTextBox.Value))

                ElseIf Not cacheItem.IsSingleRow Then
                    ' With several matches, only rows flagged as on the conveyor or needing more
                    ' work are kept, and exactly one must remain. For example, three rows with one
                    ' flagged continue with that row. No flagged rows gives a validation message,
                    ' and two flagged rows gives a single-row error.
                    dt = Common.Helpers.GeneralHelpers.Filter(cacheItem.Data, DAL.Silos.Asset_SimpleSearch.Fields.ISCONVEYORORMOREWORKREQ, True)

                    If Common.Helpers.GeneralHelpers.IsEmpty(dt) Then
                        Return New Common.Structures.CustomMethodValidation(String.Format("'{0}' does not require work and is not on the conveyor", .AssetSerialNoTextBox.Value))
                    ElseIf Common.Helpers.GeneralHelpers.IsSingleRow(dt) Then
                        'ok - just carry on
                    Else
                        Return New Common.Structures.CustomMethodSingleRowDataError(cacheItem)
                    End If
                Else
                    ' A single match must carry the same conveyor/work flag itself. Otherwise it
                    ' is rejected with the same message the filtered case uses.
                    If Not cacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.Asset_SimpleSearch.Fields.ISCONVEYORORMOREWORKREQ) Then
                        Return New Common.Structures.CustomMethodValidation(String.Format("'{0}' does not require work and is not on the conveyor", .AssetSerialNoTextBox.Value))
                    End If

                    dt = cacheItem.Data
                End If

                ' The first row of dt decides the outcome: destroyed, in stock, or neither. Only
                ' the in-stock branch sets hasUpdated. The other two just show a message and then
                ' fall into the reset block below.
                If dt.Rows(0).Field(Of Boolean)(DAL.Silos.Asset_SimpleSearch.Fields.ISDESTROYED) Then
                    Helpers.MessageBoxHelper.ShowOK(String.Format("'{0}' has been destroyed", .AssetSerialNoTextBox.Value), False)
                ElseIf dt.Rows(0).Field(Of Boolean)(DAL.Silos.Asset_SimpleSearch.Fields.ISINSTOCK) Then
                    hasUpdated = True

                    ' Takes the sales order line from the matched row and hands the change to the
                    ' business logic before the suggestion is computed. The suggestion reads
                    ' AssetID and HasCheckInPhoto from the fields.
                    .SalesOrderLineID = dt.Rows(0).Field(Of Integer?)(DAL.Silos.Asset_SimpleSearch.Fields.SALESORDERLINEID)

                    'reset the prev text to suppress the vallidated prompt
                    .AssetSerialNoTextBox.ResetPrevText()

                    _cfg.BusinessLogic.SalesOrderLineID_TextChanged(sender, e)
                    'set the suggested stock cage
                    Dim suggestResult As Common.Structures.ICustomMethodResult = SetSuggestedStockLocationName(Nothing, Nothing)
                    If Not suggestResult.Success Then Return suggestResult

                    'AssetStatus
                    If .TrafficLightID Is Nothing Then
                    Else
                        ' Colours are applied only when a traffic light ID is present. Control
                        ' permissions are applied again after the read-only back colour is
                        ' changed.
                        .AssetStatusNameTextBox.ForeColor = Common.Helpers.TrafficLightHelper.TrafficLightFGColour(.TrafficLightID)
                        .AssetStatusNameTextBox.ReadOnlyBackColor = Common.Helpers.TrafficLightHelper.TrafficLightBGColour(.TrafficLightID)
                        .AssetStatusNameTextBox.ControlPermissions.ApplyPermissionType()
                    End If

                    'Workflow Type
                    If .WorkflowTypeTrafficLightID Is Nothing Then
                    Else
                        .WorkFlowTypeNameTextBox.ForeColor = Common.Helpers.TrafficLightHelper.TrafficLightFGColour(.WorkflowTypeTrafficLightID)
                        .WorkFlowTypeNameTextBox.ReadOnlyBackColor = Common.Helpers.TrafficLightHelper.TrafficLightBGColour(.WorkflowTypeTrafficLightID)
                        .WorkFlowTypeNameTextBox.ControlPermissions.ApplyPermissionType()
                    End If
                Else
                    Helpers.MessageBoxHelper.ShowOK(String.Format("'{0}' has not been checked in", .AssetSerialNoTextBox.Value), False)
                End If

                If Not hasUpdated Then
                    ' A rejected, destroyed or not-in-stock serial clears the serial, the sales
                    ' order line and both suggestion boxes. The business logic is then notified,
                    ' so no data from the failed lookup remains on screen.
                    .SalesOrderLineID = Nothing
                    .AssetSerialNoTextBox.Value = Nothing

                    .SuggestedStockCageStockLocationNameTextBox.Value = Nothing
                    .SuggestedParentStockLocationFullNameTextBox.Value = Nothing

                    _cfg.BusinessLogic.SalesOrderLineID_TextChanged(sender, e)
                End If
            End If

            ' On the conveyor, each check-in question whose requirement flag passes the "<> False"
            ' test is set to No, unless the work-required-at-check-in answer is Yes.
            If .IsConveyor = True Then
                If .IsReverseRepairReq <> False AndAlso .WorkReqAtCheckInYNAnswerID_IsYes <> True Then
                    .ReverseRepairYNAnswerIDComboBox.SelectedValue = DAL.Constants.Enums.YNAnswer.No
                End If

                If .IsCleanAtCheckInReq <> False AndAlso .WorkReqAtCheckInYNAnswerID_IsYes <> True Then
                    .CleanAtCheckInYNAnswerIDComboBox.SelectedValue = DAL.Constants.Enums.YNAnswer.No
                End If

                If .IsRepairAtCheckInReq <> False AndAlso .WorkReqAtCheckInYNAnswerID_IsYes <> True Then
                    .RepairAtCheckInYNAnswerIDComboBox.SelectedValue = DAL.Constants.Enums.YNAnswer.No
                End If

                If .AssetSerialNoTextBox.Value IsNot Nothing Then
                    ' Once a serial is present, the next control selected is the clean-at-check-in
                    ' combo.
                    MainForm.SelectNextControlFrom = CType(.CleanAtCheckInYNAnswerIDComboBox, Control)
                End If
            End If

            _cfg.BusinessLogic.RefreshState()

            ' The dirty flag is cleared after these automatic changes, so loading an asset does
            ' not count as a user edit and does not by itself let Enter on the layer box trigger a
            ' save.
            _cfg.DataBinder.IsDirty = False

            _cfg.BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)
        End With

        Return New Common.Structures.CustomMethodSuccess
    End Function

    ''' <summary>
    ''' Acts only for gas regulators with a cage name entered. An empty search result leaves the
    ''' fields untouched. One row sets the internal flag, and more than one row is a single-row
    ''' error.
    ''' </summary>
    Friend Function StockCageStockLocationNameTextBox_Validated(sender As Object, e As EventArgs) As GALROREN.Common.Structures.ICustomMethodResult
        With _cfg.Fields
            If .IsGasRegulator <> False Then
                If .StockCageStockLocationNameTextBox.Value IsNot Nothing AndAlso .IsGasRegulator IsNot Nothing Then
                    Dim cacheItem = APSV.DataLayer.StockLocation_StockCageSearch.Get(.StockCageStockLocationNameTextBox.Value)

                    If Not cacheItem.Success Then Return New Common.Structures.CustomMethodError(cacheItem)

                    If Not cacheItem.IsEmpty AndAlso Not cacheItem.IsSingleRow Then Return New Common.Structures.CustomMethodSingleRowDataError(cacheItem)

                    If Not cacheItem.IsEmpty Then
                        .StockCageStockLocationName_IsInternal = cacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.StockLocation_StockCageSearch.Fields.ISINTERNAL)

                        _cfg.BusinessLogic.RefreshState()

                        ' A cage that is not internal, meaning False or unknown, gets a layer
                        ' value of 1 and is saved at once. An internal cage has its layer cleared
                        ' so the user must supply it.
                        If .StockCageStockLocationName_IsInternal <> True Then
                            .StockLayerStockLocationNameTextBox.Value = 1
                            _cfg.BusinessLogic.MainSaveButton_Click(sender, e)
                        Else
                            .StockLayerStockLocationNameTextBox.Value = Nothing
                        End If
                    End If
                End If
            End If
        End With

        Return New Common.Structures.CustomMethodSuccess
    End Function

    ''' <summary>
    ''' Queries by asset ID and check-in photo flag. Zero rows clear the suggestion, and the layer
    ''' count becomes 1 for a gas regulator or blank otherwise. One row fills the suggested cage ID,
    ''' name, parent location and layer count. More than one row is an error. The business logic
    ''' state is refreshed in both non-error cases.
    ''' </summary>
    Private Function SetSuggestedStockLocationName(sender As Object, e As EventArgs) As GALROREN.Common.Structures.ICustomMethodResult
        With _cfg.Fields
            Dim cacheItem = APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.Get(.AssetID, .HasCheckInPhoto, Nothing, Nothing)

            If Not cacheItem.Success Then
                Return New Common.Structures.CustomMethodError(cacheItem)

            ElseIf Not cacheItem.IsEmpty AndAlso Not cacheItem.IsSingleRow Then
                Return New Common.Structures.CustomMethodSingleRowDataError(cacheItem)

            ElseIf Not cacheItem.IsEmpty Then
                .SuggestedStockCageStockLocationID = cacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.StockLocation_SuggestedStockCageByAssetID.Fields.STOCKCAGESTOCKLOCATIONID)
                .SuggestedStockCageStockLocationNameTextBox.Value = cacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.StockLocation_SuggestedStockCageByAssetID.Fields.STOCKCAGESTOCKLOCATIONNAME)
                .SuggestedParentStockLocationFullNameTextBox.Value = cacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.StockLocation_SuggestedStockCageByAssetID.Fields.PARENTSTOCKLOCATIONFULLNAME)
                .LayerCountTextBox.Value = cacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.StockLocation_SuggestedStockCageByAssetID.Fields.LAYERCOUNT)

            Else
                .SuggestedStockCageStockLocationID = Nothing
                .SuggestedStockCageStockLocationNameTextBox.Value = Nothing
                .SuggestedParentStockLocationFullNameTextBox.Value = Nothing

                ' An unknown IsGasRegulator takes the Else branch and blanks the layer count.
                If .IsGasRegulator Then
                    .LayerCountTextBox.Value = 1
                Else
                    .LayerCountTextBox.Value = Nothing
                End If
            End If

            _cfg.BusinessLogic.RefreshState()

            Return New Common.Structures.CustomMethodSuccess
        End With
    End Function

    Friend Function Main_AddStockCageButton_Click(sender As Object, e As EventArgs) As GALROREN.Common.Structures.ICustomMethodResult
        With _cfg.Fields
            Dim msg As String = Nothing

            ' A new cage is generated only when there is no suggested cage. With a suggestion
            ' present, the button returns success without doing anything.
            If .SuggestedStockCageStockLocationID Is Nothing Then
                If .SuggestedParentStockLocationFullNameTextBox.Value Is Nothing Then
                    msg = String.Format("* 'Stock Location/Handling Unit'{0}", vbNewLine)
                End If

                If .LayerCountTextBox.Value Is Nothing Then
                    msg &= "* 'No of Layers'"
                End If

                If msg IsNot Nothing Then
                    ' For example, if both the parent location and the layer count are missing,
                    ' the message lists both items on separate lines. The method then returns
                    ' Cancel without calling the database.
                    msg = String.Format("Please enter the following information for the new Stock Cage:{0}", vbNewLine) & msg

                    Helpers.MessageBoxHelper.ShowOK(msg, False)
                    Return New Common.Structures.CustomMethodCancel
                End If

                ' Generates the cage from the asset, photo flag, layer count, location and parent
                ' location. The skipped optional arguments take their defaults.
                Dim procResult = APSV.DataLayer.StockLocation_GenerateStockCage.Execute(.AssetID, , , , , .HasCheckInPhoto, .LayerCountTextBox.Value, .LocationID, .SuggestedParentStockLocationFullNameTextBox.Value) 'ignore suggested stock cage

                ' The suggestion is fetched again before the procedure result is checked. The
                ' screen then shows any cage that now matches, whether it was just created or
                ' already existed, even when generation failed.
                Dim r = SetSuggestedStockLocationName(sender, e)
                If Not r.Success Then Return r

                If Not procResult.Success Then
                    ' On a duplicate-key failure, the fresh suggestion decides the message. If a
                    ' cage was found, the user is pointed to it. If not, they are asked to retry.
                    ' Any other failure is returned as the procedure error.
                    If procResult.ErrorMessage.Contains("Cannot insert duplicate key row in object 'dbo.StockLocation' with unique index 'IX_StockLocation'") Then
                        If .SuggestedStockCageStockLocationID Is Nothing Then
                            msg = String.Format("{0} creating a new Stock Cage. Please try again", "An error occurred while")
                            Return New Common.Structures.CustomMethodError(msg)
                        Else
                            msg = "An existing Stock Cage was found which matches your requirements. Please use this Suggested Stock Cage instead"
                            Return New Common.Structures.CustomMethodError(msg)
                        End If
                    End If

                    Return New Common.Structures.CustomMethodError(procResult)
                End If

                ' After a successful generation, the re-queried suggestion is the cage to label. A
                ' label prints only if the query returned one.
                If .SuggestedStockCageStockLocationID IsNot Nothing Then
                    PrintHelper.PrintReport(New Common.Reports.StockLocationLabel_StockCage.Custom.Report(.SuggestedStockCageStockLocationID))
                End If
            End If
        End With

        Return New Common.Structures.CustomMethodSuccess
    End Function

    ''' <summary>
    ''' Attached to the layer box's Enter key in PostInitialise. It clicks the real Save button so
    ''' the normal save path runs, but only for a dirty form.
    ''' </summary>
    Private Sub SaveButtonClick(sender As Object, e As KeyEventArgs)
        With _cfg.Fields
            If _cfg.DataBinder.IsDirty Then
                .MainSaveButton.ButtonControl.PerformClick()
            End If
        End With
    End Sub

#End Region

#Region " Navigation "

    ''' <summary>
    ''' Queues the check-in editor as a dialog for a reverse-repair child asset. It passes the
    ''' delivery pallet and this asset instance as the parent, with close-on-save on. The first
    ''' branch tests the required flag, and the second tests the combo answer Yes. If neither holds,
    ''' no next screen is set.
    ''' </summary>
    Friend Function NextScreenNavigation(sender As Object, e As KeyEventArgs) As Common.Structures.ICustomMethodResult
        With _cfg.Fields
            If .IsReverseRepairChildAssetReq = True Then
                MainForm.NextScreenNavigation = New RalnoRo.WinForms.Models.NavigationItem With {
                   .ConfigurationType = GetType(SalesOrderLine_CheckIn.Editor.Configuration),
                   .SpawnParameters = New SalesOrderLine_CheckIn.Editor.SpawnParameters With {
                        .DeliveryPalletStockLocationID = _cfg.Fields.DeliveryPalletStockLocationID,
                        .ReverseRepairParentAssetInstanceID = _cfg.Fields.AssetInstanceID,
                        .IsCloseOnSave = True,
                        .IsFromWorkReq = True
                    },
                    .IsDialog = True
                }

            ElseIf .ReverseRepairYNAnswerIDComboBox.SelectedValue = DAL.Constants.Enums.YNAnswer.Yes Then   '2024-01-05 - changed from .IsReverseRepairReq
                MainForm.NextScreenNavigation = New RalnoRo.WinForms.Models.NavigationItem With {
                   .ConfigurationType = GetType(SalesOrderLine_CheckIn.Editor.Configuration),
                   .SpawnParameters = New SalesOrderLine_CheckIn.Editor.SpawnParameters With {
                        .DeliveryPalletStockLocationID = _cfg.Fields.DeliveryPalletStockLocationID,
                        .ReverseRepairParentAssetInstanceID = _cfg.Fields.AssetInstanceID,
                        .IsCloseOnSave = True,
                        .IsFromWorkReq = True
                    },
                    .IsDialog = True
                }
            End If
        End With

        Return New Common.Structures.CustomMethodSuccess()
    End Function

#End Region


End Class
End Namespace
