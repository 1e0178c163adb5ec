' Builds the controls and data loading for a screen that adds consignment order invoices from a
' chosen client and sales order. Fields creates the controls and sets their permissions, while
' DataBinder reaches them through the shared Configuration to fill the client list, lock or unlock
' the sales order button, and show the chosen order's name. The client list's cache item is kept
' in the SCREENDATA module, where IsValid drops it once the data layer no longer holds it or it
' has expired. SpawnParameters starts both spawn flags as False.
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports GALROREN.Main
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Data
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Namespace ClientInvoice_SalesOrder.Editor


    ''' <summary>
    ''' Module members live for the whole application, so the cached client list is shared by every
    ''' instance of this editor rather than held per screen.
    ''' </summary>
    Module SCREENDATA

        Property ConsignmentClientIDComboBox_CACHEITEM As Framework.CacheItem

        ''' <summary>
        ''' A Nothing cache item counts as valid here, so callers must check for Nothing themselves.
        ''' A stored item is cleared, and False returned, when its cache entry is gone or its expiry
        ''' is now or earlier. For example, if the expiry equals Date.Now, Compare returns 0 and the
        ''' item is dropped.
        ''' </summary>
        Function IsValid() As Boolean

            If (ConsignmentClientIDComboBox_CACHEITEM IsNot Nothing AndAlso _
                (Not APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientIDComboBox_CACHEITEM.CacheItemID) _
                OrElse Date.Compare(ConsignmentClientIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0)) Then
                ConsignmentClientIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            Return True
        End Function

    End Module

#Region "IFields"


    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields


        'this is used to set the security.
        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label
        Public Property AppScreenID As Integer? = 5978

        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button

        Public Property ConsignmentClientIDComboBox_Label As Label
        Public Property ConsignmentClientIDComboBox As ComboBox
        Public Property SalesOrderIDSelector_Label As Label
        Public Property SalesOrderIDSelector As NonMaskedTextBox
        Public Property SalesOrderIDSelector_Button As Button

        ''' <summary>
        ''' Holds the key of the chosen sales order, while the selector text box only shows its full
        ''' name, which SalesOrderIDSelector_SetDisplayValue fills from this key.
        ''' </summary>
        Public Property SalesOrderID As Integer?

        ''' <summary>
        ''' Every control except the title labels is put in the "Client Invoices" security group.
        ''' The client combo is designed as Editable, but the sales order text box is designed as
        ''' Locked, so its text comes from SalesOrderID rather than from typing.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)

            _cfg = configuration


            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Add Consignment Order Invoice(s)"}
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}


            MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "Client Invoices"

            ConsignmentClientIDComboBox = New ComboBox With {.Name = "ConsignmentClientIDComboBox", .IsRequired = True, .Height = 23}
            ConsignmentClientIDComboBox.ControlPermissions.SecurityGroup = "Client Invoices"
            ConsignmentClientIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
            ConsignmentClientIDComboBox_Label = New Label With {.Caption = "Consignment Client: *"}
            ConsignmentClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Client Invoices"


            SalesOrderIDSelector_Button = New Button With {.Caption = ">>", .IsDataAction = True}
            SalesOrderIDSelector_Button.ControlPermissions.SecurityGroup = "Client Invoices"

            SalesOrderIDSelector = New NonMaskedTextBox With {.IsRequired = True, .Name = "SalesOrderIDSelector"}
            SalesOrderIDSelector.ControlPermissions.SecurityGroup = "Client Invoices"
            SalesOrderIDSelector.ControlPermissions.DesignPermissionType = PermissionType.Locked
            SalesOrderIDSelector_Label = New Label With {.Caption = "Consignment Order: *"}
            SalesOrderIDSelector_Label.ControlPermissions.SecurityGroup = "Client Invoices"


        End Sub

        Private ReadOnly _cfg As Configuration

#Region "Binding"

#End Region


    End Class


#End Region

#Region "Databinder"

    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
        End Sub

        Public Sub SetControlInitialValues()

        End Sub

        ''' <summary>
        ''' Set back to False at the end of each successful RefreshControls.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        ''' <summary>
        ''' Before the screen is initialised, the client selection and SalesOrderID are cleared. The
        ''' client list is then reloaded and rebound, the sales order button's permission is
        ''' updated, and the order name is refreshed, all while WFSV.IsSuppressEvents is True.
        ''' </summary>
        Public Sub RefreshControls()

            With _cfg.Fields

                ' If anything below throws, IsSuppressEvents is still set back to False in the
                ' Finally block.
                WFSV.IsSuppressEvents = True
                Try

                If Not _cfg.IsInitialised Then
                    .ConsignmentClientIDComboBox.SelectedValue = Nothing
                    .SalesOrderID = Nothing
                End If

                ' The fetched item is stored in SCREENDATA so that IsValid can later tell whether
                ' the bound list is still current. A failed fetch throws before the combo is
                ' rebound.
                SCREENDATA.ConsignmentClientIDComboBox_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, False, False, False, False, Nothing)
                If Not SCREENDATA.ConsignmentClientIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(SCREENDATA.ConsignmentClientIDComboBox_CACHEITEM, False, False)
                End If
                .ConsignmentClientIDComboBox.Initialize(SCREENDATA.ConsignmentClientIDComboBox_CACHEITEM.Data, _
                                                         DAL.Silos.Client_SimpleList.Fields.CLIENTID, DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)

                ' The sales order button depends on a client being chosen. With no selection,
                ' SelectedValue is Nothing and the button is Locked.
                If .ConsignmentClientIDComboBox.SelectedValue IsNot Nothing Then
                    .SalesOrderIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Editable
                Else
                    .SalesOrderIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Locked
                End If

                SalesOrderIDSelector_SetDisplayValue()


                Finally
                WFSV.IsSuppressEvents = False
                End Try

                ' This line sits after the Finally block, so it runs only when the refresh
                ' succeeded. If the refresh throws, the exception leaves IsDirty as it was.
                IsDirty = False
            End With

        End Sub

        ''' <summary>
        ''' Looks up SalesOrderID through SalesOrder_Search and shows the SALESORDERFULLNAME of the
        ''' first returned row. A Nothing ID or an empty result clears the text, and a failed lookup
        ''' throws ScreenDataException.
        ''' </summary>
        Public Sub SalesOrderIDSelector_SetDisplayValue()

            With _cfg.Fields

                If .SalesOrderID IsNot Nothing Then
                    Dim data As Framework.CacheItem = APSV.DataLayer.SalesOrder_Search.Get(Nothing, Nothing, .SalesOrderID, False, False, False, False)
                    If Not data.Success Then
                        Throw New ScreenDataException(data, False, False)
                    End If
                    If Not data.IsEmpty Then
                        .SalesOrderIDSelector.Value = data.Data.Rows(0).Field(Of String)(DAL.Silos.SalesOrder_Search.Fields.SALESORDERFULLNAME)
                    Else
                        .SalesOrderIDSelector.Value = Nothing
                    End If
                Else
                    .SalesOrderIDSelector.Value = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Collects validation messages, shows them joined by CRLF in one OK message box, and
        ''' returns True only when the list is empty, so the save goes ahead only then.
        ''' </summary>
        Public Function Main_PreSave() As Boolean

            With _cfg.Fields
            End With

            Dim lErrors As New List(Of String)

            If lErrors.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbCrLf, lErrors), False)
            End If

            Return (lErrors.Count = 0)
        End Function


    End Class

#End Region

#Region "Spawn Parameters"

    ''' <summary>
    ''' Both flags start as False and are not set anywhere in this class.
    ''' </summary>
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class

#End Region

End Namespace
