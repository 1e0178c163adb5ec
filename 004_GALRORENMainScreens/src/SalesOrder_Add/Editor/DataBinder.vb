' Loads, refreshes and saves the fields of a sales order entry screen. RefreshControls fills the
' fields in one of two modes. When SalesOrderID is set, each value is read from the cached record
' in SCREENDATA.CacheItem. When it is Nothing, the new order takes defaults and spawn parameters,
' and its derived flags come from lookups on the chosen order type and invoice group type.
' Main_Save sends the field values to the data layer and writes the returned ID back into
' SalesOrderID, so a later refresh reads the saved record. Control events are suppressed while
' fields are set programmatically, and IsDirty is reset after a full refresh and after a
' successful save.
Namespace SalesOrder_Add.Editor

  Public Class DataBinder
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' This class only ever sets the flag to False: in the constructor, at the end of a full
    ''' RefreshControls and after a successful save.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)

      _cfg = configuration
      IsDirty = False

    End Sub

    Private Sub LoadScreenData()

    End Sub

    ''' <summary>
    ''' Each field is set by a pair of mutually exclusive checks on SalesOrderID, so the order of
    ''' the steps matters. Later lookups read values set earlier in the same pass, such as
    ''' SalesOrderTypeID and ConsignmentClientID.
    ''' </summary>
    Public Sub RefreshControls()

      With _cfg.Fields

        ' While this flag is True, the assignments below are meant not to fire change handlers. It
        ' must be turned off again on each normal exit: the abort branch and the end of the
        ' method.
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

        ' Fields are cleared only on the first pass. Once the configuration is initialised, a
        ' refresh of a new order keeps what the user entered, because every spawn-parameter branch
        ' below also requires Not IsInitialised.
        If Not _cfg.IsInitialised Then
          .CollectionAddressID = Nothing
          .ConsignmentClientID = Nothing
          .ExpectedPalletCount = Nothing
          .IsChargeable = False
          .IsNonConforming = False
          .LocationID = Nothing
          .NonConformanceNotes = Nothing
          .OrderNotes = Nothing
          .OriginatorClientID = Nothing
          .RepatriatedFromClientID = Nothing
          .SalesOrderID = Nothing
          .SalesOrderLoadID = Nothing
          .SalesOrderTypeID = Nothing
          .TransportCost = Nothing
          .ClientInvoiceGroupTypeIDComboBox.SelectedValue = Nothing
          .InvalidAssetCountTextBox.Value = Nothing
          .IsIncoming = False
          .IsInvoiceGroup = False
          .IsRepatriationTransfer = False
          .SalesOrderTypeName = Nothing
          .ClientInvoiceGroupIDComboBox.SelectedValue = Nothing
          .ConsignmentClientNameTextBox.Value = Nothing
        End If

        LoadScreenData()

        ' The abort path turns event suppression off before leaving, and it leaves IsDirty
        ' unchanged.
        If _cfg.IsAbortAndClose Then
          RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        ' Example: with SalesOrderID = 42 every field comes from the cached record. With Nothing
        ' on a first pass, the branches at 63, 72, 78, 102 and 114 supply spawn parameters or
        ' False instead.
        If .SalesOrderID IsNot Nothing Then
          .CollectionAddressID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrder_Add.Fields.COLLECTIONADDRESSID, True)
        End If
        If .SalesOrderID IsNot Nothing Then
          .ConsignmentClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrder_Add.Fields.CONSIGNMENTCLIENTID, True)
        End If
        If .SalesOrderID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .ConsignmentClientID = _cfg.SpawnParameters.ConsignmentClientID
        End If
        If .SalesOrderID IsNot Nothing Then
          .ExpectedPalletCount = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrder_Add.Fields.EXPECTEDPALLETCOUNT, True)
        End If
        If .SalesOrderID IsNot Nothing Then
          .IsChargeable = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrder_Add.Fields.ISCHARGEABLE, True)
        End If
        If .SalesOrderID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .IsChargeable = False
        End If
        If .SalesOrderID IsNot Nothing Then
          .IsNonConforming = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrder_Add.Fields.ISNONCONFORMING, True)
        End If
        If .SalesOrderID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .IsNonConforming = False
        End If
        If .SalesOrderID IsNot Nothing Then
          .LocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrder_Add.Fields.LOCATIONID, True)
        End If
        If .SalesOrderID IsNot Nothing Then
          .NonConformanceNotes = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrder_Add.Fields.NONCONFORMANCENOTES, True)
        End If
        If .SalesOrderID IsNot Nothing Then
          .OrderNotes = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrder_Add.Fields.ORDERNOTES, True)
        End If
        If .SalesOrderID IsNot Nothing Then
          .OriginatorClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrder_Add.Fields.ORIGINATORCLIENTID, True)
        End If
        If .SalesOrderID IsNot Nothing Then
          .RepatriatedFromClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrder_Add.Fields.REPATRIATEDFROMCLIENTID, True)
        End If
        If .SalesOrderID IsNot Nothing Then
          .SalesOrderLoadID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrder_Add.Fields.SALESORDERLOADID, True)
        End If
        If .SalesOrderID IsNot Nothing Then
          .SalesOrderTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrder_Add.Fields.SALESORDERTYPEID, True)
        End If
        If .SalesOrderID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .SalesOrderTypeID = _cfg.SpawnParameters.SalesOrderTypeID
        End If
        If .SalesOrderID IsNot Nothing Then
          .TransportCost = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(GALROREN.Common.DAL.Silos.SalesOrder_Add.Fields.TRANSPORTCOST, True)
        End If
        ' The type list is reloaded on every refresh in both modes. A failed load throws
        ' ScreenDataException before any selection is made, and the list must be loaded before
        ' SelectedValue is set below.
        SCREENDATA.ClientInvoiceGroupTypeIDComboBox_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceGroupType.Get(Nothing, True)
        If Not SCREENDATA.ClientInvoiceGroupTypeIDComboBox_CACHEITEM.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(SCREENDATA.ClientInvoiceGroupTypeIDComboBox_CACHEITEM, False, False)
        .ClientInvoiceGroupTypeIDComboBox.Initialize(SCREENDATA.ClientInvoiceGroupTypeIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ClientInvoiceGroupType.Fields.CLIENTINVOICEGROUPTYPEID, GALROREN.Common.DAL.Silos.ClientInvoiceGroupType.Fields.CLIENTINVOICEGROUPTYPENAME)
        If .SalesOrderID IsNot Nothing Then
          .ClientInvoiceGroupTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrder_Add.Fields.CLIENTINVOICEGROUPTYPEID, True)
        End If
        ' Only new orders on their first pass take the invalid asset count from the spawn
        ' parameters. An existing order leaves this textbox as it was.
        If .SalesOrderID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .InvalidAssetCountTextBox.Value = _cfg.SpawnParameters.InvalidAssetCount
        End If
        If .SalesOrderID IsNot Nothing Then
          .IsIncoming = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrder_Add.Fields.ISINCOMING, True)
        End If
        ' For a new order, IsIncoming comes from the order type record. This depends on
        ' SalesOrderTypeID, which the spawn-parameter branch at 102 has already set. With no type
        ' chosen, the value stays as it was: False after the first-pass reset.
        If .SalesOrderID Is Nothing Then
          If .SalesOrderTypeID IsNot Nothing Then
            .IsIncoming = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderType.Get(.SalesOrderTypeID, False).GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrderType.Fields.ISINCOMING, True)
          End If
        End If
        If .SalesOrderID IsNot Nothing Then
          .IsInvoiceGroup = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrder_Add.Fields.ISINVOICEGROUP, True)
        End If
        ' For a new order, IsInvoiceGroup comes from the currently selected invoice group type.
        ' With no selection it keeps its previous value.
        If .SalesOrderID Is Nothing Then
          If .ClientInvoiceGroupTypeIDComboBox.SelectedValue IsNot Nothing Then
            .IsInvoiceGroup = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceGroupType.Get(.ClientInvoiceGroupTypeIDComboBox.SelectedValue, False).GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.ClientInvoiceGroupType.Fields.ISINVOICEGROUP, True)
          End If
        End If
        ' The asterisk on the caption follows IsInvoiceGroup, so it is recomputed on every refresh
        ' after the flag is settled.
        If .IsInvoiceGroup Then
          .ClientInvoiceGroupIDComboBox_Label.Caption = "Invoice Group: *"
        Else
          .ClientInvoiceGroupIDComboBox_Label.Caption = "Invoice Group: "
        End If
        If .SalesOrderID IsNot Nothing Then
          .IsRepatriationTransfer = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrder_Add.Fields.ISREPATRIATIONTRANSFER, True)
        End If
        ' For a new order, this uses the same type lookup as IsIncoming but reads the repatriation
        ' flag.
        If .SalesOrderID Is Nothing Then
          If .SalesOrderTypeID IsNot Nothing Then
            .IsRepatriationTransfer = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderType.Get(.SalesOrderTypeID, False).GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrderType.Fields.ISREPATRIATIONTRANSFER, True)
          End If
        End If
        If .SalesOrderID IsNot Nothing Then
          .SalesOrderTypeName = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrder_Add.Fields.SALESORDERTYPENAME, True)
        End If
        If .SalesOrderID Is Nothing Then
          If .SalesOrderTypeID IsNot Nothing Then
            .SalesOrderTypeName = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderType.Get(.SalesOrderTypeID, False).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrderType.Fields.SALESORDERTYPENAME, True)
          End If
        End If
        ' The invoice group list depends on the consignment client. With a client, the combo is
        ' given the DisableEnable dependency permission and filled from that client's groups, and
        ' the second argument is True only for an unsaved order. With no client, the list is not
        ' reloaded and the permission becomes Disable.
        If .ConsignmentClientID IsNot Nothing Then
          CType(.ClientInvoiceGroupIDComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.DisableEnable
          SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceGroup.Get(.ConsignmentClientID, (.SalesOrderID Is Nothing))
          If Not SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM, False, False)
          .ClientInvoiceGroupIDComboBox.Initialize(SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPID, GALROREN.Common.DAL.Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPNAME)
        Else
          CType(.ClientInvoiceGroupIDComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disable
        End If
        ' The stored group is selected only after the list has been initialised above. It
        ' therefore needs a consignment client, or an earlier load of the list.
        If .SalesOrderID IsNot Nothing Then
          .ClientInvoiceGroupIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrder_Add.Fields.CLIENTINVOICEGROUPID, True)
        End If
        If .SalesOrderID IsNot Nothing Then
          .ConsignmentClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrder_Add.Fields.CONSIGNMENTCLIENTNAME, True)
        End If
        ' For a new order, the displayed client name is looked up from the consignment client
        ' chosen at 64.
        If .SalesOrderID Is Nothing Then
          If .ConsignmentClientID IsNot Nothing Then
            .ConsignmentClientNameTextBox.Value = GALROREN.Common.Helpers.APSV.DataLayer.Client.Get(.ConsignmentClientID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Client.Fields.CLIENTNAME, True)
          End If
        End If

        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

        ' Values have just been loaded from their source, so the screen is treated as unchanged.
        IsDirty = False
      End With
    End Sub

    Public Sub SetControlInitialValues()

    End Sub

    ''' <summary>
    ''' The subtitle text comes entirely from the configuration's custom methods.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
      Return _cfg.CustomMethods.GetScreenSubTitle()
    End Function

    ''' <summary>
    ''' Validation messages are gathered into a list and shown together in one message box, joined
    ''' by new lines. Saving may go ahead only when the list is empty.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
      With _cfg.Fields

        Dim _ValidationErrors = New List(Of String)
        If _ValidationErrors.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, _ValidationErrors), False)

        Return _ValidationErrors.Count = 0
      End With
    End Function

    ''' <summary>
    ''' All field values are passed to the data layer's Save by position. IsNonConforming and
    ''' IsChargeable are passed through .Value, while the other fields are passed as they stand.
    ''' </summary>
    Public Function Main_Save() As Boolean

      With _cfg.Fields
        Dim result = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.Save(.ConsignmentClientID, .OriginatorClientID, .SalesOrderID, .IsNonConforming.Value, .LocationID, .CollectionAddressID, .ExpectedPalletCount, .IsChargeable.Value, .NonConformanceNotes, .OrderNotes, .SalesOrderTypeID, .RepatriatedFromClientID, .SalesOrderLoadID, .TransportCost, .ClientInvoiceGroupIDComboBox.SelectedValue, .ClientInvoiceGroupTypeIDComboBox.SelectedValue)

        If result.Success Then
          ' Storing the returned ID moves the screen into existing-order mode. The next refresh
          ' then reads the cached record, and the next save targets that ID.
          .SalesOrderID = result.ReturnValue
          IsDirty = False
        Else
          ' Only failures other than validation are logged. Every failure, validation included,
          ' shows its user message.
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder_Add\SalesOrder_Add.Editor\DataBinder.vb", "Main_Save")
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
        End If

        ' The row-version flag is copied from the result whether the save succeeded or failed.
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation

        Return result.Success
      End With

    End Function
  End Class
End Namespace
