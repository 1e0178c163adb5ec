' Drives the asset service item file editor dialog: Initialise creates the Fields, CustomMethods,
' DataBinder, BusinessLogic, Controller and View components in that order, each given this
' configuration so they share its state, and the Controller then wires control events to
' BusinessLogic handlers. ShowScreen drops cached data and clears the grid, then Refresh reloads
' the item through the DataBinder when needed and refreshes grids, permissions, subtitle and
' state. The DataBinder loads the single item row and its file rows, and merges rows whose delete
' failed on a previous save back into the grid. Grid_Save deletes rows flagged as deleted and
' collects failures into the grid's error data for the next refresh. Errors call SetAbortAndClose
' and report a critical screen error.
Imports GALROREN.Common
Imports GALROREN.Common.Controls
Imports GALROREN.Common.Forms
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DataAPI
Imports GALROREN.Common.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Security
Imports GALROREN.Common.Extensions
Imports Telerik.WinControls.Data
Imports Telerik.WinControls.UI
Imports GALROREN.Common.DAL.Silos.AssetServiceFile
Namespace AssetServiceItem_File.Editor
''' <summary>
''' +++++++++++++++++++++++
''' GenScreens:AssetServiceItem_File.Editor - EDITOR Configuration
'''
'''
''' +++++++++++++++++++++++
''' </summary>
''' <remarks></remarks>
Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration


  ''' <summary>
  ''' Screen components are created only when still Nothing, so calling Initialise again reuses the
  ''' same instances instead of building new ones.
  ''' </summary>
  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods


  ''' <summary>
  ''' Assigned by casting the parameters passed to Initialise; RefreshControls copies its
  ''' AssetServiceItemID into Fields on the first load.
  ''' </summary>
  Property SpawnParameters As SpawnParameters
  Friend Property CustomMethodResult As ICustomMethodResult
  Friend Property IsCloseOnSave As Boolean = True
  Friend Property IsResetOnSave As Boolean = False


#Region "Helpers"
  ''' <summary>
  ''' Declared without an As clause, so it is typed Object and calls made through it, such as
  ''' ActiveControl or GetNextControl, are late-bound on the dialog form.
  ''' </summary>
  Friend ReadOnly Property Screen
    Get
      Return DialogForm
    End Get
  End Property

  Friend ReadOnly Property BusinessLogic As BusinessLogic
    Get
      Return _businessLogic
    End Get
  End Property

  Friend ReadOnly Property DataBinder As DataBinder
    Get
      Return _dataBinder
    End Get
  End Property

  Friend ReadOnly Property Fields As Fields
    Get
      Return CType(_fields, Fields)
    End Get
  End Property

  ''' <summary>
  ''' Matches on the control's Name, so it is True only when the focused control carries exactly the
  ''' name "CancelButton".
  ''' </summary>
  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      Return (Screen.ActiveControl.Name = "CancelButton")
    End Get
  End Property

  Friend ReadOnly Property CustomMethods As CustomMethods
    Get
      Return _customMethods
    End Get
  End Property

#End Region

