' Drives the client invoice query detail screen: keyboard shortcuts, the attached-file grid, the
' file drop list, saving and cancelling, and downloading stored files. Every handler works through
' the shared configuration object, which supplies the fields, the data binder and the screen. Grid
' edits and file drops set dirty flags. Main_RefreshControlPermissions reads those flags to put
' the main form into or out of modal mode and to enable Save and Cancel. Save writes the grid and
' then the file list through the data binder and refreshes. Cancel either closes a screen that has
' no query ID or reloads the existing record.
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers

Namespace ClientInvoiceQuery.Details
Public Class BusinessLogic

  ''' <summary>
  ''' Shared screen configuration, set once in the constructor; every method reads fields, data
  ''' binder and abort state through it.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

#Region "Properties"

  Private _currentState As State
  Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property

#End Region

  ''' <summary>
  ''' Opens the client invoice detail screen for the invoice this query belongs to, flagged as
  ''' opened from the query tab.
  ''' </summary>
  Public Sub EDITCLIENTINVOICEBUTTON_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(ClientInvoice.Details.Configuration),
                                                        New ClientInvoice.Details.SpawnParameters With {.ClientInvoiceID = _cfg.Fields.ClientInvoiceID,
                                                                                                        .IsClientInvoiceQueryTab = True})
    End With


  End Sub

  ''' <summary>
  ''' Handles screen shortcuts: F7 and F8 move focus in opposite directions according to the flag
  ''' passed, F12 and F11 focus Save and Cancel, and Alt+S and Alt+C run them. Save and Cancel only
  ''' act on the "Main" tab, and the Alt shortcuts also need the button to be Enabled.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)
    Try
      With _cfg
        Select Case e.KeyCode
          Case Keys.F7
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
          Case Keys.F8
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
          Case Keys.F12
            If .Fields.Tabs.SelectedTab = "Main" Then
              _cfg.Fields.MainSaveButton.Select()
            End If
          Case Keys.S
            If e.Alt Then
              If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                If .Fields.Tabs.SelectedTab = "Main" Then
                  ' Focus moves to the button before the click handler runs, so the control being
                  ' edited loses focus first.
                  _cfg.Fields.MainSaveButton.Select()
                  .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                End If
              End If
            End If
          Case Keys.F11
            If .Fields.Tabs.SelectedTab = "Main" Then
              _cfg.Fields.MainCancelButton.Select()
            End If
          Case Keys.C
            If e.Alt Then
              If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                If .Fields.Tabs.SelectedTab = "Main" Then
                  _cfg.Fields.MainCancelButton.Select()
                  .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                End If
              End If
            End If
        End Select
      End With
    Catch csex As ScreenDataException
      ' Any exception marks the screen for abort; the Finally block then reports the critical
      ' error through the main form.
      _cfg.SetAbortAndClose(csex, csex.Message, csex.ParameterText, csex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Initialises the file grid on first use. It reloads the data when the configuration is not yet
  ''' initialised, the grid has unsaved edits, or the cached grid data is no longer valid.
  ''' </summary>
  Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)


    If Not _cfg.Fields.ClientInvoiceQueryFileGrid.IsInitialised Then
      _cfg.Fields.ClientInvoiceQueryFileGrid.Initialise()
    End If
    If Not _cfg.IsInitialised OrElse _cfg.Fields.ClientInvoiceQueryFileGrid.IsDirty OrElse Not ClientInvoiceQueryFileGrid_DATA.IsValid() Then
      _cfg.DataBinder.Refresh_ClientInvoiceQueryFileGrid()
      _cfg.Fields.ClientInvoiceQueryFileGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
    End If

  End Sub

  Public Sub ClientInvoiceQueryFileGrid_GridChanged(sender As Object, row As GridRow)


    ' A null row skips the ISVALID update, but permissions are still refreshed.
    If row IsNot Nothing Then
      row.Value(Fields.ClientInvoiceQueryFileGrid_Columns.COLUMN_ISVALID) = ClientInvoiceQueryFileGrid_RowIsValid(row)
    End If

    ' Passing Grid as the interaction type means a modal switch locks the text boxes and file list
    ' but leaves the grid itself editable.
    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Grid, _cfg.Fields.ClientInvoiceQueryFileGrid.Name)

  End Sub

  Public Sub ClientInvoiceQueryFileGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

    With _cfg.Fields

      Select Case buttonName

        ' Download errors returned as a result are shown to the user; thrown exceptions are only
        ' logged, so the screen stays open.
        Case "CLIENTINVOICEQUERYFILEGRID_DOWNLOADFILEBUTTON"
          Try
            Dim result As GALROREN.Common.Structures.ICustomMethodResult = _cfg.BusinessLogic.ClientInvoiceQueryFileGrid_DownloadFileButton_Action(row)
            If result.HasMessage Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserMessage)
          Catch ex As Exception
            MainForm.LogCustomMethodException(ex)
          End Try

        Case "CLIENTINVOICEQUERYFILEGRID_VIEWFILEBUTTON"
          MainFormHelpers.ViewItem(row.Value(Fields.ClientInvoiceQueryFileGrid_Columns.FileRefID))

        Case "CLIENTINVOICEQUERYFILEGRID_DELETEBUTTON"

          ' A saved row with no ClientInvoiceQueryFileID cannot be matched to a database record,
          ' so the delete is refused.
          If Not .ClientInvoiceQueryFileGrid.CurrentRow(False).IsAdded AndAlso .ClientInvoiceQueryFileGrid.CurrentRow(False).Value(Fields.ClientInvoiceQueryFileGrid_Columns.ClientInvoiceQueryFileID) Is Nothing Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
            Exit Sub
          End If
          ' Rows with no database ID are unsaved additions and are removed outright. Saved rows
          ' only toggle ISDELETED, so pressing Delete twice restores the row.
          If .ClientInvoiceQueryFileGrid.CurrentRow(False).Value(Fields.ClientInvoiceQueryFileGrid_Columns.ClientInvoiceQueryFileID) Is Nothing OrElse
            .ClientInvoiceQueryFileGrid.CurrentRow(False).Value(Fields.ClientInvoiceQueryFileGrid_Columns.ClientInvoiceQueryFileID) Is DBNull.Value Then
            ' User action can delete the row.
            .ClientInvoiceQueryFileGrid.DeleteCurrentRow()
          Else
            ' User action can change for IsDeleted for this row.
            .ClientInvoiceQueryFileGrid.CurrentRow(False).Value(Fields.ClientInvoiceQueryFileGrid_Columns.COLUMN_ISDELETED) = Not .ClientInvoiceQueryFileGrid.CurrentRow(False).Value(Fields.ClientInvoiceQueryFileGrid_Columns.COLUMN_ISDELETED)
          End If
          ' Marking the grid dirty and calling GridChanged recomputes the row's ISVALID. It also
          ' refreshes permissions, which puts the form into modal mode.
          .ClientInvoiceQueryFileGrid.RepaintCurrentRow()
          .ClientInvoiceQueryFileGrid.IsDirty = True
          ClientInvoiceQueryFileGrid_GridChanged(.ClientInvoiceQueryFileGrid, .ClientInvoiceQueryFileGrid.CurrentRow(False))

      End Select

    End With

  End Sub

  ''' <summary>
  ''' Only a click on the error-button column of a row whose ERRORFLAG is set shows that row's error
  ''' text. A fallback message appears when the text is empty.
  ''' </summary>
  Friend Sub ClientInvoiceQueryFileGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)

    With _cfg.Fields


      If column.Equals(Fields.ClientInvoiceQueryFileGrid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.ClientInvoiceQueryFileGrid_Columns.COLUMN_ERRORFLAG) Then
        If row.Value(Fields.ClientInvoiceQueryFileGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(row.Value(Fields.ClientInvoiceQueryFileGrid_Columns.COLUMN_ERRORTEXT))
        Else
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved")
        End If
      End If

    End With

  End Sub

  ''' <summary>
  ''' A double-click acts as the view-file button. It fires when that button is Enabled, or when it
  ''' is Read-only, not a data action and not modal.
  ''' </summary>
  Friend Sub ClientInvoiceQueryFileGrid_RowDoubleClick(sender As Object, row As GridRow)
    With _cfg.Fields

      If Fields.ClientInvoiceQueryFileGrid_Columns.ViewFileButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled OrElse
         (Fields.ClientInvoiceQueryFileGrid_Columns.ViewFileButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read AndAlso Not Fields.ClientInvoiceQueryFileGrid_Columns.ViewFileButton.IsDataAction AndAlso Not Fields.ClientInvoiceQueryFileGrid_Columns.ViewFileButton.ControlPermissions.IsModal) Then
        ' The first condition is for special case where a control is always allowed to be activated when it is enabled.

      ClientInvoiceQueryFileGrid_ButtonClick(sender, "CLIENTINVOICEQUERYFILEGRID_VIEWFILEBUTTON", row)
      End If

    End With


  End Sub

  ''' <summary>
  ''' Dropping files only marks the binder dirty. The Button interaction type then locks the grid
  ''' while the form is modal, leaving the file list editable.
  ''' </summary>
  Public Sub FileListBox_DragDrop(sender As Object, e As EventArgs)
    Try

      With _cfg.Fields

        _cfg.DataBinder.IsDirty = True

      End With

      Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Button)
    Catch csex As ScreenDataException
      _cfg.SetAbortAndClose(csex, csex.Message, csex.ParameterText, csex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub


  ''' <summary>
  ''' Works out modal mode from the data binder and grid dirty flags and validity from the grid. For
  ''' example, if the grid is dirty with all rows valid, isModal is True and Save becomes Enabled.
  ''' If it is dirty with one invalid row, Save stays Disabled while Cancel is Enabled.
  ''' </summary>
  Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)

    ' Static local kept per instance and starting False. The heavy permission block therefore runs
    ' only when modal mode actually changes, not on a first call that is non-modal.
    Static _appIsModal As Boolean
    Dim modalPermissionType As RalnoRo.WinForms.Security.PermissionType
    Dim formStatePermissionType As RalnoRo.WinForms.Security.PermissionType
    Dim isModal As Boolean
    With _cfg.Fields

      isModal = _cfg.DataBinder.IsDirty

      If _cfg.Fields.ClientInvoiceQueryFileGrid.IsDirty Then
        isModal = True
      End If

      Dim isValid As Boolean = True
      If Not ClientInvoiceQueryFileGrid_IsValid() Then
        isValid = False
      End If

      ' Stops flickering during the save of new record using button.
      ' Modal form has its own button clicks to satisfy save. So only refresh the permissions when the flag changes.
      If isModal <> _appIsModal Then
        _appIsModal = isModal

        RalnoRo.WinForms.Base.App.MainForm.IsModal = isModal
        ' In modal mode, other windows and menus drop to Read and the edit-invoice button is
        ' Disabled. Leaving modal mode restores them all to Enabled.
        If isModal Then
          modalPermissionType = RalnoRo.WinForms.Security.PermissionType.Read
          formStatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
        Else
          modalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
          formStatePermissionType = modalPermissionType
        End If

        RalnoRo.WinForms.Base.App.MainForm.SetNonActiveWindows(modalPermissionType)

        RalnoRo.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
        RalnoRo.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType
        .EditClientInvoiceButton.ControlPermissions.ModalPermissionType = formStatePermissionType


        ' Controls the user is interacting with are left alone: a grid change locks the inputs, a
        ' button or drop locks the grid, and Other sets everything.
        If userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.Grid Then
          .QueryByTextTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
          .QueryClosedByUserDisplayNameTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
          .QueryClosedNotesTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
          .QueryNotesTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
          .FileListBox.ControlPermissions.ModalPermissionType = modalPermissionType
        ElseIf userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.Button Then
          .ClientInvoiceQueryFileGrid.ControlPermissions.ModalPermissionType = modalPermissionType
        ElseIf userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.Other Then
          .ClientInvoiceQueryFileGrid.ControlPermissions.ModalPermissionType = modalPermissionType
          .QueryByTextTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
          .QueryClosedByUserDisplayNameTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
          .QueryClosedNotesTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
          .QueryNotesTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
          .FileListBox.ControlPermissions.ModalPermissionType = modalPermissionType
        End If


        Fields.ClientInvoiceQueryFileGrid_Columns.DownloadFileButton.ControlPermissions.ModalPermissionType = modalPermissionType

        Fields.ClientInvoiceQueryFileGrid_Columns.ViewFileButton.ControlPermissions.ModalPermissionType = modalPermissionType

      End If

      If isModal AndAlso isValid Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
      End If

      ' Cancel stays available for a screen with no query ID, even when nothing is dirty, so the
      ' user can always close it.
      If isModal OrElse Not .ClientInvoiceQueryID.HasValue Then
        .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
      Else
        .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
      End If

      .ClientInvoiceQueryFileGrid.ApplyPermissionType()
    End With


  End Sub

