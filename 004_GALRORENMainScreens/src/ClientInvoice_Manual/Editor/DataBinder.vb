' Moves data between the manual statement editor's controls and the data layer, working on the
' Fields held by the given Configuration. RefreshControls loads the client list and, when an
' invoice ID is set, fills the inputs from SCREENDATA.CacheItem. Main_Save sends the control
' values to ClientInvoice_AddManual and keeps the returned ID. IsDirty is cleared after a
' completed refresh or a successful save.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Interfaces.Entities
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.ClientInvoice_Manual.Editor
Imports Microsoft.VisualBasic.CompilerServices

Namespace ClientInvoice_Manual.Editor
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        Private _IsDirty As Boolean = False
        Public Property IsDirty As Boolean
            Get
                Return _IsDirty
            End Get
            Set
                _IsDirty = Value
            End Set
        End Property


        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub


        Private Sub LoadScreenData()
        End Sub


        Sub RefreshControls()
            Dim cfg As Configuration = _cfg
            Dim f As Fields = cfg.Fields
            ' The IsSuppressEvents flag stays raised during the refresh and is lowered before each
            ' exit the method takes, including ahead of the thrown ScreenDataException.
            WFSV.IsSuppressEvents = True
            ' Before initialisation the ID and both inputs are cleared, so only the client list
            ' gets filled below.
            If Not cfg.IsInitialised Then
                f.ClientInvoiceID = Nothing
                f.ClientIDComboBox.SelectedValue = Nothing
                f.ClientPORefTextBox.Value = Nothing
            End If
            LoadScreenData()
            ' Aborting skips all loading and leaves IsDirty unchanged.
            If cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
            Else
                ' The second argument is True only when no invoice ID is set; the result stays in
                ' SCREENDATA so IsValid can later check its expiry.
                SCREENDATA.ClientIDComboBox_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, f.ClientInvoiceID Is Nothing, False, False, False, False, False, False, False, Nothing)
                If Not SCREENDATA.ClientIDComboBox_CACHEITEM.Success Then
                    WFSV.IsSuppressEvents = False
                    Throw New ScreenDataException(SCREENDATA.ClientIDComboBox_CACHEITEM, False, False)
                End If
                f.ClientIDComboBox.Initialize(SCREENDATA.ClientIDComboBox_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)
                ' These reads need SCREENDATA.CacheItem to already hold the invoice's row.
                If f.ClientInvoiceID IsNot Nothing Then
                    f.ClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.ClientInvoice.Fields.CLIENTID, True)
                End If
                If f.ClientInvoiceID IsNot Nothing Then
                    f.ClientPORefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.ClientInvoice.Fields.CLIENTPOREF, True)
                End If
                WFSV.IsSuppressEvents = False
                IsDirty = False
            End If
        End Sub


        Sub SetControlInitialValues()
        End Sub


        ''' <summary>
        ''' Returns True only when no messages were collected; otherwise they are shown one per line
        ''' in a single box.
        ''' </summary>
        Function Main_PreSave() As Boolean
            Dim errors As New List(Of String)
            If errors.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors), False)
            End If
            Return errors.Count = 0
        End Function


        Function Main_Save() As Boolean
            Dim cfg As Configuration = _cfg
            Dim f As Fields = cfg.Fields
            ' A new statement passes a Nothing ID; on success the returned value becomes the ID,
            ' so later calls treat the statement as existing.
            Dim r As ProcResult = APSV.DataLayer.ClientInvoice_AddManual.Execute(f.ClientIDComboBox.SelectedValue, f.ClientInvoiceID, CStr(f.ClientPORefTextBox.Value))
            If r.Success Then
                f.ClientInvoiceID = r.ReturnValue
                IsDirty = False
            Else
                ' Validation failures are only shown; other failures are logged through MainForm
                ' first.
                If r.IsNotValidation Then
                    MainForm.LogScreenProcResultError(r)
                End If
                MessageBoxHelper.ShowOK(r.UserErrorMessage(Nothing, Nothing), False)
            End If
            ' Copied after both success and failure.
            cfg.HasRowVersionValidation = r.HasRowVersionValidation
            Return r.Success
        End Function

    End Class
End Namespace