#Region "Overrides"

  Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

    ' The parameters are cast to this screen's own SpawnParameters type so later code can read
    ' AssetServiceItemID from them.
    Me.SpawnParameters = CType(spawnParameters, Screens.AssetServiceItem_File.Editor.SpawnParameters)
    ' Resetting IsInitialised makes the next Refresh reload data and rebuild the key values in
    ' Fields; ClearAbortAndClose then drops any abort flag left from an earlier run so the Finally
    ' block below does not report a stale error.
    IsInitialised = False

    '------ INITIALISE CONFIGURATION PROPERTIES ------

    ClearAbortAndClose()

    ' Fixed dialog size, plus the screen name and the title shown for this editor.
    DialogWidth = 720
    DialogHeight = 505
    ScreenName = "AssetServiceItem_File.Editor"
    ScreenTitle = "Asset Processing Images"

    'If user has Access Denied permissions on any security groups associated to this screen
    '    then abort loading the screen
    If WFSV.CurrentUser.SecurityContext.GetPermissionType("Asset Processing", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
      ' Passes log text, the user message and the calling method's name; the Exit Sub that follows
      ' means no screen components are created for a denied user.
      AccessDenied(
         String.Format("User has Access Denied permission for {0} Security Group", "Asset Processing"),
         "You do not have permission to access to this screen",
         "Initialise")
      Exit Sub
    End If

    Try

      '------ INITIALISE SCREEN COMPONENT INSTANCES ------

      If _fields Is Nothing Then _fields = New Fields(Me)
      ' Order matters: the Controller constructor reads config.Fields and config.BusinessLogic to
      ' attach its handlers, so both must exist before it is built.
      If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)

      '------ ADDITIONAL INITIALISATION ------

      _customMethods.Initialise()


    Catch ex As ScreenDataException
      ' Screen data failures pass on their parameter text and user message; any other exception
      ' goes through the single-argument overload.
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

    Catch ex As Exception
      SetAbortAndClose(ex)

    Finally
      If IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me)
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Only the three buttons are handled here; the grid's permissions are applied at the end of
  ''' Refresh_Grid.
  ''' </summary>
  Public Overrides Sub ApplyInitialPermissions()
    With Fields
      .Main_AddVideoButton.ControlPermissions.ApplyPermissionType()
      .Main_AddPhotoButton.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  Public Overrides Sub ShowScreen()

    ' The cached item and grid data are dropped with events suppressed before Refresh, so each
    ' showing starts from an empty grid and a fresh load.
    WFSV.IsSuppressEvents = True
    SCREENDATA.CacheItem = Nothing
    Grid_DATA.CacheItem = Nothing
    Me.Fields.Grid.Clear()
    WFSV.IsSuppressEvents = False

    Refresh()
    ' WinForms clicks the AcceptButton when Enter is pressed, so Enter triggers the save button.
    CType(Me.DialogForm, System.Windows.Forms.Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl
    _dataBinder.SetControlInitialValues()

    ' Set only after the first Refresh, so during that Refresh the Not IsInitialised test forces
    ' RefreshControls to reset Fields from the spawn parameters.
    IsInitialised = True

  End Sub

  Public Overrides Sub Refresh()

    Try

      '   get new data is not initialised or screen is dirty
      If Not (IsInitialised) OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
        ' Data is reloaded on the first showing, when the binder is dirty, or when the cached
        ' screen data is no longer valid; otherwise the cached item is kept.
        _dataBinder.RefreshControls()
      End If

      '  if the data bind is successful
      IsContentShowing = True

      If IsContentShowing Then
          ' Nothing is passed for sender and event arguments because the grid refresh is called
          ' directly rather than from an event.
          _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
      End If


      ' Exit Try skips the permission, header and menu steps once loading has set the abort flag;
      ' the Finally block still runs.
      If IsAbortAndClose Then Exit Try

      ' Control permissions are evaluated for the Screen interaction type.
      _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)


      '------------------------------------------------------------------------------------------------
      ' REFRESH HEADER TEXT AND MENUS
      '------------------------------------------------------------------------------------------------

      Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
      _businessLogic.RefreshState()

      SelectInitialControl()

      ' Main menu items are refreshed only when the application asks for menu counts to be
      ' refreshed.
      If APSV.IsRefreshMenuCount Then
        MainForm.RefreshMenuItems()
      End If

    Catch ex As ScreenDataException
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

    Catch ex As Exception
      SetAbortAndClose(ex)

    Finally
      ' Unlike Initialise, a critical error is reported here only when the abort is not a
      ' validation failure.
      If IsAbortAndClose AndAlso IsNotValidation Then
        MainForm.ScreenCriticalError(Me)
      End If
    End Try

  End Sub

  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen()
  End Function

  ''' <summary>
  ''' Key handling is forwarded unchanged to BusinessLogic.
  ''' </summary>
  Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
    BusinessLogic.KeyDown(key)
  End Sub

  Public Overrides Sub SelectInitialControl()

    ' With no initial control set, focus stays where it is; otherwise the control is both focused
    ' and selected.
    If InitialControl Is Nothing Then Exit Sub
    InitialControl.Focus()
    InitialControl.Select()

  End Sub

#End Region

#Region "Control Navigation"

  ''' <summary>
  ''' Walks the tab order and recursively skips controls whose TabStop is False; currentIndex counts
  ''' the calls, so with the default limit of 50 the 51st consecutive call returns Nothing. Nothing
  ''' is also returned when the form has no further control in that direction, since
  ''' Control.GetNextControl does not wrap.
  ''' </summary>
  Friend Function GetNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As System.Windows.Forms.Control

    currentIndex += 1
    If currentIndex > limit Then Return Nothing

    Dim nextControl As System.Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

    If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
      Return GetNextControl(nextControl, isForward, currentIndex, limit)
    End If

    Return nextControl

  End Function

  Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
    ' Unlike GetNextControl, this moves focus itself, visits only tab stops, enters nested
    ' containers and wraps past the last control back to the first.
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

#End Region

End Class

#Region "State Structure"

''' <summary>
''' records form state e.g. Add / Edit / Clone etc.
''' </summary>
''' <remarks></remarks>
Public Structure State

  ''' <summary>
  ''' Flags are set only through the constructor, so a State cannot change after creation; a default
  ''' State has both Add and Edit False.
  ''' </summary>
  Private _Add As Boolean
  Public ReadOnly Property Add As Boolean
    Get
      Return _Add
    End Get
  End Property

  Private _Edit As Boolean
  Public ReadOnly Property Edit As Boolean
    Get
      Return _Edit
    End Get
  End Property

  Public Sub New(ByVal [Add] As Boolean, ByVal [Edit] As Boolean)
    _Add = [Add]
    _Edit = [Edit]
  End Sub

End Structure

#End Region

#Region " CONTROLLER "

''' <summary>
''' Has only a constructor; because Initialise builds the Controller once, the click and grid
''' handlers are not attached a second time when the screen is re-initialised.
''' </summary>
Public Class Controller

  Public Sub New(ByVal config As Configuration)
    With config

      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

      AddHandler .Fields.Main_AddVideoButton.Click, AddressOf .BusinessLogic.MAIN_ADDVIDEOBUTTON_Click
      AddHandler .Fields.Main_AddPhotoButton.Click, AddressOf .BusinessLogic.MAIN_ADDPHOTOBUTTON_Click
      AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
      AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
      AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
      AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
      AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
    End With
  End Sub

End Class

#End Region

#Region " DATA BINDER "

''' <summary>
''' Loads the item and its file rows from the data layer into Fields and the grid, and sends grid
''' deletions back on save.
''' </summary>
Public Class DataBinder


#Region " Privates "

  ''' <summary>
  ''' Cleared on construction and after each RefreshControls; Refresh reloads data while it is True.
  ''' </summary>
  Public Property IsDirty As Boolean = False
  Private ReadOnly _cfg As Configuration