#Region "Is Valid Checks"


  ''' <summary>
  ''' Treats a Disabled grid or one with no data as valid. Otherwise any row whose ISVALID is not
  ''' True makes the grid invalid. When no row is flagged but the grid is dirty, the current row
  ''' decides.
  ''' </summary>
  Public Function ClientInvoiceQueryFileGrid_IsValid() As Boolean
    Dim isValid As Boolean

    With _cfg.Fields

      If .ClientInvoiceQueryFileGrid.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled OrElse
         .ClientInvoiceQueryFileGrid.Data Is Nothing Then
        isValid = True
      Else

        ' Checks the stored ISVALID column set by GridChanged, not a fresh validation of each row.
        Dim hasInvalid As Boolean = .ClientInvoiceQueryFileGrid.Data.AsEnumerable.Any(Function(row) (Not row.Field(Of Boolean?)(Fields.ClientInvoiceQueryFileGrid_Columns.COLUMN_ISVALID.ColumnName)))

        If Not hasInvalid AndAlso .ClientInvoiceQueryFileGrid.IsDirty Then
          ' Last condition to check that the current processing row is valid - even if no errors.
          isValid = ClientInvoiceQueryFileGrid_RowIsValid(.ClientInvoiceQueryFileGrid.CurrentRow(True))
        Else
          isValid = Not hasInvalid
        End If
      End If
    End With
    ClientInvoiceQueryFileGrid_IsValid = isValid


  End Function

  ''' <summary>
  ''' A missing row counts as invalid, which also makes a dirty grid with no current row invalid.
  ''' Any existing row passes.
  ''' </summary>
  Public Function ClientInvoiceQueryFileGrid_RowIsValid(row As GridRow) As Boolean
    Dim isValid As Boolean

    With _cfg.Fields

      If row Is Nothing Then

        '' Make sure the row has been added before flagging ISVALID

        isValid = False
      Else
        isValid = True
        Dim IsDeleted As Boolean = CBool(row.ValidationValue(Fields.ClientInvoiceQueryFileGrid_Columns.COLUMN_ISDELETED))

      End If


    End With

    Return isValid
  End Function




#End Region

#Region "State Management"

  ''' <summary>
  ''' The state depends only on whether a ClientInvoiceQueryID exists, so an unsaved query and a
  ''' loaded one get different states.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields
      Return New State(Not .ClientInvoiceQueryID.HasValue,
                       .ClientInvoiceQueryID.HasValue)
    End With
  End Function

  ''' <summary>
  ''' Recomputes the screen state and reapplies state permissions. The edit-invoice button is reset,
  ''' then Disabled in the Add state, before the tab-level permissions are applied.
  ''' </summary>
  Public Sub RefreshState()

    Try
      With _cfg.Fields

        _currentState = GetState()

        .MainTab.ControlPermissions.ResetState()

        .EditClientInvoiceButton.ControlPermissions.ResetState()
        If _currentState.Add Then
          .EditClientInvoiceButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
        End If
        .EditClientInvoiceButton.ControlPermissions.ApplyPermissionType()

        .MainTab.ControlPermissions.ApplyPermissionType()

      End With
    Catch csex As ScreenDataException
      _cfg.SetAbortAndClose(csex, csex.Message, csex.ParameterText, csex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try


  End Sub

#End Region

#Region "Button Click"

#Region "Main Tab Buttons"

  ''' <summary>
  ''' Runs only while Save is Enabled, which Main_RefreshControlPermissions allows only when the
  ''' form is modal and the grid is valid.
  ''' </summary>
  Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
    ' gridOK stays True in this method, so the outcome depends on dataOK returned by the grid
    ' save.
    Dim gridOK As Boolean = True
    Dim dataOK As Boolean = True


    With _cfg.Fields
      If .MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then

        .UpdateErrorList.Clear()


        If gridOK Then
          If dataOK Then
            dataOK = _cfg.DataBinder.ClientInvoiceQueryFileGrid_Save()
          End If

          If .ClientInvoiceQueryFileGrid.HasError Then
            ' For example, an ErrorCount of 2 gives "2 record(s) could not be saved...". The
            ' message is cleared when no row failed.
            .ClientInvoiceQueryFileGrid.SaveErrorMessage = $"{ .ClientInvoiceQueryFileGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
          Else
            .ClientInvoiceQueryFileGrid.SaveErrorMessage = Nothing
          End If
        End If

        'Save main screen data
        _cfg.DataBinder.SaveFile(If(Not gridOK, False, dataOK))

        ' Full success reloads the whole screen. A failed grid save reloads only the grid and
        ' shows the saved error message, keeping the user's other input.
        If gridOK And dataOK Then

          _cfg.Refresh()

          'Unique screen routine here
          '****************************************************************
          'OK, so in this case we're hitting Save while on the main tab, so 
          'just refresh grids/panels archives etc...
          '****************************************************************

        ElseIf gridOK Then

          'Job has NOT been completed to 100%
          _cfg.DataBinder.Refresh_ClientInvoiceQueryFileGrid()

          If .ClientInvoiceQueryFileGrid.HasError Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(.ClientInvoiceQueryFileGrid.SaveErrorMessage)
          End If

        End If

        ' The file list's unbound items are cleared after every save attempt, whether or not it
        ' succeeded.
        ClearUnboundList()


      End If
    End With

  End Sub

  ''' <summary>
  ''' A screen that has no query ID is closed. An existing query resets the grid counters and
  ''' reloads its stored data, discarding edits.
  ''' </summary>
  Public Sub CancelButton_Click(sender As Object, e As EventArgs)

    With _cfg.Fields
      If Not .ClientInvoiceQueryID.HasValue Then
        ' The dirty flags are cleared and permissions refreshed before closing, so the main form
        ' leaves modal mode and other screens unlock.
        _cfg.DataBinder.IsDirty = False
        .ClientInvoiceQueryFileGrid.IsDirty = False
        Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Other)
        MainForm.CloseScreen(_cfg)
      Else
        .ClientInvoiceQueryFileGrid.ResetCounts()
        _cfg.Refresh()
      End If

      ClearUnboundList()
    End With


  End Sub

