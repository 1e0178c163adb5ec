Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports GALROREN.Common.Interfaces.Screens
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Enums
Imports GALROREN.Common.DAL.Attributes
Imports GALROREN.Common.Attributes

Namespace StockLocation_MoveDeliveryPallet.Editor
  ''' <summary>
  ''' Moves values between the screen data and the fields, and runs the pre-save checks and the save
  ''' call.
  ''' </summary>
  Public Class DataBinder

    '-------------------------------------------------------------------------------------------------
    'Module level variables -
    '-------------------------------------------------------------------------------------------------
    'Each screen has a configuration class it belongs to - this enables us to access methods, variables, controls from the 
    'appropriate configuration class in our class methods here -
    '------------------------------------------
    Private ReadOnly _cfg As StockLocation_MoveDeliveryPallet.Editor.Configuration

    ''' <summary>
    ''' When True, the next Refresh reloads the controls. Reset after a reload and after a
    ''' successful save.
    ''' </summary>
    Public Property IsDirty() As Boolean = False

#Region "Constructor"

    Public Sub New(ByVal configuration As StockLocation_MoveDeliveryPallet.Editor.Configuration)

      'The Configuration class contains all the Screen object instances properties and methods.
      _cfg = configuration
      'set the screen to IsDirty = False
      Me.IsDirty = False
      '------------------------------------------

    End Sub

#End Region

#Region "Screen"

    Private Sub LoadScreenData()

    End Sub

    ''' <summary>
    ''' Field events stay suppressed for the whole load so setting values doesn't fire the
    ''' TextChanged handlers. Every exit path must turn suppression off again, including the early
    ''' return.
    ''' </summary>
    Public Sub RefreshControls()

      With _cfg.Fields
        'Suppress all processing due to field changes until the screen is loaded -
        'This is turned off at the end of this method - 
        '----------------------------------------------------------------------------------------------------------------------------------------------------------------
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
        '----------------------------------------------------------------------------------------------------------------------------------------------------------------
        'Clear all the fields here when the screen is not yet initialised -
        '----------------------------------------------------------------------------------------------------------------------------------------------------------------
        If Not _cfg.IsInitialised Then


          ' On the first pass StockLocationID is cleared. The cache reads below are then skipped,
          ' and the name comes from the spawn parameters instead.
          .StockLocationID = Nothing
          .StockLocationTypeName = Nothing
          '-------------------------------------------------------------------------------------

          .ParentStockLocationNameTextBox.Value = Nothing
          '-------------------------------------------------------------------------------------

          .StockLocationNameTextBox.Value = Nothing
          '-------------------------------------------------------------------------------------

          .CurrentLocationNameTextBox.Value = Nothing
          '-------------------------------------------------------------------------------------

          .CurrentParentStockLocationNameTextBox.Value = Nothing
          '-------------------------------------------------------------------------------------
        End If
        '================================================================================================================================================================
        'Getting others ready for the DB Call
        '================================================================================================================================================================
        LoadScreenData()

        ' Suppression is switched off before this early return; leaving it on would stop all later
        ' field events.
        If _cfg.IsAbortAndClose Then
          RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
          Return
        End If

        '-------------------------------------------------------------
        'For any fields derived from the database
        '-------------------------------------------------------------------------------------
        If .StockLocationID IsNot Nothing Then

          ' Reads the cached row's values, which happens only once a StockLocationID is set.
          ' ShowScreen clears CacheItem before the first refresh.
          .StockLocationTypeName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.StockLocation_SimpleList.Fields.STOCKLOCATIONTYPENAME)
        End If
        If .StockLocationID IsNot Nothing Then

          .ParentStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.StockLocation_SimpleList.Fields.PARENTSTOCKLOCATIONNAME)
        End If
        If .StockLocationID IsNot Nothing Then

          .StockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.StockLocation_SimpleList.Fields.STOCKLOCATIONNAME)
        End If
        If .StockLocationID Is Nothing Then
          ' The spawned name is used only on the first pass, so later refreshes don't overwrite
          ' what the user typed.
          If Not _cfg.IsInitialised Then

            .StockLocationNameTextBox.Value = _cfg.SpawnParameters.StockLocationName
          End If
        End If

        '-------------------------------------------------------------
        'For any fields not derived from the database
        '-------------------------------------------------------------------------------------

        If .StockLocationID Is Nothing Then
          If Not .StockLocationNameTextBox.Value Is Nothing Then

            ' Called directly with Nothing for the event args, because the Validated event is not
            ' raised here. A message is shown to the user, but loading still continues.
            _cfg.CustomMethodResult = _cfg.CustomMethods.StockLocationNameTextBox_Validated(.StockLocationNameTextBox, Nothing)
            If _cfg.CustomMethodResult.HasMessage Then
              MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
            End If
          End If
        End If


      End With
      '-------------------------------------------------------------------------------------------------
      'Now that the screen is loaded and values set from the database fields - we turn off the
      'Suppress events switch so that all subsequent screen events are processed
      '-------------------------------------------------------------------------------------------------
      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
      ' The values just loaded are not user edits, so the screen is not treated as changed.
      Me.IsDirty = False
      '-------------------------------------------------------------------------------------------------
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

#End Region

#Region "PreSave"

    ''' <summary>
    ''' Returns True only when no errors were collected. The errors are shown together, one per
    ''' line.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

      With _cfg.Fields

        '==============================================================================================================
        'ERROR CHECKING - return a List of Strings for any errors encountered
        '==============================================================================================================
        Dim errors As New List(Of String)

        If errors.Count > 0 Then
          'User Message -
          MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors))
        End If

        Return errors.Count = 0
      End With

    End Function

#End Region

#Region "Save"
    Public Function Main_Save() As Boolean


      With _cfg.Fields
        ' ProcResult contains all data returned from the called procedure
        Dim procResult As GALROREN.Common.DAL.Framework.ProcResult = APSV.DataLayer.StockLocation_DeliveryPalletParentStockLocationID.Execute(.ParentStockLocationNameTextBox.Value, .StockLocationID)
        If procResult.Success Then
          '------------------------------------------
          .StockLocationID = procResult.ReturnValue
          '------------------------------------------
          Me.IsDirty = False

        Else
          ' Only non-validation failures are logged, but every failure shows its message to the
          ' user.
          If procResult.IsNotValidation Then
            MainForm.LogScreenProcResultError(procResult)
          End If
          '-----------------------------------------------------------------------------------------------------------------
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage)

        End If

        ' Recorded whether or not the save succeeded, so a row-version conflict is visible to the
        ' caller.
        _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

        Return procResult.Success
      End With

    End Function

#End Region

  End Class
End Namespace
