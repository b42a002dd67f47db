' Stand-in for the QuickBooks SDK (Interop.QBFC8), which cannot be had here: the interfaces the program
' calls, member for member (read off src/QuickBooksAPI and src/Download.*). Root namespace Interop.QBFC8.

Public Interface IQBSessionManager
    ''' <summary>
    ''' The SDK's session manager has more members than these, such as DoRequestsFromXMLString and
    ''' GetCurrentCompanyFileName; this stub declares only the calls the program makes, so code that
    ''' needs any other member will not compile against it.
    ''' </summary>
    Sub OpenConnection2(AppID As String, AppName As String, connType As ENConnectionType)
    Sub BeginSession(qbFile As String, openMode As ENOpenMode)
    Sub EndSession()
    Sub CloseConnection()
    Function CreateMsgSetRequest(Country As String, qbXMLMajorVersion As Short, qbXMLMinorVersion As Short) As IMsgSetRequest
    Function DoRequests(request As IMsgSetRequest) As IMsgSetResponse
End Interface

Public Interface IAttributesRqSet
    Property OnError As ENRqOnError
End Interface

''' <summary>
''' Only the request kinds the program builds are declared here; the SDK's request set offers many
''' more Append methods, one for each supported qbXML request.
''' </summary>
Public Interface IMsgSetRequest
    ReadOnly Property Attributes As IAttributesRqSet
    ReadOnly Property RequestList As IRequestList
    Function AppendAccountQueryRq() As IAccountQuery
    Function AppendBillAddRq() As IBillAdd
    Function AppendCheckAddRq() As ICheckAdd
    Function AppendClassQueryRq() As IClassQuery
    Function AppendClassAddRq() As IClassAdd
    Function AppendCreditMemoAddRq() As ICreditMemoAdd
    Function AppendCustomerQueryRq() As ICustomerQuery
    Function AppendCustomerAddRq() As ICustomerAdd
    Function AppendCustomerModRq() As ICustomerMod
    Function AppendEmployeeQueryRq() As IEmployeeQuery
    Function AppendEmployeeAddRq() As IEmployeeAdd
    Function AppendInvoiceAddRq() As IInvoiceAdd
    Function AppendInvoiceQueryRq() As IInvoiceQuery
    Function AppendItemQueryRq() As IItemQuery
    Function AppendJournalEntryAddRq() As IJournalEntryAdd
    Function AppendPaymentMethodQueryRq() As IPaymentMethodQuery
    Function AppendPaymentMethodAddRq() As IPaymentMethodAdd
    Function AppendPreferencesQueryRq() As IPreferencesQuery
    Function AppendReceivePaymentAddRq() As IReceivePaymentAdd
    Function AppendSalesRepQueryRq() As ISalesRepQuery
    Function AppendSalesRepAddRq() As ISalesRepAdd
    Function AppendTxnDelRq() As ITxnDel
    Function AppendVendorQueryRq() As IVendorQuery
    Function AppendVendorAddRq() As IVendorAdd
    Function AppendVendorCreditAddRq() As IVendorCreditAdd
End Interface

Public Interface IRequestList
    Function GetAt(index As Integer) As IRequest
End Interface

Public Interface IRequest
    ReadOnly Property Detail As IQBBase
End Interface

Public Interface IMsgSetResponse
    ReadOnly Property ResponseList As IResponseList
End Interface

Public Interface IResponseList
    ReadOnly Property Count As Integer
    Function GetAt(index As Integer) As IResponse
End Interface

Public Interface IResponse
    ReadOnly Property StatusCode As Integer
    ReadOnly Property StatusMessage As String
    ReadOnly Property Detail As IQBBase
    ReadOnly Property RequestID As String
End Interface

Public Interface IObjectType
    Function GetAsString() As String
End Interface

Public Interface IQBBase
    ReadOnly Property Type As IObjectType
End Interface

Public Interface IQBStringType
    Sub SetValue(val As String)
    Function GetValue() As String
    Function GetMaxLength() As String
End Interface

Public Interface IQBIDType
    Sub SetValue(val As String)
    Function GetValue() As String
End Interface

Public Interface IQBDateType
    Sub SetValue(val As Date)
    Function GetValue() As Date
End Interface

Public Interface IQBBoolType
    Sub SetValue(val As Boolean)
    Function GetValue() As Boolean
End Interface

Public Interface IQBAmountType
    Sub SetValue(val As Double)
    Function GetValue() As Double
End Interface

Public Interface IQBPriceType
    Sub SetValue(val As Double)
End Interface

Public Interface IQBQuanType
    Sub SetValue(val As Double)
End Interface

Public Interface IQBENTxnDelTypeType
    Sub SetValue(val As ENTxnDelType)
End Interface

Public Interface IQBENMatchCriterionType
    Sub SetValue(val As ENMatchCriterion)
End Interface

Public Interface IBSTRList
    Inherits IQBBase
    Sub Add(addValue As String)
End Interface

Public Interface IQBBaseRef
    Inherits IQBBase
    ReadOnly Property FullName As IQBStringType
    ReadOnly Property ListID As IQBIDType
End Interface

Public Interface IAddress
    Inherits IQBBase
    ReadOnly Property Addr1 As IQBStringType
    ReadOnly Property Addr2 As IQBStringType
    ReadOnly Property Addr3 As IQBStringType
    ReadOnly Property Addr4 As IQBStringType
    ReadOnly Property City As IQBStringType
    ReadOnly Property PostalCode As IQBStringType
End Interface

Public Interface IEmployeeAddress
    Inherits IQBBase
    ReadOnly Property Addr1 As IQBStringType
    ReadOnly Property Addr2 As IQBStringType
End Interface

Public Interface IAccountQuery
    Inherits IQBBase
    ReadOnly Property ORAccountListQuery As IORAccountListQuery
    ReadOnly Property IncludeRetElementList As IBSTRList
End Interface

Public Interface IORAccountListQuery
    Inherits IQBBase
    ReadOnly Property FullNameList As IBSTRList
End Interface

Public Interface IClassQuery
    Inherits IQBBase
    ReadOnly Property ORListQuery As IORListQuery
End Interface

Public Interface IORListQuery
    Inherits IQBBase
    ReadOnly Property FullNameList As IBSTRList
    ReadOnly Property ListIDList As IBSTRList
    ReadOnly Property ListFilter As IListFilter
End Interface

Public Interface IListFilter
    Inherits IQBBase
    ReadOnly Property ORNameFilter As IORNameFilter
End Interface

Public Interface IORNameFilter
    Inherits IQBBase
    ReadOnly Property NameFilter As INameFilter
End Interface

Public Interface INameFilter
    Inherits IQBBase
    ReadOnly Property MatchCriterion As IQBENMatchCriterionType
    ReadOnly Property Name As IQBStringType
End Interface

Public Interface ICustomerQuery
    Inherits IQBBase
    ReadOnly Property ORCustomerListQuery As IORCustomerListQuery
    ReadOnly Property IncludeRetElementList As IBSTRList
End Interface

Public Interface IORCustomerListQuery
    Inherits IQBBase
    ReadOnly Property FullNameList As IBSTRList
End Interface

Public Interface IEmployeeQuery
    Inherits IQBBase
    ReadOnly Property ORListQuery As IORListQuery
    ReadOnly Property IncludeRetElementList As IBSTRList
End Interface

Public Interface IInvoiceQuery
    Inherits IQBBase
    ReadOnly Property ORInvoiceQuery As IORInvoiceQuery
End Interface

Public Interface IORInvoiceQuery
    Inherits IQBBase
    ReadOnly Property RefNumberList As IBSTRList
End Interface

Public Interface IItemQuery
    Inherits IQBBase
    ReadOnly Property ORListQuery As IORListQuery
    ReadOnly Property IncludeRetElementList As IBSTRList
End Interface

Public Interface IPaymentMethodQuery
    Inherits IQBBase
    ReadOnly Property ORPaymentMethodListQuery As IORPaymentMethodListQuery
End Interface

Public Interface IORPaymentMethodListQuery
    Inherits IQBBase
    ReadOnly Property FullNameList As IBSTRList
End Interface

Public Interface IPreferencesQuery
    Inherits IQBBase
    ReadOnly Property IncludeRetElementList As IBSTRList
End Interface

Public Interface ISalesRepQuery
    Inherits IQBBase
    ReadOnly Property ORListQuery As IORListQuery
    ReadOnly Property IncludeRetElementList As IBSTRList
End Interface

Public Interface IVendorQuery
    Inherits IQBBase
    ReadOnly Property ORVendorListQuery As IORVendorListQuery
End Interface

Public Interface IORVendorListQuery
    Inherits IQBBase
    ReadOnly Property FullNameList As IBSTRList
End Interface

Public Interface IClassAdd
    Inherits IQBBase
    ReadOnly Property Name As IQBStringType
End Interface

Public Interface IPaymentMethodAdd
    Inherits IQBBase
    ReadOnly Property Name As IQBStringType
End Interface

Public Interface IVendorAdd
    Inherits IQBBase
    ReadOnly Property Name As IQBStringType
    ReadOnly Property AccountNumber As IQBStringType
End Interface

Public Interface IEmployeeAdd
    Inherits IQBBase
    ReadOnly Property IsActive As IQBBoolType
    ReadOnly Property FirstName As IQBStringType
    ReadOnly Property LastName As IQBStringType
    ReadOnly Property EmployeeAddress As IEmployeeAddress
    ReadOnly Property IncludeRetElementList As IBSTRList
End Interface

Public Interface ISalesRepAdd
    Inherits IQBBase
    ReadOnly Property Initial As IQBStringType
    ReadOnly Property IsActive As IQBBoolType
    ReadOnly Property SalesRepEntityRef As IQBBaseRef
    ReadOnly Property IncludeRetElementList As IBSTRList
End Interface

Public Interface ICustomerAdd
    Inherits IQBBase
    ReadOnly Property Name As IQBStringType
    ReadOnly Property AccountNumber As IQBStringType
    ReadOnly Property IsActive As IQBBoolType
    ReadOnly Property CompanyName As IQBStringType
    ReadOnly Property Salutation As IQBStringType
    ReadOnly Property FirstName As IQBStringType
    ReadOnly Property LastName As IQBStringType
    ReadOnly Property BillAddress As IAddress
    ReadOnly Property ShipAddress As IAddress
    ReadOnly Property Phone As IQBStringType
    ReadOnly Property AltPhone As IQBStringType
    ReadOnly Property Fax As IQBStringType
    ReadOnly Property Email As IQBStringType
    ReadOnly Property Contact As IQBStringType
    ReadOnly Property TermsRef As IQBBaseRef
    ReadOnly Property IncludeRetElementList As IBSTRList
End Interface

Public Interface ICustomerMod
    Inherits IQBBase
    ReadOnly Property ListID As IQBIDType
    ReadOnly Property EditSequence As IQBStringType
    ReadOnly Property Name As IQBStringType
    ReadOnly Property AccountNumber As IQBStringType
    ReadOnly Property IsActive As IQBBoolType
    ReadOnly Property CompanyName As IQBStringType
    ReadOnly Property Salutation As IQBStringType
    ReadOnly Property FirstName As IQBStringType
    ReadOnly Property LastName As IQBStringType
    ReadOnly Property BillAddress As IAddress
    ReadOnly Property ShipAddress As IAddress
    ReadOnly Property Phone As IQBStringType
    ReadOnly Property AltPhone As IQBStringType
    ReadOnly Property Fax As IQBStringType
    ReadOnly Property Email As IQBStringType
    ReadOnly Property Contact As IQBStringType
    ReadOnly Property TermsRef As IQBBaseRef
End Interface

Public Interface IBillAdd
    Inherits IQBBase
    ReadOnly Property VendorRef As IQBBaseRef
    ReadOnly Property APAccountRef As IQBBaseRef
    ReadOnly Property TxnDate As IQBDateType
    ReadOnly Property DueDate As IQBDateType
    ReadOnly Property RefNumber As IQBStringType
    ReadOnly Property ORItemLineAddList As IORItemLineAddList
End Interface

Public Interface IVendorCreditAdd
    Inherits IQBBase
    ReadOnly Property VendorRef As IQBBaseRef
    ReadOnly Property APAccountRef As IQBBaseRef
    ReadOnly Property TxnDate As IQBDateType
    ReadOnly Property RefNumber As IQBStringType
    ReadOnly Property ORItemLineAddList As IORItemLineAddList
End Interface

Public Interface IORItemLineAddList
    Inherits IQBBase
    Function Append() As IORItemLineAdd
End Interface

Public Interface IORItemLineAdd
    Inherits IQBBase
    ReadOnly Property ItemLineAdd As IItemLineAdd
End Interface

Public Interface IItemLineAdd
    Inherits IQBBase
    ReadOnly Property ItemRef As IQBBaseRef
    ReadOnly Property Desc As IQBStringType
    ReadOnly Property Quantity As IQBQuanType
    ReadOnly Property Cost As IQBPriceType
    ReadOnly Property ClassRef As IQBBaseRef
    ReadOnly Property SalesTaxCodeRef As IQBBaseRef
End Interface

Public Interface ICheckAdd
    Inherits IQBBase
    ReadOnly Property AccountRef As IQBBaseRef
    ReadOnly Property PayeeEntityRef As IQBBaseRef
    ReadOnly Property RefNumber As IQBStringType
    ReadOnly Property TxnDate As IQBDateType
    ReadOnly Property Memo As IQBStringType
    ReadOnly Property ExpenseLineAddList As IExpenseLineAddList
End Interface

Public Interface IExpenseLineAddList
    Inherits IQBBase
    Function Append() As IExpenseLineAdd
End Interface

Public Interface IExpenseLineAdd
    Inherits IQBBase
    ReadOnly Property AccountRef As IQBBaseRef
    ReadOnly Property Amount As IQBAmountType
    ReadOnly Property Memo As IQBStringType
    ReadOnly Property CustomerRef As IQBBaseRef
    ReadOnly Property ClassRef As IQBBaseRef
End Interface

Public Interface ICreditMemoAdd
    Inherits IQBBase
    ReadOnly Property CustomerRef As IQBBaseRef
    ReadOnly Property ClassRef As IQBBaseRef
    ReadOnly Property ARAccountRef As IQBBaseRef
    ReadOnly Property TxnDate As IQBDateType
    ReadOnly Property RefNumber As IQBStringType
    ReadOnly Property IsPending As IQBBoolType
    ReadOnly Property PONumber As IQBStringType
    ReadOnly Property TermsRef As IQBBaseRef
    ReadOnly Property DueDate As IQBDateType
    ReadOnly Property SalesRepRef As IQBBaseRef
    ReadOnly Property IsToBePrinted As IQBBoolType
    ReadOnly Property ORCreditMemoLineAddList As IORCreditMemoLineAddList
End Interface

Public Interface IORCreditMemoLineAddList
    Inherits IQBBase
    Function Append() As IORCreditMemoLineAdd
End Interface

Public Interface IORCreditMemoLineAdd
    Inherits IQBBase
    ReadOnly Property CreditMemoLineAdd As ICreditMemoLineAdd
End Interface

Public Interface ICreditMemoLineAdd
    Inherits IQBBase
    ReadOnly Property ItemRef As IQBBaseRef
    ReadOnly Property Desc As IQBStringType
    ReadOnly Property Quantity As IQBQuanType
    ReadOnly Property ORRatePriceLevel As IORRatePriceLevel
    ReadOnly Property ClassRef As IQBBaseRef
    ReadOnly Property SalesTaxCodeRef As IQBBaseRef
End Interface

Public Interface IORRatePriceLevel
    Inherits IQBBase
    ReadOnly Property Rate As IQBPriceType
End Interface

Public Interface IInvoiceAdd
    Inherits IQBBase
    ReadOnly Property CustomerRef As IQBBaseRef
    ReadOnly Property ClassRef As IQBBaseRef
    ReadOnly Property ARAccountRef As IQBBaseRef
    ReadOnly Property TxnDate As IQBDateType
    ReadOnly Property RefNumber As IQBStringType
    ReadOnly Property IsPending As IQBBoolType
    ReadOnly Property PONumber As IQBStringType
    ReadOnly Property TermsRef As IQBBaseRef
    ReadOnly Property DueDate As IQBDateType
    ReadOnly Property SalesRepRef As IQBBaseRef
    ReadOnly Property ShipDate As IQBDateType
    ReadOnly Property IsToBePrinted As IQBBoolType
    ReadOnly Property ORInvoiceLineAddList As IORInvoiceLineAddList
End Interface

Public Interface IORInvoiceLineAddList
    Inherits IQBBase
    Function Append() As IORInvoiceLineAdd
End Interface

Public Interface IORInvoiceLineAdd
    Inherits IQBBase
    ReadOnly Property InvoiceLineAdd As IInvoiceLineAdd
End Interface

Public Interface IInvoiceLineAdd
    Inherits IQBBase
    ReadOnly Property ItemRef As IQBBaseRef
    ReadOnly Property Desc As IQBStringType
    ReadOnly Property Quantity As IQBQuanType
    ReadOnly Property ORRatePriceLevel As IORRatePriceLevel
    ReadOnly Property ClassRef As IQBBaseRef
    ReadOnly Property SalesTaxCodeRef As IQBBaseRef
End Interface

Public Interface IJournalEntryAdd
    Inherits IQBBase
    ReadOnly Property TxnDate As IQBDateType
    ReadOnly Property RefNumber As IQBStringType
    ReadOnly Property ORJournalLineList As IORJournalLineList
End Interface

Public Interface IORJournalLineList
    Inherits IQBBase
    Function Append() As IORJournalLine
End Interface

Public Interface IORJournalLine
    Inherits IQBBase
    ReadOnly Property JournalDebitLine As IJournalDebitLine
    ReadOnly Property JournalCreditLine As IJournalCreditLine
End Interface

Public Interface IJournalDebitLine
    Inherits IQBBase
    ReadOnly Property AccountRef As IQBBaseRef
    ReadOnly Property Amount As IQBAmountType
    ReadOnly Property Memo As IQBStringType
    ReadOnly Property ClassRef As IQBBaseRef
End Interface

Public Interface IJournalCreditLine
    Inherits IQBBase
    ReadOnly Property AccountRef As IQBBaseRef
    ReadOnly Property Amount As IQBAmountType
    ReadOnly Property Memo As IQBStringType
    ReadOnly Property ClassRef As IQBBaseRef
End Interface

Public Interface IReceivePaymentAdd
    Inherits IQBBase
    ReadOnly Property CustomerRef As IQBBaseRef
    ReadOnly Property ARAccountRef As IQBBaseRef
    ReadOnly Property TxnDate As IQBDateType
    ReadOnly Property RefNumber As IQBStringType
    ReadOnly Property TotalAmount As IQBAmountType
    ReadOnly Property PaymentMethodRef As IQBBaseRef
    ReadOnly Property DepositToAccountRef As IQBBaseRef
    ReadOnly Property Memo As IQBStringType
    ReadOnly Property ORApplyPayment As IORApplyPayment
End Interface

Public Interface IORApplyPayment
    Inherits IQBBase
    ReadOnly Property IsAutoApply As IQBBoolType
    ReadOnly Property AppliedToTxnAddList As IAppliedToTxnAddList
End Interface

Public Interface IAppliedToTxnAddList
    Inherits IQBBase
    Function Append() As IAppliedToTxnAdd
End Interface

Public Interface IAppliedToTxnAdd
    Inherits IQBBase
    ReadOnly Property TxnID As IQBIDType
    ReadOnly Property PaymentAmount As IQBAmountType
End Interface

Public Interface ITxnDel
    Inherits IQBBase
    ReadOnly Property TxnDelType As IQBENTxnDelTypeType
    ReadOnly Property TxnID As IQBIDType
End Interface

Public Interface IAccountRetList
    Inherits IQBBase
    Function GetAt(index As Integer) As IAccountRet
End Interface

Public Interface IAccountRet
    Inherits IQBBase
    ReadOnly Property ListID As IQBIDType
End Interface

Public Interface ICustomerRetList
    Inherits IQBBase
    Function GetAt(index As Integer) As ICustomerRet
End Interface

Public Interface ICustomerRet
    Inherits IQBBase
    ReadOnly Property ListID As IQBIDType
    ReadOnly Property EditSequence As IQBStringType
End Interface

Public Interface IEmployeeRetList
    Inherits IQBBase
    Function GetAt(index As Integer) As IEmployeeRet
End Interface

Public Interface IEmployeeRet
    Inherits IQBBase
    ReadOnly Property ListID As IQBIDType
End Interface

Public Interface IInvoiceRetList
    Inherits IQBBase
    Function GetAt(index As Integer) As IInvoiceRet
End Interface

Public Interface IInvoiceRet
    Inherits IQBBase
    ReadOnly Property TxnID As IQBIDType
    ReadOnly Property IsPaid As IQBBoolType
    ReadOnly Property BalanceRemaining As IQBAmountType
End Interface

Public Interface IORItemRetList
    Inherits IQBBase
    Function GetAt(index As Integer) As IORItemRet
End Interface

Public Interface IORItemRet
    Inherits IQBBase
    ReadOnly Property ortype As ENORItemRet
    ReadOnly Property ItemInventoryRet As IItemInventoryRet
    ReadOnly Property ItemNonInventoryRet As IItemNonInventoryRet
    ReadOnly Property ItemServiceRet As IItemServiceRet
    ReadOnly Property ItemOtherChargeRet As IItemOtherChargeRet
    ReadOnly Property ItemSalesTaxRet As IItemSalesTaxRet
End Interface

Public Interface IItemInventoryRet
    Inherits IQBBase
    ReadOnly Property SalesTaxCodeRef As IQBBaseRef
    ReadOnly Property PurchaseTaxCodeRef As IQBBaseRef
End Interface

Public Interface IItemNonInventoryRet
    Inherits IQBBase
    ReadOnly Property SalesTaxCodeRef As IQBBaseRef
End Interface

Public Interface IItemServiceRet
    Inherits IQBBase
    ReadOnly Property SalesTaxCodeRef As IQBBaseRef
End Interface

Public Interface IItemOtherChargeRet
    Inherits IQBBase
    ReadOnly Property SalesTaxCodeRef As IQBBaseRef
End Interface

Public Interface IItemSalesTaxRet
    Inherits IQBBase
    ReadOnly Property Name As IQBStringType
End Interface

Public Interface IPreferencesRet
    Inherits IQBBase
    ReadOnly Property AccountingPreferences As IAccountingPreferences
End Interface

Public Interface IAccountingPreferences
    Inherits IQBBase
    ReadOnly Property ClosingDate As IQBDateType
End Interface

Public Interface ISalesRepRetList
    Inherits IQBBase
    ReadOnly Property Count As Integer
    Function GetAt(index As Integer) As ISalesRepRet
End Interface

Public Interface ISalesRepRet
    Inherits IQBBase
    ReadOnly Property ListID As IQBIDType
    ReadOnly Property SalesRepEntityRef As IQBBaseRef
End Interface

Public Interface IBillRet
    Inherits IQBBase
    ReadOnly Property TxnID As IQBIDType
End Interface

Public Interface IVendorCreditRet
    Inherits IQBBase
    ReadOnly Property TxnID As IQBIDType
End Interface

Public Interface ICreditMemoRet
    Inherits IQBBase
    ReadOnly Property TxnID As IQBIDType
End Interface

Public Interface IReceivePaymentRet
    Inherits IQBBase
    ReadOnly Property TxnID As IQBIDType
End Interface

Public Interface ICheckRet
    Inherits IQBBase
    ReadOnly Property TxnID As IQBIDType
End Interface

Public Interface IJournalEntryRet
    Inherits IQBBase
    ReadOnly Property TxnID As IQBIDType
End Interface
