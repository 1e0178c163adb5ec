Namespace ClientInvoice.Details
Partial Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields 

        ''' <summary>
        ''' Other parts of this partial class can read and write these private fields directly.
        ''' Logic added to a property setter therefore does not run when the field itself is
        ''' assigned, so check for direct field writes before relying on a setter.
        ''' </summary>
        Private _ClientInvoice_ConfirmedButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Starts as Nothing, as every reference field here does, and stays Nothing until its
        ''' property or another part of the partial class assigns it. Code that touches a member of
        ''' the button before the form is wired up gets a NullReferenceException.
        ''' </summary>
        Private _EditClientInvoice_StatementApprovedButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Holds only a reference. This class never adds the button to any form's Controls
        ''' collection, so a button assigned here appears on screen only if something else places it
        ''' there.
        ''' </summary>
        Private _ClientInvoice_CancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Private _Main_EditSalesOrderButton As RalnoRo.WinForms.Controls.Buttons.Button
        Private _Main_ViewSalesOrderButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Each button field is independent, so assigning one never changes another. Two fields may
        ''' even hold the same button. Replacing it through one property then leaves the other field
        ''' still pointing at it.
        ''' </summary>
        Private _ClientInvoiceSummaryLine_ExportClientInvoiceSummaryLineButton As RalnoRo.WinForms.Controls.Buttons.Button
        Private _ClientInvoiceQuery_AddClientInvoiceQueryButton As RalnoRo.WinForms.Controls.Buttons.Button
        Private _ClientInvoiceDebitLine_AddClientInvoiceDebitLineButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' The debit-line and credit-line add buttons are separate fields even though their types
        ''' match. Assigning one never assigns the other, so a form that uses one control for both
        ''' must assign it twice.
        ''' </summary>
        Private _ClientInvoiceCreditLine_AddClientInvoiceCreditLineButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' The identifiers are Integer?, so Nothing means no record is linked. Reading .Value while
        ''' the property is Nothing throws InvalidOperationException. Test HasValue first, or use
        ''' GetValueOrDefault(), which gives 0 for Nothing.
        ''' </summary>
        Private _ClientID As Integer?
        ''' <summary>
        ''' Until assigned, both group and invoice identifiers are Nothing. Comparing one with =
        ''' while it is Nothing gives Nothing, not False. With the field unset, ClientInvoiceGroupID
        ''' = 5 gives Nothing and ClientInvoiceGroupID &lt;&gt; 5 also gives Nothing, so an If
        ''' treats both tests as false. Use Is Nothing or HasValue to catch the unset case.
        ''' </summary>
        Private _ClientInvoiceGroupID As Integer?
        ''' <summary>
        ''' GetValueOrDefault takes a fallback argument. ClientInvoiceID.GetValueOrDefault(-1)
        ''' returns -1 when unset and the stored number otherwise, which keeps a missing record
        ''' apart from a stored 0 where that difference matters.
        ''' </summary>
        Private _ClientInvoiceID As Integer?
        ''' <summary>
        ''' The flags are Boolean? rather than Boolean, so each can be True, False or Nothing, with
        ''' Nothing meaning not yet set. In an If test, Nothing counts as False. Not Nothing stays
        ''' Nothing, Nothing And False is False, and Nothing Or True is True. Write flag = True or
        ''' GetValueOrDefault() when the unset case must be handled on purpose.
        ''' </summary>
        Private _HasClientInvoiceEmail As Boolean?
        ''' <summary>
        ''' Each Boolean? field begins as Nothing, not False, so a new instance reports IsComplete
        ''' as unset. While it is Nothing, both If IsComplete Then and If Not IsComplete Then skip
        ''' their bodies, so neither branch runs for that state.
        ''' </summary>
        Private _IsComplete As Boolean?
        ''' <summary>
        ''' IsInvoiceConfirmed is a separate field from IsStatementConfirmed. Nothing here ties
        ''' invoice-level confirmation to statement-level confirmation, so each must be written and
        ''' read on its own.
        ''' </summary>
        Private _IsInvoiceConfirmed As Boolean?
        ''' <summary>
        ''' IsInvoiceGroup is stored independently of ClientInvoiceGroupID. A True flag does not
        ''' require the ID to have a value, and an ID with a value does not set the flag.
        ''' </summary>
        Private _IsInvoiceGroup As Boolean?
        ''' <summary>
        ''' IsInvoiceSent has no link to InvoiceSentTextTextBox. Setting the flag writes no text
        ''' into that box, and the box's contents never change the flag.
        ''' </summary>
        Private _IsInvoiceSent As Boolean?
        Private _IsManual As Boolean?
        Private _IsManufacturerClient As Boolean?
        ''' <summary>
        ''' AndAlso skips its right side only when the left side is False. IsManual AndAlso
        ''' IsSeparate with IsManual = False gives False without reading IsSeparate. With IsManual =
        ''' Nothing it reads IsSeparate and gives False if that is False, otherwise Nothing.
        ''' </summary>
        Private _IsSeparate As Boolean?
        Private _IsStatementApprovalExceeded As Boolean?
        ''' <summary>
        ''' Warning and Exceeded are separate fields. Nothing here makes Exceeded imply Warning or
        ''' clears one when the other is set, so a reader can find both True, both False, or either
        ''' one Nothing.
        ''' </summary>
        Private _IsStatementApprovalWarning As Boolean?
        ''' <summary>
        ''' The statement status flags are independent fields, and nothing in this class keeps them
        ''' mutually exclusive. Pending, Confirmed, ConfirmedPendingFile, Cancelled and OpenQuery
        ''' can all hold True, False or Nothing at the same time. Any rule that only one applies
        ''' must be kept by whoever sets them.
        ''' </summary>
        Private _IsStatementCancelled As Boolean?
        Private _IsStatementConfirmed As Boolean?
        ''' <summary>
        ''' Worked case: with IsStatementConfirmed = True and IsStatementConfirmedPendingFile =
        ''' Nothing, the test IsStatementConfirmed AndAlso Not IsStatementConfirmedPendingFile gives
        ''' True AndAlso Nothing, which is Nothing. An If therefore treats the statement as not
        ''' fully confirmed until the pending-file flag is explicitly False.
        ''' </summary>
        Private _IsStatementConfirmedPendingFile As Boolean?
        Private _IsStatementOpenQuery As Boolean?
        Private _IsStatementPending As Boolean?
        ''' <summary>
        ''' PendingMissingPrices is a flag alongside IsStatementPending, not a sub-state that the
        ''' class enforces. It can be True while IsStatementPending is False or Nothing.
        ''' </summary>
        Private _IsStatementPendingMissingPrices As Boolean?
        ''' <summary>
        ''' This value is stored apart from IsAccrueToActivityDatesCheckBox. Nothing in this class
        ''' copies the check box state into it or keeps the two in step, so it changes only when
        ''' something assigns the property.
        ''' </summary>
        Private _PrevIsAccrueToActivityDates As Boolean?
        ''' <summary>
        ''' A Nullable Integer that has no value boxes to Nothing when assigned to an Object. One
        ''' that has a value boxes to a plain Integer, so code that receives SalesOrderID as Object
        ''' must test for Nothing before unboxing.
        ''' </summary>
        Private _SalesOrderID As Integer?
        ''' <summary>
        ''' TrafficLightID is only a stored number here. This class defines no meaning or mapping
        ''' for its values, so any interpretation lives with the code that sets and reads it.
        ''' </summary>
        Private _TrafficLightID As Integer?
        Private _FileSubTypeID As Integer?
        ''' <summary>
        ''' IsClientVisible has no connection to any control's Visible property. Setting it shows or
        ''' hides nothing by itself.
        ''' </summary>
        Private _IsClientVisible As Boolean?
        ''' <summary>
        ''' IsInvoice, IsStatement and IsInvoiceGroup are separate nullable flags with no link
        ''' between them. This class never derives one from another, and it does not stop two of
        ''' them being True together.
        ''' </summary>
        Private _IsInvoice As Boolean?
        ''' <summary>
        ''' IsInvoice and IsStatement can both be Nothing. A chain such as If IsInvoice Then, ElseIf
        ''' IsStatement Then, Else falls to the Else branch both when neither flag has been set and
        ''' when both are False.
        ''' </summary>
        Private _IsStatement As Boolean?
        ''' <summary>
        ''' Each caption label and its control are held in separate properties. Setting one never
        ''' sets, replaces or checks the other, so a label and its field can point at unrelated
        ''' controls or be Nothing on their own.
        ''' </summary>
        Private _ClientInvoiceGroupNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Label and control fields are declared in pairs, but the pairing exists only in the
        ''' names. The compiler treats each one as an unrelated field.
        ''' </summary>
        Private _ClientInvoiceGroupNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Private _ClientInvoiceGroupTypeNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Private _ClientInvoiceGroupTypeNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Private _ClientNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Private _ClientNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Private _ClientPORefTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The field holds the text box control, not the reference text itself. Reading the text
        ''' means going through the control, which needs the control to have been assigned first.
        ''' </summary>
        Private _ClientPORefTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Private _FromDateTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The date boxes take Date? as their type argument, while the numeric boxes take
        ''' non-nullable types. The type argument is part of each property's declared type, so
        ''' changing it also changes the type that every assignment to the property must match.
        ''' </summary>
        Private _FromDateTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)
        Private _FullAddressTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Private _FullAddressTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Private _InvoiceDateTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Comparing two Date? values gives Nothing when either side has no value. With an invoice
        ''' date set and a due date unset, a due-on-or-after-invoice test using &gt;= yields
        ''' Nothing, which an If treats as False.
        ''' </summary>
        Private _InvoiceDateTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)
        Private _InvoiceDueDateTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' This class does not check that the due date box holds a date on or after the invoice
        ''' date box. Date ordering between these boxes is kept, if at all, by the code that fills
        ''' them.
        ''' </summary>
        Private _InvoiceDueDateTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)
        Private _InvoiceFrequencyNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Private _InvoiceFrequencyNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Private _InvoiceRefTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Private _InvoiceRefTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Private _InvoiceStatusNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Private _InvoiceStatusNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Private _InvoiceTypeNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Private _InvoiceTypeNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Private _IsAccrueToActivityDatesCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Private _IsAccrueToActivityDatesCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Private _SageInvoiceNoTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Private _SageInvoiceNoTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Private _SalesOrderNoTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The type argument here is Integer, not Integer?, while SalesOrderID is Integer?. Moving
        ''' the ID into a value of this type needs .Value, which throws on Nothing, or
        ''' GetValueOrDefault(), which turns Nothing into 0.
        ''' </summary>
        Private _SalesOrderNoTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Private _StatementDateTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' StatementDateTextBox is independent of FromDateTextBox and ToDateTextBox. Nothing here
        ''' keeps the statement date inside the from-to range.
        ''' </summary>
        Private _StatementDateTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)
        Private _StatementVersionNoTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The version box uses Integer, so its type argument has no empty value. Through the type
        ''' alone, a version of 0 cannot be told apart from an unset number, and the largest value
        ''' it can carry is 2,147,483,647.
        ''' </summary>
        Private _StatementVersionNoTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Private _ToDateTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The from and to dates are separate boxes. Nothing here requires the from date to be on
        ''' or before the to date, or either box to hold a date at all.
        ''' </summary>
        Private _ToDateTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)
        Private _TotalPriceExcVATTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The money and rate boxes use Decimal, which stores base-10 digits exactly. For example,
        ''' 0.1 + 0.2 gives exactly 0.3 as a Decimal, but 0.30000000000000004 as a Double. Keep
        ''' amounts moved in or out of these boxes as Decimal so totals do not pick up binary
        ''' rounding.
        ''' </summary>
        Private _TotalPriceExcVATTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Private _TotalPriceIncVATTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Decimal arithmetic can still need rounding, and Math.Round defaults to
        ''' round-half-to-even. Math.Round(2.345D, 2) gives 2.34, while passing
        ''' MidpointRounding.AwayFromZero gives 2.35. Pick the rule deliberately when working out
        ''' VAT amounts.
        ''' </summary>
        Private _TotalPriceIncVATTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Private _TotalPriceVATTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Decimal keeps the scale it was given. 1.50D and 1.5D compare equal but print as 1.50 and
        ''' 1.5, so the format used decides how many places a total shows, not the stored value.
        ''' </summary>
        Private _TotalPriceVATTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Private _VATRateTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The rate box is typed like the money boxes, but this class fixes no scale for it.
        ''' Whether a rate is held as a whole percentage or as a fraction is decided by the code
        ''' that fills and reads it.
        ''' </summary>
        Private _VATRateTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Private _FileListBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Private _FileListBox As RalnoRo.WinForms.Controls.ListBoxes.ListBox
        Private _ApprovalMethodNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Private _ApprovalMethodNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Private _ApprovalNotesTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' ApprovalMethodNameTextBox and ApprovalNotesTextBox are separate controls. This class
        ''' writes text into neither of them.
        ''' </summary>
        Private _ApprovalNotesTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Private _InvoiceSentTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Private _InvoiceSentTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Private _LastUpdatedTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' These are NonMaskedTextBox controls, unlike the MaskedDateTimeTextBox boxes above, so
        ''' their type carries no Date type argument. Any date read from them must be parsed before
        ''' it can be compared as a Date.
        ''' </summary>
        Private _LastUpdatedTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        ''' <summary>
        ''' Like every field here, this label starts as Nothing. It changes only through its
        ''' property or a direct write from another part of the partial class.
        ''' </summary>
        Private _StatementApprovedContactNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' None of these properties has an Implements clause, so none of them fulfils a member of
        ''' IFields. Renaming or removing one does not affect how the class satisfies that
        ''' interface.
        ''' </summary>
        Public Property ClientInvoice_ConfirmedButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                ' Returns the field as stored, so before any assignment this is Nothing. Code that
                ' attaches handlers to the button must check for that first.
                Return _ClientInvoice_ConfirmedButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                _ClientInvoice_ConfirmedButton = value
            End Set
        End Property

        ''' <summary>
        ''' Like every setter here, this stores the reference as given. It does no null check, so
        ''' Nothing is accepted. The button it replaces is not disposed, not removed from any
        ''' container and not unhooked from its event handlers.
        ''' </summary>
        Public Property EditClientInvoice_StatementApprovedButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _EditClientInvoice_StatementApprovedButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                _EditClientInvoice_StatementApprovedButton = value
            End Set
        End Property

        ''' <summary>
        ''' Event handlers attached to an earlier button stay on that button when a new one is
        ''' assigned here. The new button arrives with none of them, so they must be attached again
        ''' to take effect.
        ''' </summary>
        Public Property ClientInvoice_CancelButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _ClientInvoice_CancelButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                _ClientInvoice_CancelButton = value
            End Set
        End Property

        ''' <summary>
        ''' The edit and view sales order buttons are stored separately. Nothing here enables one,
        ''' disables the other or checks SalesOrderID before either is used.
        ''' </summary>
        Public Property Main_EditSalesOrderButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _Main_EditSalesOrderButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                _Main_EditSalesOrderButton = value
            End Set
        End Property

        Public Property Main_ViewSalesOrderButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _Main_ViewSalesOrderButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                _Main_ViewSalesOrderButton = value
            End Set
        End Property

        Public Property ClientInvoiceSummaryLine_ExportClientInvoiceSummaryLineButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _ClientInvoiceSummaryLine_ExportClientInvoiceSummaryLineButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                _ClientInvoiceSummaryLine_ExportClientInvoiceSummaryLineButton = value
            End Set
        End Property

        ''' <summary>
        ''' Assigning this button has no effect on IsStatementOpenQuery. Nothing in this class sets
        ''' that flag from this button or from any other control.
        ''' </summary>
        Public Property ClientInvoiceQuery_AddClientInvoiceQueryButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _ClientInvoiceQuery_AddClientInvoiceQueryButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                _ClientInvoiceQuery_AddClientInvoiceQueryButton = value
            End Set
        End Property

        Public Property ClientInvoiceDebitLine_AddClientInvoiceDebitLineButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _ClientInvoiceDebitLine_AddClientInvoiceDebitLineButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                _ClientInvoiceDebitLine_AddClientInvoiceDebitLineButton = value
            End Set
        End Property

        Public Property ClientInvoiceCreditLine_AddClientInvoiceCreditLineButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _ClientInvoiceCreditLine_AddClientInvoiceCreditLineButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
                _ClientInvoiceCreditLine_AddClientInvoiceCreditLineButton = value
            End Set
        End Property

        ''' <summary>
        ''' The setter accepts any value, including Nothing, zero and negatives, without validation.
        ''' Later assignments simply overwrite earlier ones, and no change is signalled.
        ''' </summary>
        Public Property ClientID As Integer?
            Get
                ' Nullable(Of Integer) is a structure, so the getter returns a copy of the value.
                ' Changing the returned value never changes the stored field.
                Return _ClientID
            End Get
            Set(value As Integer?)
                _ClientID = value
            End Set
        End Property

        ''' <summary>
        ''' A group ID of 0 is stored as a real value, and HasValue reports True for it. Code that
        ''' means "no group" must therefore test for Nothing, not for 0.
        ''' </summary>
        Public Property ClientInvoiceGroupID As Integer?
            Get
                Return _ClientInvoiceGroupID
            End Get
            Set(value As Integer?)
                _ClientInvoiceGroupID = value
            End Set
        End Property

        ''' <summary>
        ''' This is stored separately from ClientInvoiceGroupID, and nothing here requires only one
        ''' of the two to be set. Both can hold values at once, or both can be Nothing.
        ''' </summary>
        Public Property ClientInvoiceID As Integer?
            Get
                Return _ClientInvoiceID
            End Get
            Set(value As Integer?)
                _ClientInvoiceID = value
            End Set
        End Property

        ''' <summary>
        ''' HasClientInvoiceEmail is only stored. Nothing here inspects an address or decides from
        ''' this flag whether anything can be sent.
        ''' </summary>
        Public Property HasClientInvoiceEmail As Boolean?
            Get
                Return _HasClientInvoiceEmail
            End Get
            Set(value As Boolean?)
                _HasClientInvoiceEmail = value
            End Set
        End Property

        ''' <summary>
        ''' IsComplete has no link to the statement or invoice status flags. Setting it True leaves
        ''' all of them exactly as they were.
        ''' </summary>
        Public Property IsComplete As Boolean?
            Get
                Return _IsComplete
            End Get
            Set(value As Boolean?)
                _IsComplete = value
            End Set
        End Property

        Public Property IsInvoiceConfirmed As Boolean?
            Get
                Return _IsInvoiceConfirmed
            End Get
            Set(value As Boolean?)
                _IsInvoiceConfirmed = value
            End Set
        End Property

        Public Property IsInvoiceGroup As Boolean?
            Get
                Return _IsInvoiceGroup
            End Get
            Set(value As Boolean?)
                _IsInvoiceGroup = value
            End Set
        End Property

        Public Property IsInvoiceSent As Boolean?
            Get
                Return _IsInvoiceSent
            End Get
            Set(value As Boolean?)
                _IsInvoiceSent = value
            End Set
        End Property

        ''' <summary>
        ''' IsManual is stored without any effect on controls. No box here becomes read-only or
        ''' editable when it changes.
        ''' </summary>
        Public Property IsManual As Boolean?
            Get
                Return _IsManual
            End Get
            Set(value As Boolean?)
                _IsManual = value
            End Set
        End Property

        Public Property IsManufacturerClient As Boolean?
            Get
                Return _IsManufacturerClient
            End Get
            Set(value As Boolean?)
                _IsManufacturerClient = value
            End Set
        End Property

        Public Property IsSeparate As Boolean?
            Get
                Return _IsSeparate
            End Get
            Set(value As Boolean?)
                _IsSeparate = value
            End Set
        End Property

        Public Property IsStatementApprovalExceeded As Boolean?
            Get
                Return _IsStatementApprovalExceeded
            End Get
            Set(value As Boolean?)
                _IsStatementApprovalExceeded = value
            End Set
        End Property

        Public Property IsStatementApprovalWarning As Boolean?
            Get
                Return _IsStatementApprovalWarning
            End Get
            Set(value As Boolean?)
                _IsStatementApprovalWarning = value
            End Set
        End Property

        ''' <summary>
        ''' Worked case: after IsStatementPending = True and then IsStatementCancelled = True, both
        ''' getters return True. Reset the other status flags explicitly if a cancelled statement
        ''' must read as nothing else.
        ''' </summary>
        Public Property IsStatementCancelled As Boolean?
            Get
                Return _IsStatementCancelled
            End Get
            Set(value As Boolean?)
                _IsStatementCancelled = value
            End Set
        End Property

        Public Property IsStatementConfirmed As Boolean?
            Get
                Return _IsStatementConfirmed
            End Get
            Set(value As Boolean?)
                _IsStatementConfirmed = value
            End Set
        End Property

        Public Property IsStatementConfirmedPendingFile As Boolean?
            Get
                Return _IsStatementConfirmedPendingFile
            End Get
            Set(value As Boolean?)
                _IsStatementConfirmedPendingFile = value
            End Set
        End Property

        Public Property IsStatementOpenQuery As Boolean?
            Get
                Return _IsStatementOpenQuery
            End Get
            Set(value As Boolean?)
                _IsStatementOpenQuery = value
            End Set
        End Property

        Public Property IsStatementPending As Boolean?
            Get
                Return _IsStatementPending
            End Get
            Set(value As Boolean?)
                _IsStatementPending = value
            End Set
        End Property

        Public Property IsStatementPendingMissingPrices As Boolean?
            Get
                Return _IsStatementPendingMissingPrices
            End Get
            Set(value As Boolean?)
                _IsStatementPendingMissingPrices = value
            End Set
        End Property

        ''' <summary>
        ''' Setting this property never touches IsAccrueToActivityDatesCheckBox, and setting the
        ''' check box never touches this property.
        ''' </summary>
        Public Property PrevIsAccrueToActivityDates As Boolean?
            Get
                Return _PrevIsAccrueToActivityDates
            End Get
            Set(value As Boolean?)
                _PrevIsAccrueToActivityDates = value
            End Set
        End Property

        ''' <summary>
        ''' Arithmetic on Integer? carries Nothing through. SalesOrderID + 1 is Nothing while the
        ''' field is unset, and 43 when it holds 42.
        ''' </summary>
        Public Property SalesOrderID As Integer?
            Get
                Return _SalesOrderID
            End Get
            Set(value As Integer?)
                _SalesOrderID = value
            End Set
        End Property

        Public Property TrafficLightID As Integer?
            Get
                Return _TrafficLightID
            End Get
            Set(value As Integer?)
                _TrafficLightID = value
            End Set
        End Property

        ''' <summary>
        ''' This is an Integer? like the other identifiers. It has no link to FileListBox in this
        ''' class and is never set from it.
        ''' </summary>
        Public Property FileSubTypeID As Integer?
            Get
                Return _FileSubTypeID
            End Get
            Set(value As Integer?)
                _FileSubTypeID = value
            End Set
        End Property

        ''' <summary>
        ''' This flag follows the same three-state rule as the others, so Nothing here is not the
        ''' same as False unless the reader treats it that way.
        ''' </summary>
        Public Property IsClientVisible As Boolean?
            Get
                Return _IsClientVisible
            End Get
            Set(value As Boolean?)
                _IsClientVisible = value
            End Set
        End Property

        Public Property IsInvoice As Boolean?
            Get
                Return _IsInvoice
            End Get
            Set(value As Boolean?)
                _IsInvoice = value
            End Set
        End Property

        ''' <summary>
        ''' Comparing two Boolean? values with = gives Nothing whenever either side is Nothing, even
        ''' when both are. IsInvoice = IsStatement with both unset yields Nothing, not True, so an
        ''' If treats the two as unequal.
        ''' </summary>
        Public Property IsStatement As Boolean?
            Get
                Return _IsStatement
            End Get
            Set(value As Boolean?)
                _IsStatement = value
            End Set
        End Property

        ''' <summary>
        ''' Assigning a label stores only the reference. It does not change the label's text to
        ''' match the control it sits beside.
        ''' </summary>
        Public Property ClientInvoiceGroupNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _ClientInvoiceGroupNameTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _ClientInvoiceGroupNameTextBox_Label = value
            End Set
        End Property

        Public Property ClientInvoiceGroupNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Get
                Return _ClientInvoiceGroupNameTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
                _ClientInvoiceGroupNameTextBox = value
            End Set
        End Property

        Public Property ClientInvoiceGroupTypeNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _ClientInvoiceGroupTypeNameTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _ClientInvoiceGroupTypeNameTextBox_Label = value
            End Set
        End Property

        Public Property ClientInvoiceGroupTypeNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Get
                Return _ClientInvoiceGroupTypeNameTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
                _ClientInvoiceGroupTypeNameTextBox = value
            End Set
        End Property

        Public Property ClientNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _ClientNameTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _ClientNameTextBox_Label = value
            End Set
        End Property

        Public Property ClientNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Get
                Return _ClientNameTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
                _ClientNameTextBox = value
            End Set
        End Property

        Public Property ClientPORefTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _ClientPORefTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _ClientPORefTextBox_Label = value
            End Set
        End Property

        Public Property ClientPORefTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Get
                Return _ClientPORefTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
                _ClientPORefTextBox = value
            End Set
        End Property

        Public Property FromDateTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _FromDateTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _FromDateTextBox_Label = value
            End Set
        End Property

        Public Property FromDateTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)
            Get
                Return _FromDateTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?))
                _FromDateTextBox = value
            End Set
        End Property

        Public Property FullAddressTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _FullAddressTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _FullAddressTextBox_Label = value
            End Set
        End Property

        Public Property FullAddressTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Get
                Return _FullAddressTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
                _FullAddressTextBox = value
            End Set
        End Property

        Public Property InvoiceDateTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _InvoiceDateTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _InvoiceDateTextBox_Label = value
            End Set
        End Property

        Public Property InvoiceDateTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)
            Get
                Return _InvoiceDateTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?))
                _InvoiceDateTextBox = value
            End Set
        End Property

        Public Property InvoiceDueDateTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _InvoiceDueDateTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _InvoiceDueDateTextBox_Label = value
            End Set
        End Property

        ''' <summary>
        ''' The due date box is assigned independently of the invoice date box. No due date is
        ''' worked out here from the invoice date or from the frequency box.
        ''' </summary>
        Public Property InvoiceDueDateTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)
            Get
                Return _InvoiceDueDateTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?))
                _InvoiceDueDateTextBox = value
            End Set
        End Property

        Public Property InvoiceFrequencyNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _InvoiceFrequencyNameTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _InvoiceFrequencyNameTextBox_Label = value
            End Set
        End Property

        Public Property InvoiceFrequencyNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Get
                Return _InvoiceFrequencyNameTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
                _InvoiceFrequencyNameTextBox = value
            End Set
        End Property

        Public Property InvoiceRefTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _InvoiceRefTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _InvoiceRefTextBox_Label = value
            End Set
        End Property

        Public Property InvoiceRefTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Get
                Return _InvoiceRefTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
                _InvoiceRefTextBox = value
            End Set
        End Property

        Public Property InvoiceStatusNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _InvoiceStatusNameTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _InvoiceStatusNameTextBox_Label = value
            End Set
        End Property

        ''' <summary>
        ''' Status appears both as a name in this text box and as the separate Boolean? flags above.
        ''' This class never writes either one from the other, so they can disagree.
        ''' </summary>
        Public Property InvoiceStatusNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Get
                Return _InvoiceStatusNameTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
                _InvoiceStatusNameTextBox = value
            End Set
        End Property

        Public Property InvoiceTypeNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _InvoiceTypeNameTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _InvoiceTypeNameTextBox_Label = value
            End Set
        End Property

        Public Property InvoiceTypeNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Get
                Return _InvoiceTypeNameTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
                _InvoiceTypeNameTextBox = value
            End Set
        End Property

        Public Property IsAccrueToActivityDatesCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _IsAccrueToActivityDatesCheckBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _IsAccrueToActivityDatesCheckBox_Label = value
            End Set
        End Property

        ''' <summary>
        ''' Assigning a different check box here does not move any state from the old one, including
        ''' anything held in PrevIsAccrueToActivityDates.
        ''' </summary>
        Public Property IsAccrueToActivityDatesCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
            Get
                Return _IsAccrueToActivityDatesCheckBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox)
                _IsAccrueToActivityDatesCheckBox = value
            End Set
        End Property

        Public Property SageInvoiceNoTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _SageInvoiceNoTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _SageInvoiceNoTextBox_Label = value
            End Set
        End Property

        Public Property SageInvoiceNoTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Get
                Return _SageInvoiceNoTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
                _SageInvoiceNoTextBox = value
            End Set
        End Property

        Public Property SalesOrderNoTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _SalesOrderNoTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _SalesOrderNoTextBox_Label = value
            End Set
        End Property

        ''' <summary>
        ''' Assigning this box does not update SalesOrderID, and assigning SalesOrderID does not
        ''' update this box. The two are filled independently.
        ''' </summary>
        Public Property SalesOrderNoTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
            Get
                Return _SalesOrderNoTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer))
                _SalesOrderNoTextBox = value
            End Set
        End Property

        Public Property StatementDateTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _StatementDateTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _StatementDateTextBox_Label = value
            End Set
        End Property

        Public Property StatementDateTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)
            Get
                Return _StatementDateTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?))
                _StatementDateTextBox = value
            End Set
        End Property

        Public Property StatementVersionNoTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _StatementVersionNoTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _StatementVersionNoTextBox_Label = value
            End Set
        End Property

        Public Property StatementVersionNoTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
            Get
                Return _StatementVersionNoTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer))
                ' Assigning a different version box does not copy any number from the previous
                ' box. The setter only swaps the stored reference.
                _StatementVersionNoTextBox = value
            End Set
        End Property

        Public Property ToDateTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _ToDateTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _ToDateTextBox_Label = value
            End Set
        End Property

        Public Property ToDateTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)
            Get
                Return _ToDateTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?))
                _ToDateTextBox = value
            End Set
        End Property

        Public Property TotalPriceExcVATTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _TotalPriceExcVATTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _TotalPriceExcVATTextBox_Label = value
            End Set
        End Property

        ''' <summary>
        ''' The three totals and the rate are separate controls. Nothing in this class derives one
        ''' from another, so each must be set on its own and can disagree with the others.
        ''' </summary>
        Public Property TotalPriceExcVATTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
            Get
                Return _TotalPriceExcVATTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal))
                _TotalPriceExcVATTextBox = value
            End Set
        End Property

        Public Property TotalPriceIncVATTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _TotalPriceIncVATTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _TotalPriceIncVATTextBox_Label = value
            End Set
        End Property

        Public Property TotalPriceIncVATTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
            Get
                Return _TotalPriceIncVATTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal))
                ' Setting the VAT-inclusive box does not check it against the other two totals.
                ' With 100.00 in the VAT-exclusive box and 20.00 in the VAT box, the inclusive box
                ' may still hold any figure until some other code sets it.
                _TotalPriceIncVATTextBox = value
            End Set
        End Property

        Public Property TotalPriceVATTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _TotalPriceVATTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _TotalPriceVATTextBox_Label = value
            End Set
        End Property

        Public Property TotalPriceVATTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
            Get
                Return _TotalPriceVATTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal))
                _TotalPriceVATTextBox = value
            End Set
        End Property

        Public Property VATRateTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _VATRateTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _VATRateTextBox_Label = value
            End Set
        End Property

        Public Property VATRateTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
            Get
                Return _VATRateTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal))
                _VATRateTextBox = value
            End Set
        End Property

        Public Property FileListBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _FileListBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _FileListBox_Label = value
            End Set
        End Property

        ''' <summary>
        ''' The list box reference is stored as given. Nothing here fills it, clears it or ties its
        ''' items to FileSubTypeID.
        ''' </summary>
        Public Property FileListBox As RalnoRo.WinForms.Controls.ListBoxes.ListBox
            Get
                Return _FileListBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.ListBoxes.ListBox)
                _FileListBox = value
            End Set
        End Property

        Public Property ApprovalMethodNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _ApprovalMethodNameTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _ApprovalMethodNameTextBox_Label = value
            End Set
        End Property

        Public Property ApprovalMethodNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Get
                Return _ApprovalMethodNameTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
                _ApprovalMethodNameTextBox = value
            End Set
        End Property

        Public Property ApprovalNotesTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _ApprovalNotesTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _ApprovalNotesTextBox_Label = value
            End Set
        End Property

        Public Property ApprovalNotesTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Get
                Return _ApprovalNotesTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
                ' The notes box and the method-name box may be Nothing at the same time or
                ' independently. Code that fills the approval section must check each box before
                ' using it.
                _ApprovalNotesTextBox = value
            End Set
        End Property

        Public Property InvoiceSentTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _InvoiceSentTextTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _InvoiceSentTextTextBox_Label = value
            End Set
        End Property

        Public Property InvoiceSentTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Get
                Return _InvoiceSentTextTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
                _InvoiceSentTextTextBox = value
            End Set
        End Property

        Public Property LastUpdatedTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _LastUpdatedTextTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                _LastUpdatedTextTextBox_Label = value
            End Set
        End Property

        Public Property LastUpdatedTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Get
                Return _LastUpdatedTextTextBox
            End Get
            Set(value As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
                ' LastUpdatedTextTextBox is assigned only through this setter or by a direct field
                ' write. No timestamp is written into it here when any other property changes.
                _LastUpdatedTextTextBox = value
            End Set
        End Property

        Public Property StatementApprovedContactNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _StatementApprovedContactNameTextBox_Label
            End Get
            Set(value As RalnoRo.WinForms.Controls.Labels.Label)
                ' The label assigned here is the one read back until the next assignment. Nothing
                ' is cleared, disposed or detached when the reference is replaced.
                _StatementApprovedContactNameTextBox_Label = value
            End Set
        End Property
    End Class
End Namespace