#End Region

  Public Sub New(ByVal configuration As Configuration)
    _cfg = configuration
    IsDirty = False
  End Sub


#Region " Load Data Sources from Database "

  ''' <summary>
  ''' With an item ID, a failed fetch or a result that is not exactly one row raises
  ''' ScreenDataException, with different flags for the two cases; without an ID the cached item is
  ''' cleared.
  ''' </summary>
  Private Sub LoadScreenData()
    With _cfg.Fields

      If .AssetServiceItemID.HasValue Then
        Dim cacheItem As GALROREN.Common.DAL.Framework.CacheItem = APSV.DataLayer.AssetServiceItem.Get(.AssetServiceItemID)
        If Not cacheItem.Success Then
          Throw New ScreenDataException(cacheItem, False, False)
        End If
        If Not cacheItem.IsSingleRow Then
          Throw New ScreenDataException(cacheItem, True, False)
        End If
        SCREENDATA.CacheItem = cacheItem
      Else
        SCREENDATA.CacheItem = Nothing
      End If

    End With
  End Sub

#End Region

#Region " Refresh Controls "

  Sub RefreshControls()
    With _cfg.Fields

      WFSV.IsSuppressEvents = True

      ' Only the first load clears the key values and takes the item ID from the spawn parameters;
      ' later refreshes reuse the ID already in Fields.
      If Not _cfg.IsInitialised Then
        .AssetServiceItemFullName = Nothing
        .AssetServiceItemID = Nothing
        .ClientID = Nothing
        .SourceFilePath = Nothing
        .AssetServiceItemID = _cfg.SpawnParameters.AssetServiceItemID
      End If

      '----------------------------------------------------
      ' Load Screen Data
      '----------------------------------------------------
      Try
        ' Event suppression is switched back off before the exception is rethrown, so a failed
        ' load does not leave events suppressed.
        LoadScreenData()
      Catch
        WFSV.IsSuppressEvents = False
        Throw
      End Try

      If _cfg.IsAbortAndClose Then
        WFSV.IsSuppressEvents = False
        Exit Sub
      End If

      '----------------------------------------------------
      ' Bind Main Screen Data
      '----------------------------------------------------

      If .AssetServiceItemID.HasValue Then
        ' The name and client are read only when an ID exists; without one they keep the Nothing
        ' set on the first load.
        .AssetServiceItemFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.ASSETSERVICEITEMFULLNAME, True)
      End If
      If .AssetServiceItemID.HasValue Then
        .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.CLIENTID, True)
      End If


      WFSV.IsSuppressEvents = False

      IsDirty = False

    End With

  End Sub
#End Region

#Region " Set Control Initial Values "

  ''' <summary>
  ''' Called from ShowScreen after Refresh, but sets no values.
  ''' </summary>
  Sub SetControlInitialValues()

  End Sub

