' Drives a check-in photo editor: a typed serial number is resolved to exactly one asset and
' checked for whether it still needs a check-in photo, after which the camera opens automatically
' and the captured photo is uploaded. Once a photo is stored, a suggested stock cage is looked up
' for the asset; if there is none, a new cage can be generated and its label printed, and
' validating an external cage name saves the record straight away. Every method reads and writes
' the shared field set of the Configuration given to the constructor, then calls
' BusinessLogic.RefreshState so the screen reflects the new values.
Imports RalnoRo.WinForms
Imports GALROREN.Common
Imports RalnoRo.WinForms.Security

Namespace SalesOrderLine_CheckInPhoto.Editor
Public Class CustomMethods
  Inherits RalnoRo.WinForms.Base.CustomMethods

#Region "Constructors"

  ''' <summary>
  ''' Source of Fields, BusinessLogic, DataBinder and control navigation; all methods work through
  ''' it rather than holding their own copies of screen values.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Serial number handled by the last run of AssetSerialNoTextBox_Validated. It is stored before
  ''' the lookup, so a repeat of the same text is skipped even if the first lookup rejected it.
  ''' </summary>
  Private _prevAssetSerialNo As String

  Friend Sub New(config As Configuration)
    _cfg = config
  End Sub

#End Region

#Region "Implements"

  ''' <summary>
  ''' Forgets the last serial number so the next validation compares against Nothing, and colours
  ''' the status box from the current photo state.
  ''' </summary>
  Friend Function PostInitialise() As Structures.ICustomMethodResult
    _prevAssetSerialNo = Nothing
    SetAssetStatusNameTrafficLight()

    Return New Structures.CustomMethodSuccess
  End Function

  Friend Function AssetSerialNoTextBox_Validated(sender As Object, e As EventArgs) As Structures.ICustomMethodResult
    With _cfg.Fields
      ' An unchanged serial returns Cancel, so leaving the box with the same text does not repeat
      ' the search, the dialog or the automatic camera launch.
      If Helpers.ExactMatch(_prevAssetSerialNo, .AssetSerialNoTextBox.Value) Then Return New Structures.CustomMethodCancel Else _prevAssetSerialNo = .AssetSerialNoTextBox.Value

      Dim errorMessage As String = Nothing

      ' Clear the current values
      .AssetID = Nothing
      ' Photo state is cleared before the lookup so a photo uploaded for the previous asset never
      ' carries over to a newly entered one.
      .FileRefID = Nothing
      .HasCheckInPhotoCheckBox.IsChecked = False

      ' Do the data retrieval
      If (.AssetSerialNoTextBox.Value IsNot Nothing) Then
        Dim assetData As DataTable = Nothing

        ' Zero rows rejects the text, one row is used directly, and several rows go to a selector
        ' dialog.
        Dim assetResults As DAL.Framework.CacheItem = DataLayer.Asset_SimpleSearch.Get(.AssetSerialNoTextBox.Value)
        If Not assetResults.Success Then Return New Structures.CustomMethodError(assetResults)
        If assetResults.IsEmpty Then
          errorMessage = String.Format("'{0}' is not an Asset", .AssetSerialNoTextBox.Value)
          ' Clearing the text also makes IsDirty False further down and sends focus back to the
          ' first control.
          .AssetSerialNoTextBox.Value = Nothing
        ElseIf assetResults.IsSingleRow Then
          assetData = assetResults.Data
        Else
          ' Allow the user to select from the SearchResults
          Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(Asset.Selector.Configuration), New Asset.Selector.SpawnParameters With {.Search = _cfg.Fields.AssetSerialNoTextBox.Value})
          Dim selectorFields As Asset.Selector.Fields = result.Fields
          If result.Result <> Windows.Forms.DialogResult.Cancel Then
            .AssetID = selectorFields.AssetID
          Else
            Return New Structures.CustomMethodCancel
          End If

          ' Narrows the original search rows to the one whose ASSETID equals the chosen AssetID;
          ' anything other than exactly one row is returned as a data error.
          assetData = GeneralHelpers.Filter(assetResults.Data, DAL.Silos.Asset_SimpleSearch.Fields.ASSETID, CType(.AssetID, Object))
          If assetData.IsSingleRow Then
          Else
            Return New Structures.CustomMethodSingleRowDataError(assetResults)
          End If
        End If

        ' Only the empty-result branch sets errorMessage before this point, and in that branch
        ' assetData is still Nothing, so this guard also keeps Rows(0) from being read on it.
        If errorMessage Is Nothing Then
          ' Assets must be retrieved from the DB where IsNonReusableConsignment = true
          .AssetID = assetData.Rows(0).Field(Of Integer?)(DAL.Silos.Asset_SimpleSearch.Fields.ASSETID)
          ' The already-has-photo test comes first, so an asset that has a photo reports that
          ' message even if it is also not required to have one.
          If assetData.Rows(0).Field(Of Boolean)(DAL.Silos.Asset_SimpleSearch.Fields.HASCHECKINPHOTO) Then
            errorMessage = String.Format("'{0}' already has a Check In Photo", .AssetSerialNoTextBox.Value)
          ElseIf Not assetData.Rows(0).Field(Of Boolean)(DAL.Silos.Asset_SimpleSearch.Fields.ISCHECKINPHOTOREQ) Then
            errorMessage = String.Format("'{0}' does not require a Check In Photo", .AssetSerialNoTextBox.Value)
          End If
        End If
      End If

      ' Display any error message  
      If errorMessage IsNot Nothing Then
        Helpers.MessageBoxHelper.ShowOK(errorMessage, False)
      End If

      ' Update the UI
      _cfg.BusinessLogic.AssetID_TextChanged(sender, e)
      SetAssetStatusNameTrafficLight()
      _cfg.BusinessLogic.RefreshState()

      ' Perform standard logic
      _cfg.DataBinder.IsDirty = (.AssetSerialNoTextBox.Value IsNot Nothing)
      _cfg.BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
      .AssetSerialNoTextBox.ResetPrevText()

      ' If valid Asset chosen then add the Check In Photo
      ' Else the Control reacts according to the Editor Configuration XML file
      If (.AssetID IsNot Nothing AndAlso errorMessage Is Nothing) Then
        If (.FileRefID Is Nothing) Then
          ' A programmatic click runs Main_AddPhotoButton_Click, so a valid asset goes straight to
          ' photo capture.
          _cfg.Fields.Main_AddPhotoButton.ButtonControl.PerformClick()
        End If
      Else
        _cfg.SelectFirstControl()
      End If
    End With

    Return New Structures.CustomMethodSuccess
  End Function

  ''' <summary>
  ''' The three photo buttons are set to AccessDenied while capture and upload run, and every exit
  ''' after that point, whether failure, cancel or success, sets them back to ReadOnly before
  ''' returning.
  ''' </summary>
  Friend Function Main_AddPhotoButton_Click(sender As Object, e As EventArgs) As Structures.ICustomMethodResult
    With _cfg.Fields
      SetPhotoButtonRuntimePermission(True)

      Dim result As CameraHelper.CameraCaptureResult = CameraHelper.CameraCapture(CameraHelper.CaptureType.Photo)
      ' If unable to access the Camera
      If Not result.Success Then
        SetPhotoButtonRuntimePermission(False)
        Return New Structures.CustomMethodError(result.ErrorMessage)
      End If

      If result.IsCancelled Then
        SetPhotoButtonRuntimePermission(False)
        Return New Structures.CustomMethodCancel
      End If

      ' Upload and Store the FileRefID for the Photos
      Dim uploadFileResult As Helpers.FileUploadHelperResult = Helpers.FileUploadHelper.UploadFile(result.FilePath, 4, .ConsignmentClientID, "Manual Asset Check In Photo")
      If uploadFileResult.IsCriticalError Then
        SetPhotoButtonRuntimePermission(False)
        Return New Structures.CustomMethodError(String.Format("{0} uploading the file, please try again.", "An error occurred while"))
      End If

      .FileRefID = uploadFileResult.FileRefID
      ' The checkbox must be True before SetSuggestedStockLocationName runs, because that query
      ' passes the checkbox value along with AssetID.
      .HasCheckInPhotoCheckBox.IsChecked = True

      With _cfg
        SetPhotoButtonRuntimePermission(False)
        ' FileRefID is now set, so the status box switches to the non-photo status values.
        SetAssetStatusNameTrafficLight()

        Dim setLocationResult As Structures.ICustomMethodResult = SetSuggestedStockLocationName(sender, e)
        If Not setLocationResult.Success Then Return setLocationResult

        .BusinessLogic.RefreshState()

        ' Select the StockCageStockLocationNameTextBox and Preserve the current value (if any)
        .SelectNextControl(.Fields.StockCageStockLocationNameTextBox_Label, True)
      End With
    End With

    Return New Structures.CustomMethodSuccess
  End Function

  ''' <summary>
  ''' Undoes a captured photo and the cage suggestion that depended on it; LayerCountTextBox is left
  ''' with its current value.
  ''' </summary>
  Friend Function Main_ClearPhotoButton_Click(sender As Object, e As EventArgs) As Structures.ICustomMethodResult
    With _cfg.Fields
      .FileRefID = Nothing
      .HasCheckInPhotoCheckBox.IsChecked = False
      SetAssetStatusNameTrafficLight()

      .SuggestedStockCageStockLocationID = Nothing
      .SuggestedStockCageStockLocationNameTextBox.Value = Nothing
      .SuggestedParentStockLocationFullNameTextBox.Value = Nothing
      _cfg.BusinessLogic.RefreshState()
    End With

    Return New Structures.CustomMethodSuccess
  End Function

  ''' <summary>
  ''' Acts only when no cage is suggested. Missing inputs are gathered into one message: with both
  ''' missing it reads the header line, then the location item, a CRLF, then the layers item; with
  ''' only layers missing, the &amp;= onto Nothing yields just the layers item.
  ''' </summary>
  Friend Function Main_AddStockCageButton_Click(sender As Object, e As EventArgs) As Structures.ICustomMethodResult
    With _cfg.Fields
      Dim missingMandatoryFieldsMessage As String = Nothing
      If .SuggestedStockCageStockLocationID Is Nothing Then
        If .SuggestedParentStockLocationFullNameTextBox.Value Is Nothing Then
          missingMandatoryFieldsMessage = String.Format("* 'Stock Location/Handling Unit'{0}", Chr(13) & Chr(10))
        End If
        If .LayerCountTextBox.Value Is Nothing Then
          missingMandatoryFieldsMessage &= "* 'No of Layers'"
        End If

        ' If any mandatory fields are missing then show them as a list
        If missingMandatoryFieldsMessage IsNot Nothing Then
          missingMandatoryFieldsMessage = String.Format("Please enter the following information for the new Stock Cage:{0}", Chr(13) & Chr(10)) & missingMandatoryFieldsMessage

          Helpers.MessageBoxHelper.ShowOK(missingMandatoryFieldsMessage, False)
          Return New Structures.CustomMethodCancel
        End If

        ' Execute the StoredProc to generate/update Stock Cage in StockLocation table
        Dim addStockCageSP As DAL.Framework.ProcResult = DataLayer.StockLocation_GenerateStockCage.Execute(
                                                                    AssetID:=.AssetID,
                                                                    HasCheckInPhoto:=.HasCheckInPhotoCheckBox.IsChecked.Value,
                                                                    LayerCount:=.LayerCountTextBox.Value,
                                                                    LocationID:=.LocationID,
                                                                    ParentStockLocationName:=.SuggestedParentStockLocationFullNameTextBox.Value)

        ' Get the new or existing suggested Stock Cage after adding
        ' MUST be performed before the next execution or an error will result
        Dim setSuggestedLocationResult As Structures.ICustomMethodResult = SetSuggestedStockLocationName(sender, e)
        If Not setSuggestedLocationResult.Success Then Return setSuggestedLocationResult

        ' The suggestion is re-read even when the procedure fails, so after a duplicate-key
        ' failure SuggestedStockCageStockLocationID tells an existing matching cage apart from no
        ' cage at all, and the message shown depends on it.
        If Not addStockCageSP.Success Then
          If addStockCageSP.ErrorMessage.Contains("Cannot insert duplicate key row in object 'dbo.StockLocation' with unique index 'IX_StockLocation'") Then
            ' If an existing 'Stock Cage StockLocation Name' alread exists then let the new Suggested Stock Cage be applied
            If .SuggestedStockCageStockLocationID Is Nothing Then
              missingMandatoryFieldsMessage = String.Format("{0} creating a new Stock Cage. Please try again", "An error occurred while")
              Return New Structures.CustomMethodError(missingMandatoryFieldsMessage)
            Else
              missingMandatoryFieldsMessage = "An existing Stock Cage was found which matches your requirements. Please use this Suggested Stock Cage instead"
              Return New Structures.CustomMethodError(missingMandatoryFieldsMessage)
            End If

          Else
            Return New Structures.CustomMethodError(addStockCageSP)
          End If
        End If

        ' Print the ID label if a new cage was created
        If .SuggestedStockCageStockLocationID IsNot Nothing Then
          ' The label is printed for whatever cage ID the refreshed suggestion holds after a
          ' successful procedure call.
          RalnoRo.WinForms.PrintHelper.PrintReport(New Reports.StockLocationLabel_StockCage.Custom.Report(.SuggestedStockCageStockLocationID, Nothing))
        End If
      End If
    End With

    ' Finished !!
    Return New Structures.CustomMethodSuccess
  End Function

  ''' <summary>
  ''' The outer test lets Nothing through, but the inner test rejects it, so the lookup runs only
  ''' when IsGasRegulator is True and a cage name is present. An unknown name (zero rows) changes
  ''' nothing; one row records IsInternal.
  ''' </summary>
  Friend Function StockCageStockLocationNameTextBox_Validated(sender As Object, e As EventArgs) As Structures.ICustomMethodResult
    With _cfg.Fields
      ' If userinput is not a Gas Cylinder then when the UserClicks off the text box during processing then add to the StockLayer table 
      ' as we are only expecting 1 item per asset, e.g. Heat Tape, Regulator
      If .IsGasRegulator Is Nothing OrElse .IsGasRegulator Then
        ' if 'Stock Cage StockLocation Name' has content, e.g. User entered or had preset from database
        If .StockCageStockLocationNameTextBox.Value IsNot Nothing AndAlso .IsGasRegulator IsNot Nothing Then
          ' Get the StockCage from DB
          Dim rowCage As DAL.Framework.CacheItem = DataLayer.StockLocation_StockCageSearch.Get(.StockCageStockLocationNameTextBox.Value)
          If Not rowCage.Success Then Return New Structures.CustomMethodError(rowCage)
          If Not rowCage.IsEmpty AndAlso Not rowCage.IsSingleRow Then Return New Structures.CustomMethodSingleRowDataError(rowCage)

          If Not rowCage.IsEmpty Then
            ' Get the IsInternal property of the user selected/entered StockCageStockLocationName
            .StockCageStockLocationName_IsInternal = rowCage.Data.Rows(0).Field(Of Boolean)(DAL.Silos.StockLocation_StockCageSearch.Fields.ISINTERNAL)
            _cfg.BusinessLogic.RefreshState()

            ' An external cage gets layer 1 and the new record is saved immediately; an internal
            ' cage has its layer cleared for the user to fill in.
            If .StockCageStockLocationName_IsInternal IsNot Nothing AndAlso Not .StockCageStockLocationName_IsInternal Then
              .StockLayerStockLocationNameTextBox.Value = 1

              ' Save the current 'New' record and all of its values
              _cfg.BusinessLogic.MainSaveButton_Click(sender, e)

            Else
              .StockLayerStockLocationNameTextBox.Value = Nothing
            End If
          End If
        End If
      End If

      ' Finished !!
      Return New Structures.CustomMethodSuccess
    End With
  End Function
