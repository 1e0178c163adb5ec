' Loads the client list and, once a client is selected, that client's invoice groups into the
' editor's combo boxes, storing each fetched list in SCREENDATA. Event handlers are suppressed
' during the reload, and the group combo is hidden while no client is chosen. RefreshControls
' works on the Fields held by the Configuration and clears the dirty flag after a load;
' Main_PreSave decides whether a save may go ahead.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Structures

Imports APSV = GALROREN.Common.Helpers.APSV
Imports WFSV = RalnoRo.WinForms.Settings.WFSV

Namespace ClientInvoice_ClientInvoiceGroup.Editor
    Public Class DataBinder
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Reset at the end of every successful RefreshControls, so selections made while reloading
        ''' don't count as user edits.
        ''' </summary>
        Public Property IsDirty As Boolean = False


        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        Public Sub RefreshControls()
            With _cfg.Fields
                ' Suppression stops the SelectedValue changes and Initialize calls below from
                ' firing change handlers; the Finally restores it even when a load throws.
                WFSV.IsSuppressEvents = True
                Try
                ' Selections are cleared only before initialisation, so later refreshes keep the
                ' chosen client and reload its groups.
                If Not _cfg.IsInitialised Then
                    .ClientIDComboBox.SelectedValue = Nothing
                    .ClientInvoiceGroupIDComboBox.SelectedValue = Nothing
                End If


                'Effectively Initialises the Control
                SCREENDATA.ClientIDComboBox_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, False, False, False, False, Nothing)
                If Not SCREENDATA.ClientIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(SCREENDATA.ClientIDComboBox_CACHEITEM, False, False)
                Else
                    .ClientIDComboBox.Initialize(SCREENDATA.ClientIDComboBox_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)
                End If

                ' For example, on first load SelectedValue was just set to Nothing, so the group
                ' combo is hidden; once a client is picked, its groups are fetched by that
                ' client's ID.
                If .ClientIDComboBox.SelectedValue IsNot Nothing Then
                    .ClientInvoiceGroupIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
                    'Effectively Initialises the Control
                    SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM = APSV.DataLayer.ClientInvoiceGroup.Get(.ClientIDComboBox.SelectedValue, False)
                    If Not SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM.Success Then
                        Throw New ScreenDataException(SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM, False, False)
                    Else
                        .ClientInvoiceGroupIDComboBox.Initialize(SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM.Data, ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPID, ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPNAME)
                    End If

                Else
                    .ClientInvoiceGroupIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden

                End If
                Finally
                    WFSV.IsSuppressEvents = False
                End Try
                ' Skipped when a load throws, leaving the dirty flag unchanged.
                IsDirty = False
            End With
        End Sub

        Public Sub SetControlInitialValues()


        End Sub

        Public Function Main_PreSave() As Boolean
            Dim f As Fields = _cfg.Fields
            Dim Errors As New List(Of String)

            ' Messages are shown together in one OK dialog, one per line; True means the save may
            ' proceed.
            If Errors.Count > 0 Then
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, Errors), False)
            End If
            Return Errors.Count = 0
        End Function

    End Class
End Namespace