#End Region

#Region " REFRESH_GRID_MAININFO "

  ''' <summary>
  ''' Requests the file rows for the current item and adds five bookkeeping columns whose defaults
  ''' mark every loaded row valid, not deleted, unchanged and error-free with empty error text.
  ''' </summary>
  Public Sub Refresh_Grid()
    With _cfg.Fields
      Try
        If .AssetServiceItemID.HasValue Then

          Grid_DATA.CacheItem = APSV.DataLayer.AssetServiceFile.Get(.AssetServiceItemID)

          If Not Grid_DATA.CacheItem.Success Then
            Throw New ScreenDataException(Grid_DATA.CacheItem)
          End If
          '   load listn into a data table and set to grid
          .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.AccessGranted

          Dim dt As DataTable = Grid_DATA.CacheItem.Data

          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          ' ErrorData holds copies of rows whose delete failed in Grid_Save; they are merged back
          ' here so the user sees the error text.
          If .Grid.ErrorData IsNot Nothing Then

            ' Keep track of all error data rows that cannot be displayed on the grid as the context record no longer occurs in the returned data
            '   (e.g. item has been edited and updated by another user and so no longer matches the grid filter criteria. So the updated record no longer exists in the returned data.)
            Dim failedErrorRows As New List(Of String)

            ' For each error data row, try to find the corresponding row in the grid data, if not found, add it to the dataset,
            '   otherwise update the data row values with the latest error information from the cached error data row
            For Each errorRow As DataRow In .Grid.ErrorData.Rows

              Dim ServiceID As Nullable(Of Integer) = errorRow.Field(Of Nullable(Of Integer))(Fields.Grid_Columns.AssetServiceFileID.ColumnName)
              ' Error rows with a file ID replace the matching fresh row; rows without an ID have
              ' nothing to match and are inserted at the top of the grid.
              If ServiceID.HasValue Then
                Dim rows = From row In dt.Rows
                           Select gridRow = CType(row, DataRow)
                           Where gridRow.Field(Of Nullable(Of Integer))(Fields.Grid_Columns.AssetServiceFileID.ColumnName) = ServiceID
                           Select gridRow

                ' If the cached error row no longer occurs in the data table, add it to the list of rows for which error information cannot be displayed.
                '   Otherwise update the row's errorflag and errortext, from the summary error data.
                If Not rows.Any() Then
                  Dim ErrText = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  failedErrorRows.Add(
                    String.Format(
                      "{0}: {1}{2}{3}",
                    Fields.Grid_Columns.AssetServiceFileID.ColumnName,
                      ServiceID, vbNewLine,
                      If(ErrText.Substring(ErrText.IndexOf("*"c)) & vbNewLine, "")))
                Else
                  Dim row = rows.ElementAtOrDefault(0)

                  ' The whole ItemArray is overwritten, so every value of the cached error row,
                  ' including its error flag and text, replaces the fresh database values.
                  dt.Rows(dt.Rows.IndexOf(row)).ItemArray = errorRow.ItemArray

                End If

              Else
                Dim dr As DataRow = dt.NewRow

                dr.ItemArray = errorRow.ItemArray

                dt.Rows.InsertAt(dr, 0)

              End If

            Next

            ' If any error rows could not be displayed on the grid, then show a message to that effect
            If failedErrorRows.Count > 0 Then
              MessageBoxHelper.ShowOK(
                String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, failedErrorRows.ToArray)), False)
            End If

            ' The error button column is read-only when at least one error row reached the grid
            ' and hidden otherwise. Example: 3 error rows with 1 unmatched gives ReadOnly; 3 rows
            ' with all 3 unmatched gives AccessDenied.
            If .Grid.ErrorData.Rows.Count > failedErrorRows.Count Then
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]
            Else
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
            End If

            ' Marking the grid dirty makes the next Grid_Save try the merged rows again.
            .Grid.IsDirty = True

          Else

            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
            .Grid.IsDirty = False

          End If

          ' Cleared after the merge so each set of error rows is merged into the grid only once.
          .Grid.ErrorData = Nothing

          .Grid.RefreshGrid(dt)

          .Grid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessGranted
        Else
          ' Without an item ID no file rows are loaded and the grid is denied.
          .Grid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
        End If

        .Grid.ControlPermissions.ApplyPermissionType()

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End With

  End Sub

