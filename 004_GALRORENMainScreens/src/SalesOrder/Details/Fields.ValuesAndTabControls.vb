' Declares one part of the partial Fields class in the SalesOrder.Details namespace, declared as
' implementing IFields, and holds no logic of its own. It carries two kinds of auto-implemented
' properties: nullable values describing the loaded sales order (identifiers, flags, counts, a
' name and a file path), and references to screen controls, most inputs paired with a Label
' property carrying a _Label suffix. Nothing in this part creates or assigns any of them, so each
' starts as Nothing until other code sets it. The imports supply the typed text box, combo box,
' list box, check box, label and button classes used in the declarations.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ListBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.CheckBoxes
Namespace SalesOrder.Details
    Partial Public Class Fields
        Implements IFields

#Region "Properties"
        ''' <summary>
        ''' Each flag is a Nullable(Of Boolean) with three states, where Nothing means not set;
        ''' comparing an unset flag with = yields Nothing rather than False, so use HasValue or
        ''' GetValueOrDefault when a plain Boolean is needed.
        ''' </summary>
        Public Property IsQuarantineTransferRemove As System.Nullable(Of Boolean)
        Public Property IsRepatriationTransfer As System.Nullable(Of Boolean)
        Public Property IsServiceContractTransfer As System.Nullable(Of Boolean)
        Public Property IsTHN As System.Nullable(Of Boolean)
        ''' <summary>
        ''' Stored as its own value; nothing here derives it from IsTHN or keeps the two consistent.
        ''' </summary>
        Public Property IsTHNAndIsIncoming As System.Nullable(Of Boolean)
        Public Property IsTransfer As System.Nullable(Of Boolean)
        ''' <summary>
        ''' Identifiers are Nullable(Of Integer), so Nothing marks an absent record and stays
        ''' distinct from an ID of 0.
        ''' </summary>
        Public Property LocationID As System.Nullable(Of Integer)
        Public Property OriginatorClientID As System.Nullable(Of Integer)
        Public Property RepatriatedFromClientID As System.Nullable(Of Integer)
        ''' <summary>
        ''' A String property with no initializer defaults to Nothing, so callers should allow for
        ''' that before using it.
        ''' </summary>
        Public Property SalesOrderFullName As System.String
        Public Property SalesOrderID As System.Nullable(Of Integer)
        ''' <summary>
        ''' Counts are nullable too; Nothing means the count has not been set, which code must not
        ''' treat as zero by accident.
        ''' </summary>
        Public Property SalesOrderLineForeignAssetCount As System.Nullable(Of Integer)
        Public Property SalesOrderLineNotCheckedInCount As System.Nullable(Of Integer)
        Public Property SalesOrderStatusID As System.Nullable(Of Integer)
        Public Property SalesOrderTransferLineCount As System.Nullable(Of Integer)
        Public Property SalesOrderTypeID As System.Nullable(Of Integer)
        Public Property TrafficLightID As System.Nullable(Of Integer)
        Public Property SourceFilePath As System.String
        Public Property IsInvoiceGroup As System.Nullable(Of Boolean)
        Public Property FileSubTypeID As System.Nullable(Of Integer)
#End Region

