' Loads a sales order editor's fields from cached data-layer results and saves them back through
' the data layer's SalesOrder.Save. RefreshControls fills each combo box from a lookup stored in
' SCREENDATA, then copies stored values from SCREENDATA.CacheItem when SalesOrderID has a value.
' Without an ID, it derives defaults from the selected order type, consignment client and invoice
' group type. Main_PreSave is the pre-save check and Main_Save the save itself, which stores the
' returned ID. IsDirty is cleared after a completed refresh or a successful save, and
' WFSV.IsSuppressEvents is held True only while RefreshControls loads the controls.
Option Strict Off

Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports Security = RalnoRo.WinForms.Security

Namespace SalesOrder.Editor

  Public Class DataBinder

#Region " Constructor "

    ''' <summary>
    ''' Shared editor configuration whose Fields are read and written here, along with the
    ''' IsInitialised, IsAbortAndClose, CustomMethods and HasRowVersionValidation members.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Within this class it is only ever set to False: at construction, at the end of a completed
    ''' refresh and after a successful save.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      _IsDirty = False
    End Sub

#End Region '// Constructor

#Region " Refresh Controls "

    Private Sub LoadScreenData()
      With _cfg.Fields

      End With '// fields
    End Sub

    ''' <summary>
    ''' Loads data into the form, primes the cache and disables unwanted fields
    ''' </summary>
    Public Sub RefreshControls()

      With _cfg.Fields

        ' Raised for the whole load; the abort exit, the Catch block and the normal end each reset
        ' it to False, so neither an early return nor a thrown lookup error leaves it set.
        WFSV.IsSuppressEvents = True
        Try

        ' Only the first refresh blanks the fields; later refreshes keep the current values of an
        ' unsaved order, and the same IsInitialised test limits the defaults further down to that
        ' first pass.
        If Not _cfg.IsInitialised Then

          '// set to blank values for all controls on the FIRST creation (for new (clear values) and ie tables etc which need a new value each time)
          .IsNonConforming = False
          .NonConformanceNotes = Nothing
          .OrderNotes = Nothing
          .SalesOrderID = Nothing
          .SalesOrderLoadID = Nothing
          .TransportCost = Nothing
          .ConsignmentClientIDComboBox.SelectedValue = Nothing
          .ExpectedPalletCountTextBox.Value = Nothing
          .IsChargeableCheckBox.IsChecked = False
          .LocationIDComboBox.SelectedValue = Nothing
          .OriginatorClientIDComboBox.SelectedValue = Nothing
          .RepatriatedFromClientIDComboBox.SelectedValue = Nothing
          .SalesOrderTypeIDComboBox.SelectedValue = Nothing
          .IsIncoming = False
          .IsRepatriationTransfer = False
          .ClientInvoiceGroupIDComboBox.SelectedValue = Nothing
          .ClientInvoiceGroupTypeIDComboBox.SelectedValue = Nothing
          .CollectionAddressIDComboBox.SelectedValue = Nothing
          .IsInvoiceGroup = False

        End If

        '// the data in this method gets reloaded on each RefreshControls event (by its very nature it is usually disable controls etc
        LoadScreenData()

        ' Leaving here skips every lookup and also skips clearing IsDirty at the end.
        If _cfg.IsAbortAndClose Then
          '// there was an error in the form_load, return
          WFSV.IsSuppressEvents = False : Exit Sub
        End If

        '// load data into this screens fields from the existing loaded data (in the data class properties)

        If .SalesOrderID.HasValue Then .IsNonConforming = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISNONCONFORMING, True)
        ' For a new order this default applies only on the first pass, so a value the user changed
        ' survives later refreshes.
        If Not .SalesOrderID.HasValue AndAlso Not _cfg.IsInitialised Then .IsNonConforming = False '// ie 0
        If .SalesOrderID.HasValue Then .NonConformanceNotes = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.NONCONFORMANCENOTES, True)
        If .SalesOrderID.HasValue Then .OrderNotes = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.ORDERNOTES, True)
        If .SalesOrderID.HasValue Then .SalesOrderLoadID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.SALESORDERLOADID, True)
        If .SalesOrderID.HasValue Then .TransportCost = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.TRANSPORTCOST, True)
        ' Every lookup below follows the same pattern: the result is stored in SCREENDATA, a
        ' failed result throws ScreenDataException (caught below, which restores the event flag
        ' and rethrows), and the combo is initialised with its ID and name columns. The second
        ' argument here is True only for a new order, and the consignment and repatriated-from
        ' lists pass identical arguments, differing from the originator list only in the sixth.
        SCREENDATA.ConsignmentClientIDComboBox_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, Not .SalesOrderID.HasValue, False, False, False, True, False, False, False, Nothing)
        If Not SCREENDATA.ConsignmentClientIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ConsignmentClientIDComboBox_CACHEITEM, False, False)
        .ConsignmentClientIDComboBox.Initialize(SCREENDATA.ConsignmentClientIDComboBox_CACHEITEM.Data, Silos.Client_SimpleList.Fields.CLIENTID, Silos.Client_SimpleList.Fields.CLIENTNAME)
        If .SalesOrderID.HasValue Then .ConsignmentClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.CONSIGNMENTCLIENTID, True)
        ' In a single-line If, both colon-separated statements belong to the condition, so the
        ' message is only checked after the custom handler has been run directly for a new order
        ' that already has a consignment client selected.
        If Not .SalesOrderID.HasValue AndAlso .ConsignmentClientIDComboBox.SelectedValue IsNot Nothing Then _cfg.CustomMethodResult = _cfg.CustomMethods.ConsignmentClientIDComboBox_SelectedValueChanged(.ConsignmentClientIDComboBox, Nothing) : If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
        If .SalesOrderID.HasValue Then .ExpectedPalletCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.EXPECTEDPALLETCOUNT, True)
        If .SalesOrderID.HasValue Then .IsChargeableCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISCHARGEABLE, True)
        If Not .SalesOrderID.HasValue AndAlso Not _cfg.IsInitialised Then .IsChargeableCheckBox.IsChecked = False '// ie 0
        SCREENDATA.LocationIDComboBox_CACHEITEM = APSV.DataLayer.Location.Get(Nothing)
        If Not SCREENDATA.LocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.LocationIDComboBox_CACHEITEM, False, False)
        .LocationIDComboBox.Initialize(SCREENDATA.LocationIDComboBox_CACHEITEM.Data, Silos.Location.Fields.LOCATIONID, Silos.Location.Fields.LOCATIONNAME)
        If .SalesOrderID.HasValue Then .LocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.LOCATIONID, True)
        SCREENDATA.OriginatorClientIDComboBox_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, Not .SalesOrderID.HasValue, False, False, False, False, False, False, False, Nothing)
        If Not SCREENDATA.OriginatorClientIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.OriginatorClientIDComboBox_CACHEITEM, False, False)
        .OriginatorClientIDComboBox.Initialize(SCREENDATA.OriginatorClientIDComboBox_CACHEITEM.Data, Silos.Client_SimpleList.Fields.CLIENTID, Silos.Client_SimpleList.Fields.CLIENTNAME)
        If .SalesOrderID.HasValue Then .OriginatorClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.ORIGINATORCLIENTID, True)
        SCREENDATA.RepatriatedFromClientIDComboBox_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, Not .SalesOrderID.HasValue, False, False, False, True, False, False, False, Nothing)
        If Not SCREENDATA.RepatriatedFromClientIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.RepatriatedFromClientIDComboBox_CACHEITEM, False, False)
        .RepatriatedFromClientIDComboBox.Initialize(SCREENDATA.RepatriatedFromClientIDComboBox_CACHEITEM.Data, Silos.Client_SimpleList.Fields.CLIENTID, Silos.Client_SimpleList.Fields.CLIENTNAME)
        If .SalesOrderID.HasValue Then .RepatriatedFromClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.REPATRIATEDFROMCLIENTID, True)
        SCREENDATA.SalesOrderTypeIDComboBox_CACHEITEM = APSV.DataLayer.SalesOrderType.Get(Nothing, True)
        If Not SCREENDATA.SalesOrderTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SalesOrderTypeIDComboBox_CACHEITEM, False, False)
        .SalesOrderTypeIDComboBox.Initialize(SCREENDATA.SalesOrderTypeIDComboBox_CACHEITEM.Data, Silos.SalesOrderType.Fields.SALESORDERTYPEID, Silos.SalesOrderType.Fields.SALESORDERTYPENAME)
        If .SalesOrderID.HasValue Then .SalesOrderTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.SALESORDERTYPEID, True)
        ' A new order starts with type value 1 on the first pass only; the IsIncoming and
        ' IsRepatriationTransfer lookups below depend on this selection, so they must stay after
        ' it.
        If Not .SalesOrderID.HasValue AndAlso Not _cfg.IsInitialised Then .SalesOrderTypeIDComboBox.SelectedValue = 1
        If .SalesOrderID.HasValue Then .IsIncoming = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISINCOMING, True)
        ' For a new order, the flag is read from the selected type's own record, fetched again by
        ' its ID, so it follows whichever type is currently chosen; the labels below then gain an
        ' asterisk when it is True.
        If Not .SalesOrderID.HasValue AndAlso .SalesOrderTypeIDComboBox.SelectedValue IsNot Nothing Then .IsIncoming = CType(APSV.DataLayer.SalesOrderType.Get(.SalesOrderTypeIDComboBox.SelectedValue, False), CacheItem).GetSingleValue(Of Boolean)(Silos.SalesOrderType.Fields.ISINCOMING, True)
        If .IsIncoming Then .LocationIDComboBox_Label.Caption = "Delivery Location: *" Else .LocationIDComboBox_Label.Caption = "Delivery Location: "
        If .IsIncoming Then .OriginatorClientIDComboBox_Label.Caption = "Originator: *" Else .OriginatorClientIDComboBox_Label.Caption = "Originator: "
        If .SalesOrderID.HasValue Then .IsRepatriationTransfer = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISREPATRIATIONTRANSFER, True)
        ' Same derivation as IsIncoming, driving the repatriated-from label on the next line.
        If Not .SalesOrderID.HasValue AndAlso .SalesOrderTypeIDComboBox.SelectedValue IsNot Nothing Then .IsRepatriationTransfer = CType(APSV.DataLayer.SalesOrderType.Get(.SalesOrderTypeIDComboBox.SelectedValue, False), CacheItem).GetSingleValue(Of Boolean)(Silos.SalesOrderType.Fields.ISREPATRIATIONTRANSFER, True)
        If .IsRepatriationTransfer Then .RepatriatedFromClientIDComboBox_Label.Caption = "Repatriated From Client: *" Else .RepatriatedFromClientIDComboBox_Label.Caption = "Repatriated From Client: "
        ' The invoice group list depends on the consignment client, so it is only reloaded when a
        ' client is selected; otherwise the combo is denied and its list is not reinitialised.
        If .ConsignmentClientIDComboBox.SelectedValue IsNot Nothing Then
          .ClientInvoiceGroupIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Allow
          SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM = APSV.DataLayer.ClientInvoiceGroup.Get(.ConsignmentClientIDComboBox.SelectedValue, Not .SalesOrderID.HasValue)
          If Not SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM, False, False)
          .ClientInvoiceGroupIDComboBox.Initialize(SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM.Data, Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPID, Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPNAME)
        Else
          .ClientInvoiceGroupIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Deny
        End If '// .ConsignmentClientIDComboBox.SelectedValue
        ' The stored group is applied after the list load above, so the selected value can be
        ' matched against the new list.
        If .SalesOrderID.HasValue Then .ClientInvoiceGroupIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.CLIENTINVOICEGROUPID, True)
        ' Unlike invoice groups, the type list has no dependency and is always allowed and
        ' reloaded.
        .ClientInvoiceGroupTypeIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Allow
        SCREENDATA.ClientInvoiceGroupTypeIDComboBox_CACHEITEM = APSV.DataLayer.ClientInvoiceGroupType.Get(Nothing, True)
        If Not SCREENDATA.ClientInvoiceGroupTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ClientInvoiceGroupTypeIDComboBox_CACHEITEM, False, False)
        .ClientInvoiceGroupTypeIDComboBox.Initialize(SCREENDATA.ClientInvoiceGroupTypeIDComboBox_CACHEITEM.Data, Silos.ClientInvoiceGroupType.Fields.CLIENTINVOICEGROUPTYPEID, Silos.ClientInvoiceGroupType.Fields.CLIENTINVOICEGROUPTYPENAME)
        If .SalesOrderID.HasValue Then .ClientInvoiceGroupTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.CLIENTINVOICEGROUPTYPEID, True)
        ' This has no IsInitialised guard, so on every refresh of a new order with a consignment
        ' client, the type is reset to that client's DEFAULTCLIENTINVOICEGROUPTYPEID, replacing
        ' any manual choice.
        If Not .SalesOrderID.HasValue AndAlso .ConsignmentClientIDComboBox.SelectedValue IsNot Nothing Then .ClientInvoiceGroupTypeIDComboBox.SelectedValue = CType(APSV.DataLayer.Client_SimpleList.Get(.ConsignmentClientIDComboBox.SelectedValue, False, False, False, False, False, False, False, False, Nothing), CacheItem).GetSingleValue(Of Integer?)(Silos.Client_SimpleList.Fields.DEFAULTCLIENTINVOICEGROUPTYPEID, True)
        ' The collection address list depends on the originator client and is loaded with that
        ' client's ID; with no originator, the combo is denied and its list is left as it was.
        If .OriginatorClientIDComboBox.SelectedValue IsNot Nothing Then
          .CollectionAddressIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Allow
          SCREENDATA.CollectionAddressIDComboBox_CACHEITEM = APSV.DataLayer.Address_BySalesOrderID.Get(.OriginatorClientIDComboBox.SelectedValue, Nothing)
          If Not SCREENDATA.CollectionAddressIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CollectionAddressIDComboBox_CACHEITEM, False, False)
          .CollectionAddressIDComboBox.Initialize(SCREENDATA.CollectionAddressIDComboBox_CACHEITEM.Data, Silos.Address_BySalesOrderID.Fields.ADDRESSID, Silos.Address_BySalesOrderID.Fields.SHORTADDRESSTEXT)
        Else
          .CollectionAddressIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Deny
        End If '// .OriginatorClientIDComboBox.SelectedValue
        If .SalesOrderID.HasValue Then .CollectionAddressIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.COLLECTIONADDRESSID, True)
        If .SalesOrderID.HasValue Then .IsInvoiceGroup = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISINVOICEGROUP, True)
        If Not .SalesOrderID.HasValue AndAlso .ClientInvoiceGroupTypeIDComboBox.SelectedValue IsNot Nothing Then .IsInvoiceGroup = CType(APSV.DataLayer.ClientInvoiceGroupType.Get(.ClientInvoiceGroupTypeIDComboBox.SelectedValue, False), CacheItem).GetSingleValue(Of Boolean)(Silos.ClientInvoiceGroupType.Fields.ISINVOICEGROUP, True)
        If .IsInvoiceGroup Then .ClientInvoiceGroupIDComboBox_Label.Caption = "Invoice Group: *" Else .ClientInvoiceGroupIDComboBox_Label.Caption = "Invoice Group: "
        Catch
          WFSV.IsSuppressEvents = False
          Throw
        End Try

      End With '// fields

      WFSV.IsSuppressEvents = False

      ' A completed load counts as unchanged data, whether or not defaults were applied above.
      IsDirty = False

    End Sub

#End Region '// Refresh Controls

#Region " Control Initial Values "

    Public Sub SetControlInitialValues()

      With _cfg.Fields
      End With '// fields

    End Sub

#End Region '// Control Initial Values

#Region " Save "

    ''' <summary>
    ''' Collects every failed check, shows them in one message box joined by new lines, and returns
    ''' True only when none failed. An empty pallet count passes; with MinValue 1 and Value 0, one
    ''' message is added and the function returns False.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

      Dim validationMessages As New List(Of String)

      With _cfg.Fields
        '// PREVALIDATION
        If .ExpectedPalletCountTextBox.Value IsNot Nothing AndAlso .ExpectedPalletCountTextBox.Value < .ExpectedPalletCountTextBox.MinValue Then validationMessages.Add($"* Expected No of Pallets is less than the minimum value ({.ExpectedPalletCountTextBox.MinValue})")
      End With '// fields

      If validationMessages.Count > 0 Then
        MessageBoxHelper.ShowOK(String.Join(ControlChars.NewLine, validationMessages), False) '// this found a problem but it has already put the message up, return false
      End If

      return validationMessages.Count = 0

    End Function

    ''' <summary>
    ''' Sends every field to the data layer in one call and returns its success flag. On failure the
    ''' message box is shown here, so callers only need the Boolean.
    ''' </summary>
    Public Function Main_Save() As Boolean

      Dim controller = Me

      With _cfg.Fields

        Dim dataobject = APSV.DataLayer.SalesOrder
        Dim pr As ProcResult

        ' IsNonConforming and IsChargeableCheckBox.IsChecked are read through .Value, so both must
        ' hold a value; RefreshControls sets them to False on the first pass. With Option Strict
        ' Off, combo SelectedValue objects are converted to the Save parameter types at run time.
        pr = dataobject.Save(.ConsignmentClientIDComboBox.SelectedValue, .OriginatorClientIDComboBox.SelectedValue, .SalesOrderID, .IsNonConforming.Value, .LocationIDComboBox.SelectedValue, .CollectionAddressIDComboBox.SelectedValue, .ExpectedPalletCountTextBox.Value, .IsChargeableCheckBox.IsChecked.Value, .NonConformanceNotes, .OrderNotes, .SalesOrderTypeIDComboBox.SelectedValue, .RepatriatedFromClientIDComboBox.SelectedValue, .SalesOrderLoadID, .TransportCost, .ClientInvoiceGroupIDComboBox.SelectedValue, .ClientInvoiceGroupTypeIDComboBox.SelectedValue)

        ' On success, the returned value replaces SalesOrderID, so a later save from this editor
        ' passes that ID.
        If pr.Success Then

          '// complete, set the ID field with the newly created one
          .SalesOrderID = pr.ReturnValue

          '// various ok, flag as clean
          controller.IsDirty = False

        Else

          ' Only failures that are not validation results are logged, but the user message is
          ' shown in every failure case.
          If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
          MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False) '// this found a problem but it has already put the message up, return false

        End If

        ' Copied on success and failure alike, so a previous row version failure does not persist
        ' after a successful save.
        _cfg.HasRowVersionValidation = pr.HasRowVersionValidation '// we don't abort so let the user try to resolve it, but don't let the DefaultButton_Click event close this form

        Return pr.Success

      End With '//  _cfg.Fields

    End Function

#End Region '// Save

  End Class

End Namespace