#End Region

#Region "Get Screen SubTitle"

  ''' <summary>
  ''' Returns the item's full name; this is Nothing when the screen has no item ID.
  ''' </summary>
  Function GetScreenSubTitle() As String
    With _cfg.Fields

      Return .AssetServiceItemFullName

    End With
  End Function

#End Region

#Region "Grid Save"

  ''' <summary>
  ''' Only deletions are sent to the data layer here. Rows whose IsDeleted is Nothing count as not
  ''' deleted. A failed delete logs non-validation errors, sets the row's error text and flag, and
  ''' copies the row into ErrorData, which is created on the first failure as an empty clone of the
  ''' grid's schema. The result comes from Grid.IsSuccess after the error and success counts have
  ''' been updated.
  ''' </summary>
  Public Function Grid_Save() As Boolean
    With _cfg.Fields
      If .Grid.IsDirty Then
        .Grid.ResetCounts()
        For Each deletedRow In .Grid.Data.AsEnumerable().Where(Function(row) row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault()).Select(Function(row) row)
          Dim result As ProcResult = APSV.DataLayer.AssetServiceFile.Delete(
            deletedRow.Field(Of Integer?)(GALROREN.Common.DAL.Silos.AssetServiceFile.Fields.ASSETSERVICEFILEID),
            Nothing)
          If Not result.Success Then
            If result.IsNotValidation Then
              MainForm.LogScreenProcResultError(result)
            End If

            deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))

            deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

            If .Grid.ErrorData Is Nothing Then
              .Grid.ErrorData = .Grid.Data.Clone
            End If

            ' ImportRow copies the row with its new error values, so the copy keeps them after the
            ' grid data is reloaded.
            .Grid.ErrorData.ImportRow(deletedRow)

            .Grid.ErrorCount += 1
          Else
            .Grid.SuccessCount += 1
          End If

        Next

      End If

      Return .Grid.IsSuccess

    End With
  End Function

#End Region

End Class
#End Region

End Namespace