#Region "Fields"
        ''' <summary>
        ''' Although the region is headed Fields, every entry is an auto-implemented property, so
        ''' the references can be replaced from outside at any time.
        ''' </summary>
        Public Property ActualDeliveryDateTimeTextBox_Label As Label
        ''' <summary>
        ''' The Nullable(Of DateTime) type argument lets the date box hold no date at all.
        ''' </summary>
        Public Property ActualDeliveryDateTimeTextBox As MaskedDateTimeTextBox(Of System.Nullable(Of DateTime))
        Public Property ConsignmentClientNameTextBox_Label As Label
        Public Property ConsignmentClientNameTextBox As NonMaskedTextBox
        Public Property DeliveryPalletCountTextBox_Label As Label
        ''' <summary>
        ''' Numeric boxes use non-nullable Int32 or Decimal type arguments, unlike the date boxes,
        ''' so their typed value has no empty state of its own.
        ''' </summary>
        Public Property DeliveryPalletCountTextBox As MaskedNumericTextBox(Of System.Int32)
        Public Property ExpectedPalletCountTextBox_Label As Label
        Public Property ExpectedPalletCountTextBox As MaskedNumericTextBox(Of System.Int32)
        Public Property IsChargeableCheckBox_Label As Label
        Public Property IsChargeableCheckBox As CheckBox
        Public Property IsNonConformingCheckBox_Label As Label
        Public Property IsNonConformingCheckBox As CheckBox
        Public Property LocationNameTextBox_Label As Label
        Public Property LocationNameTextBox As NonMaskedTextBox
        Public Property NonConformanceNotesTextBox_Label As Label
        Public Property NonConformanceNotesTextBox As NonMaskedTextBox
        Public Property OrderDateTimeTextBox_Label As Label
        Public Property OrderDateTimeTextBox As MaskedDateTimeTextBox(Of System.Nullable(Of DateTime))
        Public Property OrderNotesTextBox_Label As Label
        Public Property OrderNotesTextBox As NonMaskedTextBox
        Public Property OriginatorClientNameTextBox_Label As Label
        Public Property OriginatorClientNameTextBox As NonMaskedTextBox
        Public Property RepatriatedFromClientNameTextBox_Label As Label
        Public Property RepatriatedFromClientNameTextBox As NonMaskedTextBox
        ''' <summary>
        ''' The load selector combines a text box and a button, while the chosen ID is kept apart in
        ''' SalesOrderLoadID; nothing here links the displayed text to that ID, so code changing one
        ''' has to update the other.
        ''' </summary>
        Public Property SalesOrderLoadIDSelector_Label As Label
        Public Property SalesOrderLoadIDSelector As NonMaskedTextBox
        Public Property SalesOrderLoadIDSelector_Button As Button
        Public Property SalesOrderLoadID As System.Nullable(Of Integer)
        Public Property SalesOrderNoTextBox_Label As Label
        Public Property SalesOrderNoTextBox As MaskedNumericTextBox(Of System.Int32)
        Public Property SalesOrderStatusNameTextBox_Label As Label
        Public Property SalesOrderStatusNameTextBox As NonMaskedTextBox
        Public Property SalesOrderTypeNameTextBox_Label As Label
        Public Property SalesOrderTypeNameTextBox As NonMaskedTextBox
        Public Property ScheduledCollectionDateTextBox_Label As Label
        Public Property ScheduledCollectionDateTextBox As MaskedDateTimeTextBox(Of System.Nullable(Of DateTime))
        Public Property ScheduledDeliveryDateTextBox_Label As Label
        Public Property ScheduledDeliveryDateTextBox As MaskedDateTimeTextBox(Of System.Nullable(Of DateTime))
        Public Property TransportCostTextBox_Label As Label
        ''' <summary>
        ''' Decimal keeps money and weight values in exact base-ten form, avoiding the binary
        ''' rounding of Double.
        ''' </summary>
        Public Property TransportCostTextBox As MaskedNumericTextBox(Of System.Decimal)
        Public Property UnloadedWeightTextBox_Label As Label
        Public Property UnloadedWeightTextBox As MaskedNumericTextBox(Of System.Decimal)
        Public Property WeighbridgeTicketNameTextBox_Label As Label
        Public Property WeighbridgeTicketNameTextBox As NonMaskedTextBox
        Public Property CollectionAddressIDComboBox_Label As Label
        Public Property CollectionAddressIDComboBox As ComboBox
        Public Property ClientInvoiceGroupTypeIDComboBox_Label As Label
        ''' <summary>
        ''' Group type and group are separate combo boxes, and no dependency between their contents
        ''' is set up in this part.
        ''' </summary>
        Public Property ClientInvoiceGroupTypeIDComboBox As ComboBox
        Public Property ClientInvoiceGroupIDComboBox_Label As Label
        Public Property ClientInvoiceGroupIDComboBox As ComboBox
        Public Property FileListBox_Label As Label
        Public Property FileListBox As ListBox
        Public Property ActualDeliveryTextTextBox_Label As Label
        Public Property ActualDeliveryTextTextBox As NonMaskedTextBox
        Public Property AddedTextTextBox_Label As Label
        Public Property AddedTextTextBox As NonMaskedTextBox
        Public Property CancelledTextTextBox_Label As Label
        Public Property CancelledTextTextBox As NonMaskedTextBox
        Public Property CheckedInTextTextBox_Label As Label
        Public Property CheckedInTextTextBox As NonMaskedTextBox
        Public Property ConfirmedTextTextBox_Label As Label
        Public Property ConfirmedTextTextBox As NonMaskedTextBox
        Public Property DisposalReportSentTextTextBox_Label As Label
        Public Property DisposalReportSentTextTextBox As NonMaskedTextBox
        ''' <summary>
        ''' These _Text boxes are NonMaskedTextBox controls, so they hold free text rather than
        ''' typed dates like the masked date boxes above.
        ''' </summary>
        Public Property LastUpdatedTextTextBox_Label As Label
        Public Property LastUpdatedTextTextBox As NonMaskedTextBox
        Public Property RepatriationReportSentTextTextBox_Label As Label
        Public Property RepatriationReportSentTextTextBox As NonMaskedTextBox
        Public Property TriageConsignmentReportSentTextTextBox_Label As Label
#End Region

    End Class
End Namespace