#End Region

#Region "Methods"

  ''' <summary>
  ''' Looks up the suggested cage for the asset and photo flag. One row fills the cage ID, name,
  ''' parent name and layer count; no rows clears the cage fields and sets the layer count to 1 for
  ''' a gas regulator, else Nothing. A Nothing IsGasRegulator takes the Else branch.
  ''' </summary>
  Private Function SetSuggestedStockLocationName(sender As Object, e As EventArgs) As Structures.ICustomMethodResult
    With _cfg.Fields
      Dim result As DAL.Framework.CacheItem = DataLayer.StockLocation_SuggestedStockCageByAssetID.Get(.AssetID, .HasCheckInPhotoCheckBox.IsChecked.Value)
      If Not result.Success Then Return New Structures.CustomMethodError(result)
      If Not result.IsEmpty AndAlso Not result.IsSingleRow Then Return New Structures.CustomMethodSingleRowDataError(result)

      If Not result.IsEmpty Then
        .SuggestedStockCageStockLocationID = result.Data.Rows(0).Field(Of Integer?)(DAL.Silos.StockLocation_SuggestedStockCageByAssetID.Fields.STOCKCAGESTOCKLOCATIONID)
        .SuggestedStockCageStockLocationNameTextBox.Value = result.Data.Rows(0).Field(Of String)(DAL.Silos.StockLocation_SuggestedStockCageByAssetID.Fields.STOCKCAGESTOCKLOCATIONNAME)
        .SuggestedParentStockLocationFullNameTextBox.Value = result.Data.Rows(0).Field(Of String)(DAL.Silos.StockLocation_SuggestedStockCageByAssetID.Fields.PARENTSTOCKLOCATIONFULLNAME)
        .LayerCountTextBox.Value = result.Data.Rows(0).Field(Of Integer?)(DAL.Silos.StockLocation_SuggestedStockCageByAssetID.Fields.LAYERCOUNT)

      Else
        .SuggestedStockCageStockLocationID = Nothing
        .SuggestedStockCageStockLocationNameTextBox.Value = Nothing
        .SuggestedParentStockLocationFullNameTextBox.Value = Nothing

        If .IsGasRegulator Then
          .LayerCountTextBox.Value = 1
        Else
          .LayerCountTextBox.Value = Nothing
        End If
      End If

      _cfg.BusinessLogic.RefreshState()
    End With

    Return New Structures.CustomMethodSuccess
  End Function

  ''' <summary>
  ''' True sets AccessDenied and False sets ReadOnly, applied alike to the add, clear and view photo
  ''' buttons.
  ''' </summary>
  Private Sub SetPhotoButtonRuntimePermission(Optional isAccessDenied As Boolean = False)
    With _cfg.Fields
      ' Update the Button Permissions during the Main_AddPhotoButton_Click event
      Dim runtimePermissionType As PermissionType = If(isAccessDenied, PermissionType.AccessDenied, PermissionType.ReadOnly)
      .Main_AddPhotoButton.ControlPermissions.RuntimePermissionType = runtimePermissionType
      .Main_ClearPhotoButton.ControlPermissions.RuntimePermissionType = runtimePermissionType
      .Main_ViewPhotoButton.ControlPermissions.RuntimePermissionType = runtimePermissionType
    End With
  End Sub

  ''' <summary>
  ''' With no photo, the asset's own status ID and PrevAssetStatusName are used; with a photo, the
  ''' non-photo status ID and name are used. When the chosen ID is Nothing, only the colours are
  ''' reset and the text keeps its current value.
  ''' </summary>
  Private Sub SetAssetStatusNameTrafficLight()
    With _cfg.Fields
      Dim trafficLightID As Integer? = If(.FileRefID Is Nothing, .AssetStatusTrafficLightID, .AssetNonPhotoStatusTrafficLightID)
      Dim trafficLightValue As String = If(.FileRefID Is Nothing, .PrevAssetStatusName, .AssetNonPhotoStatusName)

      ' Update the Fields' based on the Traffic Light value
      If trafficLightID Is Nothing Then
        .AssetStatusNameTextBox.ForeColor = Nothing
        .AssetStatusNameTextBox.ReadOnlyBackColor = Helpers.TrafficLightHelper.TrafficLightBGColour(12)
      Else
        .AssetStatusNameTextBox.ForeColor = Helpers.TrafficLightHelper.TrafficLightFGColour(trafficLightID.Value)
        .AssetStatusNameTextBox.ReadOnlyBackColor = Helpers.TrafficLightHelper.TrafficLightBGColour(trafficLightID.Value)
        .AssetStatusNameTextBox.Value = trafficLightValue
      End If

      ' Setting the Value removes Permissions so force a refresh
      .AssetStatusNameTextBox.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

#End Region
End Class
End Namespace
