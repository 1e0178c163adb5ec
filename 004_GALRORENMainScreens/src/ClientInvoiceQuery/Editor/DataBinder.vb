' Moves data between the client invoice query record and the editor's controls, and saves it back.
' RefreshControls resets the fields on first load, fetches the query row through LoadScreenData
' when an ID is known, and fills each field from that row, or from the spawn parameters for a new
' query. Main_Save sends the current values to the data layer and keeps the returned ID. IsDirty
' is cleared after each reload and each successful save, and Configuration.Refresh reads it to
' decide whether to reload.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers

Namespace ClientInvoiceQuery.Editor
Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        Me.IsDirty = False
    End Sub

    Private Sub LoadScreenData()

        With _cfg.Fields

            ' With no query ID the screen is for a new query, so the cached row is cleared instead
            ' of fetched.
            If .ClientInvoiceQueryID.HasValue
                Dim cacheItem = APSV.DataLayer.ClientInvoiceQuery.Get(.ClientInvoiceQueryID, Nothing)

                ' A failed fetch and a result that is not exactly one row both throw, differing in
                ' the second flag. Configuration.Refresh catches the exception and aborts the
                ' screen.
                If Not cacheItem.Success
                    Throw New ScreenDataException(cacheItem, False, False)
                End If

                If Not cacheItem.IsSingleRow
                    Throw New ScreenDataException(cacheItem, True, False)
                End If

                SCREENDATA.CacheItem = cacheItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If

        End With

    End Sub

    Public Sub RefreshControls()

        With _cfg.Fields

            ' Events stay suppressed while values are written, so the TextChanged and
            ' SelectedValueChanged handlers wired by the Controller do not react to loading.
            WFSV.IsSuppressEvents = True

            ' Only on first load are all fields blanked and the query ID taken from the spawn
            ' parameters. Later reloads keep the current ID, such as one set by Main_Save.
            If Not _cfg.IsInitialised
                .ClientID = Nothing
                .ClientInvoiceID = Nothing
                .ClientInvoiceQueryID = Nothing
                .HasDebitOrCreditLine = False
                .IsClosed = False
                .StatementVersionNo = Nothing
                .QueryByTextTextBox.Value = Nothing
                .QueryClosedByUIDComboBox.SelectedValue = Nothing
                .QueryClosedNotesTextBox.Value = Nothing
                .QueryNotesTextBox.Value = Nothing

                .ClientInvoiceQueryID = _cfg.SpawnParameters.ClientInvoiceQueryID
            End If

            Me.LoadScreenData()

            ' The suppression flag is restored before leaving early.
            If _cfg.IsAbortAndClose
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            If .ClientInvoiceQueryID.HasValue
                .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ClientInvoiceQuery.Fields.CLIENTID, True)
            End If

            If .ClientInvoiceQueryID.HasValue
                .ClientInvoiceID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ClientInvoiceQuery.Fields.CLIENTINVOICEID, True)
            End If

            ' A new query on first load takes defaults. For example, spawn parameters with no
            ' query ID and a ClientInvoiceID of 42 give ClientInvoiceID 42, HasDebitOrCreditLine
            ' False, StatementVersionNo 0 and empty text boxes.
            If Not .ClientInvoiceQueryID.HasValue AndAlso Not _cfg.IsInitialised
                .ClientInvoiceID = _cfg.SpawnParameters.ClientInvoiceID
            End If

            If .ClientInvoiceQueryID.HasValue
                .HasDebitOrCreditLine = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.ClientInvoiceQuery.Fields.HASDEBITORCREDITLINE, True)
            End If

            If Not .ClientInvoiceQueryID.HasValue AndAlso Not _cfg.IsInitialised
                .HasDebitOrCreditLine = False
            End If

            If .ClientInvoiceQueryID.HasValue
                .IsClosed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.ClientInvoiceQuery.Fields.ISCLOSED, True)
            End If

            If .ClientInvoiceQueryID.HasValue
                .StatementVersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ClientInvoiceQuery.Fields.STATEMENTVERSIONNO, True)
            End If

            If Not .ClientInvoiceQueryID.HasValue AndAlso Not _cfg.IsInitialised
                .StatementVersionNo = 0
            End If

            If .ClientInvoiceQueryID.HasValue
                .QueryByTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.ClientInvoiceQuery.Fields.QUERYBYTEXT, True)
            End If

            ' The user list is reloaded on every refresh. It is bound, with DBUSERID as the value
            ' and USERDISPLAYNAME as the text, before SelectedValue is set, so the stored
            ' closed-by ID can match an item.
            SCREENDATA.QueryClosedByUIDComboBox_CACHEITEM = APSV.DataLayer.DBUser_SimpleList.Get(True, Nothing, True, False)

            If Not SCREENDATA.QueryClosedByUIDComboBox_CACHEITEM.Success
                Throw New ScreenDataException(SCREENDATA.QueryClosedByUIDComboBox_CACHEITEM, False, False)
            End If

            .QueryClosedByUIDComboBox.Initialize(
                SCREENDATA.QueryClosedByUIDComboBox_CACHEITEM.Data,
                Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID,
                Common.DAL.Silos.DBUser_SimpleList.Fields.USERDISPLAYNAME)
            If .ClientInvoiceQueryID.HasValue
                .QueryClosedByUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ClientInvoiceQuery.Fields.QUERYCLOSEDBYUID, True)
            End If

            If .ClientInvoiceQueryID.HasValue
                .QueryClosedNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.ClientInvoiceQuery.Fields.QUERYCLOSEDNOTES, True)
            End If

            If .ClientInvoiceQueryID.HasValue
                .QueryNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.ClientInvoiceQuery.Fields.QUERYNOTES, True)
            End If

            WFSV.IsSuppressEvents = False
            Me.IsDirty = False

        End With

    End Sub

    Public Sub SetControlInitialValues()

        With _cfg.Fields

        End With

    End Sub

#Region "Main Methods"

    Public Function Main_PreSave() As Boolean

        With _cfg.Fields

            Dim errList As New List(Of String)

            If errList.Count > 0
                MessageBoxHelper.ShowOK(String.Join(ControlChars.NewLine, errList), False)
            End If

            Return (errList.Count = 0)

        End With

    End Function

    Public Function Main_Save() As Boolean

        With _cfg.Fields

            Dim result = APSV.DataLayer.ClientInvoiceQuery.Save(
                .ClientInvoiceID,
                .ClientInvoiceQueryID,
                .QueryClosedByUIDComboBox.SelectedValue,
                CType(.QueryClosedNotesTextBox.Value, String),
                CType(.QueryNotesTextBox.Value, String),
                CType(.QueryByTextTextBox.Value, String),
                .ClientID,
                Nothing)

            If result.Success

                ' The returned value becomes the query ID, so the next RefreshControls loads the
                ' saved row instead of treating the screen as a new query.
                .ClientInvoiceQueryID = result.ReturnValue

                Me.IsDirty = False

            Else

                ' Validation failures are only shown to the user; other failures are logged first.
                If result.IsNotValidation
                    MainForm.LogScreenProcResultError(result)
                End If


                MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)

            End If

            ' This is copied whether or not the save succeeded.
            _cfg.HasRowVersionValidation = result.HasRowVersionValidation

            Return result.Success

        End With

    End Function

#End Region

End Class
End Namespace