#End Region

#End Region

#Region "Validations"

  ''' <summary>
  ''' When the grid is invalid as focus leaves it, a blank new row is removed so it does not keep
  ''' the grid invalid.
  ''' </summary>
  Friend Sub ClientInvoiceQueryFileGrid_Leave(sender As Object, e As EventArgs)
    With _cfg.Fields
      If Not ClientInvoiceQueryFileGrid_IsValid() Then
        If .ClientInvoiceQueryFileGrid.CurrentRow(False) IsNot Nothing AndAlso .ClientInvoiceQueryFileGrid.CurrentRow(False).IsNewRow Then
          ' Unfortunately the programatically added row falls through to the leave event (not a problem for users).
          .ClientInvoiceQueryFileGrid.DeleteCurrentRow()
        End If
      End If

    End With

  End Sub

#End Region


#Region "Unbound List"
  ' This block is the default coding also - cannot believe that CS doesnt handle this by itself.

  Private Sub ClearUnboundList()
    ' Events are suppressed while the list is cleared, so clearing does not run change handlers
    ' that would mark the screen dirty.
    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
    _cfg.Fields.FileListBox.ClearUnbound()
    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
  End Sub

  ''' <summary>
  ''' Any previous drag-drop helper has its handlers removed before a new one is attached, so
  ''' repeated calls do not leave the old helper's handlers attached. The list then accepts multiple
  ''' dropped files and starts empty.
  ''' </summary>
  Public Sub InitialiseDragDrop()
    With _cfg.Fields

      If .DragDropHelper IsNot Nothing Then
        .DragDropHelper.RemoveHandlers()
        .DragDropHelper = Nothing
      End If

      .DragDropHelper = New RalnoRo.WinForms.Controls.ListBoxes.ListBoxDragDropHelper(.FileListBox)
      .FileListBox.AllowDrop = True
      ' Single or Multiple...
      .FileListBox.SelectionMode = RalnoRo.WinForms.Controls.ListBoxes.SelectionMode.Multiple
      .FileListBox.ClearUnbound()

    End With
  End Sub


  ''' <summary>
  ''' Looks up the file record by FileRefID and downloads the blob into the user's Downloads folder.
  ''' It then opens that folder and returns a result object rather than throwing for expected
  ''' failures.
  ''' </summary>
  Public Function ClientInvoiceQueryFileGrid_DownloadFileButton_Action(row As GridRow) As ICustomMethodResult
    With _cfg.Fields

      Dim fileID As Integer? = CType(row.Value(Fields.ClientInvoiceQueryFileGrid_Columns.FileRefID), Integer?)
      Dim downloadPath As String = $"{Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)}\Downloads\"

      ' A row without a FileRefID returns a validation result whose message the caller shows.
      If Not fileID.HasValue Then
        Return New CustomMethodValidation($"{"An error occurred while"} downloading the file:{vbNewLine}{vbNewLine}* This file has no FileRefID")
      End If

      Dim cacheItem As CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.FileRef.Get(fileID, Nothing)
      ' The lookup must succeed and return exactly one row, because only the first row's storage
      ' name, file name and extension are used.
      If Not cacheItem.Success Then Return New CustomMethodError(cacheItem)
      If Not GeneralHelpers.IsSingleRow(cacheItem.Data) Then Return New CustomMethodSingleRowDataError(cacheItem)

      Dim result As JobHelperResult = New BlobStorageHelper(5, Nothing) _
                                      .DownloadFile(cacheItem.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.FileRef.Fields.FILESTORAGENAME),
                                                    cacheItem.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.FileRef.Fields.FILENAME),
                                                    cacheItem.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.FileRef.Fields.FILEEXTENSION),
                                                    downloadPath)

      ' Only a critical download error is reported; otherwise the folder is opened and success
      ' returned.
      If result.IsCriticalError Then Return New CustomMethodError(result)

      MainFormHelpers.ViewFolder(downloadPath)

      Return New CustomMethodSuccess

    End With
  End Function

#End Region

End Class

End Namespace
