' Fills and saves the move-stock-cage editor. RefreshControls copies values from the shared
' SCREENDATA cache item into the controls of the configuration's Fields object. Main_PreSave
' gathers validation messages, and Main_Save sends the parent name and the stock location ID to
' the data layer. All three work on the Configuration given to the constructor, and cache reads
' happen only when Fields.StockLocationID has a value.
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.WinForms.Controls.Grid
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers

Namespace StockLocation_MoveStockCage.Editor

    Public Class DataBinder

        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Cleared on construction, after each completed refresh and after a successful save.
        ''' </summary>
        Public Property IsDirty As Boolean

#Region "Construction Methods"

        Public Sub New(ByVal configuration As Configuration)

            IsDirty = False
            _cfg = configuration
            IsDirty = False

        End Sub

#End Region

#Region "Refresh Methods"

        Private Sub LoadScreenData()

        End Sub

        Public Sub RefreshControls()

            With _cfg.Fields

                ' Keeps the value changes below from raising control events; the abort exit also
                ' turns this back off.
                WFSV.IsSuppressEvents = True

                'setup defaults

                If Not _cfg.IsInitialised Then
                    ' non reload defaults
                    .StockLocationID = Nothing
                    .StockLocationTypeName = Nothing
                    .ParentStockLocationNameTextBox.Value = Nothing
                    .StockLocationNameTextBox.Value = Nothing
                    .CurrentHandlingUnitStockLocationNameTextBox.Value = Nothing
                    .CurrentLocationNameTextBox.Value = Nothing
                    .CurrentStockLocationStockLocationNameTextBox.Value = Nothing
                End If

                LoadScreenData()

                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                'label field properties
                If .StockLocationID.HasValue Then
                    ' Each cache read is guarded by StockLocationID, so SCREENDATA is only read
                    ' for an existing location.
                    .StockLocationTypeName = SCREENDATA.CacheItem.GetSingleValue(Of String)(StockLocation_SimpleList.Fields.StockLocationTypeName, True)
                End If

                'set control values
                If .StockLocationID.HasValue Then
                    .ParentStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(StockLocation_SimpleList.Fields.ParentStockLocationName, True)
                End If
                If .StockLocationID.HasValue Then
                    .StockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(StockLocation_SimpleList.Fields.StockLocationName, True)
                End If

                'set default values
                If Not .StockLocationID.HasValue AndAlso Not _cfg.IsInitialised Then
                    .StockLocationNameTextBox.Value = _cfg.SpawnParameters.StockLocationName
                End If

                ' With events suppressed, the Validated handler is called directly to do the
                ' lookup that a user's entry would trigger, and any message it returns is shown.
                If Not .StockLocationID.HasValue AndAlso
                    .StockLocationNameTextBox.Value IsNot Nothing Then
                    'fires control events to set control values and field visibility
                    _cfg.CustomMethodResult =
                           _cfg.CustomMethods.StockLocationNameTextBox_Validated(.StockLocationNameTextBox, Nothing)
                    If _cfg.CustomMethodResult.HasMessage Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                End If

                WFSV.IsSuppressEvents = False
                ' Reset last so the values written during the refresh are not counted as unsaved
                ' changes.
                IsDirty = False
            End With 'Fields

        End Sub

        Public Sub SetControlInitialValues()
        End Sub

#End Region

        ''' <summary>
        ''' Shows any collected messages joined by line breaks and returns True only when the list
        ''' is empty.
        ''' </summary>
        Public Function Main_PreSave() As Boolean

            With _cfg.Fields
                Dim ValidationList = New List(Of String)

                If ValidationList.Count > 0 Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, ValidationList), False)
                End If

                Return ValidationList.Count = 0

            End With
        End Function

        Public Function Main_Save() As Boolean

            With _cfg.Fields

                ' The parent is passed by name, not ID; StockLocationID is nullable and goes to
                ' the procedure as it stands.
                Dim saveResult As ProcResult =
                        APSV.DataLayer.StockLocation_StockCageParentStockLocationID.Execute(
                        CStr(.ParentStockLocationNameTextBox.Value),
                        .StockLocationID)

                If saveResult.Success Then
                    ' The procedure's return value becomes the current ID, so a later save targets
                    ' that location.
                    .StockLocationID = saveResult.ReturnValue
                    IsDirty = False
                Else
                    ' Only non-validation failures are logged, but every failure shows the user
                    ' message.
                    If saveResult.IsNotValidation Then
                        MainForm.LogScreenProcResultError(saveResult, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocation_MoveStockCage\StockLocation_MoveStockCage.Editor\DataBinder.vb", NameOf(Main_Save))
                    End If
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(saveResult.UserErrorMessage(Nothing, Nothing), False)
                End If

                ' Copied after every save attempt, whether it succeeded or not.
                _cfg.HasRowVersionValidation = saveResult.HasRowVersionValidation

                Return saveResult.Success
            End With
        End Function

    End Class

End Namespace
