' Moves data between the batch-add handling unit editor's fields and their sources, and checks and
' runs the save. RefreshControls, called from Configuration.Refresh, fills the fields from
' SCREENDATA.CacheItem when StockLocationID is set; otherwise, on first load, it fills them from
' the spawn parameters and looks up display names in the data layer. Main_PreSave validates the
' count before Main_Save calls the batch-add procedure. A successful save writes the returned ID
' into StockLocationID, so any later RefreshControls call reads from the cache.
Namespace StockLocation_HandlingUnit.Editor
Public Class DataBinder

        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Configuration.Refresh reloads the controls whenever this is True. RefreshControls and a
        ''' successful Main_Save both reset it to False.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
            ' reset screen dirty flag
            IsDirty = False
        End Sub

        ' populate local data on screen startup so it doesn't have to be reloaded every time RefreshControl() is called
        Private Sub LoadScreenData()
        End Sub

        ''' <summary>
        ''' get data from database and/or screen and populates the controls (aborts/closes screen if ScreenDataException thrown)
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub RefreshControls()

            With _cfg.Fields

              ' Events are suppressed so that setting values in code does not fire handlers such
              ' as the count TextChanged handler. The early exit and the normal end both turn
              ' suppression back off.
              WFSV.IsSuppressEvents = True

              ' set default button values from row data
              If Not _cfg.IsInitialised Then
                ' This runs only before ShowScreen sets IsInitialised. The Fields instance is
                ' created once and reused, so it is cleared here. With StockLocationID left as
                ' Nothing, the spawn-parameter lines below then apply.
                .ConsignmentClientID = Nothing
                .HandlingUnitStockLocationID = Nothing
                .LocationID = Nothing
                .ParentStockLocationID = Nothing
                .StockLocationID = Nothing
                .IsInternalCheckBox.IsChecked = False
                .HandlingUnitCountTextBox.Value = Nothing
                .ConsignmentClientNameTextBox.Value = Nothing
                .LocationNameTextBox.Value = Nothing
                .ParentStockLocationNameTextBox.Value = Nothing

              End If

              ' load screen data (if not previously loaded)
              LoadScreenData()

              ' don't refresh data or bind controls if we aborted or closed the screen
              If _cfg.IsAbortAndClose Then
                ' Suppression is cleared before the early return so events are not left blocked
                ' after an abort.
                WFSV.IsSuppressEvents = False
                Exit Sub
              End If

              ' Each field follows a pair of rules. A saved row (StockLocationID set) supplies the
              ' value from the cache. Otherwise the spawn parameters supply it, but only on first
              ' load. For example, on first show ConsignmentClientID comes from
              ' SpawnParameters.ConsignmentClientID. After initialisation with no StockLocationID,
              ' neither rule fires and the field keeps its value.
              If .StockLocationID IsNot Nothing Then .ConsignmentClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockLocation_HandlingUnit.Fields.CONSIGNMENTCLIENTID, True)

              If .StockLocationID Is Nothing AndAlso Not _cfg.IsInitialised Then .ConsignmentClientID = _cfg.SpawnParameters.ConsignmentClientID


              ' HandlingUnitStockLocationID has no spawn-parameter fallback, so it stays Nothing
              ' until a cached row supplies it.
              If .StockLocationID IsNot Nothing Then .HandlingUnitStockLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockLocation_HandlingUnit.Fields.HANDLINGUNITSTOCKLOCATIONID, True)

              If .StockLocationID IsNot Nothing Then .LocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockLocation_HandlingUnit.Fields.LOCATIONID, True)

              If .StockLocationID Is Nothing AndAlso Not _cfg.IsInitialised Then .LocationID = _cfg.SpawnParameters.LocationID


              If .StockLocationID IsNot Nothing Then .ParentStockLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockLocation_HandlingUnit.Fields.PARENTSTOCKLOCATIONID, True)

              If .StockLocationID Is Nothing AndAlso Not _cfg.IsInitialised Then .ParentStockLocationID = _cfg.SpawnParameters.ParentStockLocationID


              If .StockLocationID IsNot Nothing Then .IsInternalCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.StockLocation_HandlingUnit.Fields.ISINTERNAL, True)

              If .StockLocationID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsInternalCheckBox.IsChecked = _cfg.SpawnParameters.IsInternal


              If .StockLocationID IsNot Nothing Then .ConsignmentClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StockLocation_HandlingUnit.Fields.CONSIGNMENTCLIENTNAME, True)

              ' Unlike the ID fallbacks, these name lookups are not limited to first load. Any
              ' refresh without a StockLocationID queries the data layer again for each ID that is
              ' set.
              If .StockLocationID Is Nothing AndAlso .ConsignmentClientID IsNot Nothing Then .ConsignmentClientNameTextBox.Value = APSV.DataLayer.Client.Get(.ConsignmentClientID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Client.Fields.CLIENTNAME, True)


              If .StockLocationID IsNot Nothing Then .LocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StockLocation_HandlingUnit.Fields.LOCATIONNAME, True)

              If .StockLocationID Is Nothing AndAlso .LocationID IsNot Nothing Then .LocationNameTextBox.Value = APSV.DataLayer.Location.Get(.LocationID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Location.Fields.LOCATIONNAME, True)


              If .StockLocationID IsNot Nothing Then .ParentStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StockLocation_HandlingUnit.Fields.PARENTSTOCKLOCATIONNAME, True)

              If .StockLocationID Is Nothing AndAlso .ParentStockLocationID IsNot Nothing Then .ParentStockLocationNameTextBox.Value = APSV.DataLayer.StockLocation_SimpleList.Get(.ParentStockLocationID, False, Nothing, Nothing).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StockLocation_SimpleList.Fields.STOCKLOCATIONNAME, True)


              WFSV.IsSuppressEvents = False

              ' set the screen to clean
              IsDirty = False

            End With

        End Sub


        ''' <summary>
        '''  sets initial values of control's database and manual Value properties
        ''' </summary>
        ''' <remarks>
        '''  - this is before data is loaded into it
        '''  - it is only run once per screen session
        ''' </remarks>
        Public Sub SetControlInitialValues()

        End Sub

        ''' <summary>
        ''' Collects every failed check into one list, shows them together in a single message box,
        ''' and returns True only when the list is empty. An empty count passes. With MinValue 1 and
        ''' a value of 0, one reason is shown and the result is False.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
          With _cfg.Fields
            Dim listOfReasons As New List(Of String)
            If .HandlingUnitCountTextBox.Value IsNot Nothing AndAlso .HandlingUnitCountTextBox.Value < .HandlingUnitCountTextBox.MinValue Then listOfReasons.Add($"* No of Handling Units is less than the minimum value ({.HandlingUnitCountTextBox.MinValue})")
            If listOfReasons.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, listOfReasons), False)
            Return (listOfReasons.Count = 0)
          End With
        End Function

        Public Function Main_Save() As Boolean

            With _cfg.Fields

                Dim procResult As GALROREN.Common.DAL.Framework.ProcResult = APSV.DataLayer.StockLocation_BatchAddHandlingUnit.Execute(.ConsignmentClientID, .HandlingUnitCountTextBox.Value, .IsInternalCheckBox.IsChecked.Value, .LocationID, .ParentStockLocationID, .HandlingUnitStockLocationID)

                If procResult.Success Then
                    ' The procedure's ReturnValue becomes StockLocationID, which switches
                    ' RefreshControls to the cache branch.
                    .StockLocationID = procResult.ReturnValue
                    IsDirty = False ' stops auto-refresh
                Else
                    ' Only failures that are not validation failures are logged. Every failure
                    ' shows its user message.
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
                End If
                ' The row-version flag is copied from the result whether or not the save
                ' succeeded.
                _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
                Return procResult.Success

            End With

        End Function

    End Class

End Namespace
