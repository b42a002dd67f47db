' Stand-in for the QuickBooks SDK (Interop.QBFC8), which cannot be had here: the request objects that
' IMsgSetRequest.Append...Rq returns. They only hold what the program sets; Company.vb carries them out.
' Where two requests have the same members (Bill/VendorCredit, Invoice/CreditMemo, the list queries...)
' one class serves both, and its type name tells them apart.

' ---------- queries ----------

''' <summary>FullName / ListID / name-filter selection shared by every list query.</summary>
Public Class ListQuery
    Inherits QBBase
    Implements IORListQuery, IORAccountListQuery, IORCustomerListQuery, IORPaymentMethodListQuery, IORVendorListQuery

    Public Sub New()
        MyBase.New("ORListQuery")
    End Sub

    ''' <summary>
    ''' The account, customer, payment method and vendor list queries reach only FullNameList on
    ''' this object, since ListIDList and ListFilter implement just the plain IORListQuery. The QBFC
    ''' SDK's OR list query objects for those lists also offer a ListID choice and a list filter
    ''' choice.
    ''' </summary>
    Public ReadOnly Property FullNameList As IBSTRList = New BSTRList Implements IORListQuery.FullNameList, IORAccountListQuery.FullNameList,
        IORCustomerListQuery.FullNameList, IORPaymentMethodListQuery.FullNameList, IORVendorListQuery.FullNameList
    Public ReadOnly Property ListIDList As IBSTRList = New BSTRList Implements IORListQuery.ListIDList
    Public ReadOnly Property ListFilter As IListFilter = New ListFilter Implements IORListQuery.ListFilter
End Class

Public Class ListFilter
    Inherits QBBase
    Implements IListFilter

    Public Sub New()
        MyBase.New("ListFilter")
    End Sub

    Public ReadOnly Property ORNameFilter As IORNameFilter = New ORNameFilter Implements IListFilter.ORNameFilter
End Class

Public Class ORNameFilter
    Inherits QBBase
    Implements IORNameFilter

    Public Sub New()
        MyBase.New("ORNameFilter")
    End Sub

    Public ReadOnly Property NameFilter As INameFilter = New NameFilter Implements IORNameFilter.NameFilter
End Class

Public Class NameFilter
    Inherits QBBase
    Implements INameFilter

    Public Sub New()
        MyBase.New("NameFilter")
    End Sub

    Public ReadOnly Property MatchCriterion As IQBENMatchCriterionType = New QBMatchCriterionType Implements INameFilter.MatchCriterion
    Public ReadOnly Property Name As IQBStringType = New QBStringType Implements INameFilter.Name
End Class

''' <summary>AccountQuery, ClassQuery, CustomerQuery, EmployeeQuery, ItemQuery, PaymentMethodQuery,
''' SalesRepQuery and VendorQuery: all select list elements through one ListQuery.</summary>
Public Class ListQueryRq
    Inherits QBBase
    Implements IAccountQuery, IClassQuery, ICustomerQuery, IEmployeeQuery, IItemQuery, IPaymentMethodQuery, ISalesRepQuery, IVendorQuery

    Public ReadOnly Query As New ListQuery

    Public Sub New(typeName As String)
        MyBase.New(typeName)
    End Sub

    Public ReadOnly Property ORListQuery As IORListQuery Implements IClassQuery.ORListQuery, IEmployeeQuery.ORListQuery, IItemQuery.ORListQuery, ISalesRepQuery.ORListQuery
        Get
            Return Query
        End Get
    End Property

    Public ReadOnly Property ORAccountListQuery As IORAccountListQuery Implements IAccountQuery.ORAccountListQuery
        Get
            Return Query
        End Get
    End Property

    Public ReadOnly Property ORCustomerListQuery As IORCustomerListQuery Implements ICustomerQuery.ORCustomerListQuery
        Get
            Return Query
        End Get
    End Property

    Public ReadOnly Property ORPaymentMethodListQuery As IORPaymentMethodListQuery Implements IPaymentMethodQuery.ORPaymentMethodListQuery
        Get
            Return Query
        End Get
    End Property

    Public ReadOnly Property ORVendorListQuery As IORVendorListQuery Implements IVendorQuery.ORVendorListQuery
        Get
            Return Query
        End Get
    End Property

    ''' <summary>
    ''' IncludeRetElementList is implemented here only for the account, customer, employee, item and
    ''' sales rep queries, so class, payment method and vendor queries have none. The QBFC SDK gives
    ''' every one of these list queries an IncludeRetElementList.
    ''' </summary>
    Public ReadOnly Property IncludeRetElementList As IBSTRList = New BSTRList Implements IAccountQuery.IncludeRetElementList,
        ICustomerQuery.IncludeRetElementList, IEmployeeQuery.IncludeRetElementList, IItemQuery.IncludeRetElementList, ISalesRepQuery.IncludeRetElementList
End Class

Public Class InvoiceQueryRq
    Inherits QBBase
    Implements IInvoiceQuery, IORInvoiceQuery

    Public Sub New()
        MyBase.New("InvoiceQuery")
    End Sub

    Public ReadOnly Property ORInvoiceQuery As IORInvoiceQuery Implements IInvoiceQuery.ORInvoiceQuery
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property RefNumberList As IBSTRList = New BSTRList Implements IORInvoiceQuery.RefNumberList
End Class

Public Class PreferencesQueryRq
    Inherits QBBase
    Implements IPreferencesQuery

    Public Sub New()
        MyBase.New("PreferencesQuery")
    End Sub

    Public ReadOnly Property IncludeRetElementList As IBSTRList = New BSTRList Implements IPreferencesQuery.IncludeRetElementList
End Class

' ---------- list adds and mods ----------

''' <summary>ClassAdd, PaymentMethodAdd and VendorAdd.</summary>
Public Class NameAddRq
    Inherits QBBase
    Implements IClassAdd, IPaymentMethodAdd, IVendorAdd

    Public Sub New(typeName As String)
        MyBase.New(typeName)
        DirectCast(Name, QBStringType).MaxLength = If(typeName = "VendorAdd", 41, 31)
    End Sub

    Public ReadOnly Property Name As IQBStringType = New QBStringType Implements IClassAdd.Name, IPaymentMethodAdd.Name, IVendorAdd.Name
    Public ReadOnly Property AccountNumber As IQBStringType = New QBStringType(99) Implements IVendorAdd.AccountNumber
End Class

Public Class EmployeeAddRq
    Inherits QBBase
    Implements IEmployeeAdd

    Public Sub New()
        MyBase.New("EmployeeAdd")
    End Sub

    Public ReadOnly Property IsActive As IQBBoolType = New QBBoolType Implements IEmployeeAdd.IsActive
    Public ReadOnly Property FirstName As IQBStringType = New QBStringType(25) Implements IEmployeeAdd.FirstName
    Public ReadOnly Property LastName As IQBStringType = New QBStringType(25) Implements IEmployeeAdd.LastName
    Public ReadOnly Property EmployeeAddress As IEmployeeAddress = New Address("EmployeeAddress") Implements IEmployeeAdd.EmployeeAddress
    Public ReadOnly Property IncludeRetElementList As IBSTRList = New BSTRList Implements IEmployeeAdd.IncludeRetElementList
End Class

Public Class SalesRepAddRq
    Inherits QBBase
    Implements ISalesRepAdd

    Public Sub New()
        MyBase.New("SalesRepAdd")
    End Sub

    Public ReadOnly Property Initial As IQBStringType = New QBStringType(5) Implements ISalesRepAdd.Initial
    Public ReadOnly Property IsActive As IQBBoolType = New QBBoolType Implements ISalesRepAdd.IsActive
    Public ReadOnly Property SalesRepEntityRef As IQBBaseRef = New QBBaseRef Implements ISalesRepAdd.SalesRepEntityRef
    Public ReadOnly Property IncludeRetElementList As IBSTRList = New BSTRList Implements ISalesRepAdd.IncludeRetElementList
End Class

''' <summary>CustomerAdd and CustomerMod (the Mod also carries ListID and EditSequence).</summary>
Public Class CustomerRq
    Inherits QBBase
    Implements ICustomerAdd, ICustomerMod

    Public Sub New(typeName As String)
        MyBase.New(typeName)
    End Sub

    Public ReadOnly Property ListID As IQBIDType = New QBIDType Implements ICustomerMod.ListID
    Public ReadOnly Property EditSequence As IQBStringType = New QBStringType(16) Implements ICustomerMod.EditSequence
    Public ReadOnly Property Name As IQBStringType = New QBStringType(41) Implements ICustomerAdd.Name, ICustomerMod.Name
    Public ReadOnly Property AccountNumber As IQBStringType = New QBStringType(99) Implements ICustomerAdd.AccountNumber, ICustomerMod.AccountNumber
    Public ReadOnly Property IsActive As IQBBoolType = New QBBoolType Implements ICustomerAdd.IsActive, ICustomerMod.IsActive
    Public ReadOnly Property CompanyName As IQBStringType = New QBStringType(41) Implements ICustomerAdd.CompanyName, ICustomerMod.CompanyName
    Public ReadOnly Property Salutation As IQBStringType = New QBStringType(15) Implements ICustomerAdd.Salutation, ICustomerMod.Salutation
    Public ReadOnly Property FirstName As IQBStringType = New QBStringType(25) Implements ICustomerAdd.FirstName, ICustomerMod.FirstName
    Public ReadOnly Property LastName As IQBStringType = New QBStringType(25) Implements ICustomerAdd.LastName, ICustomerMod.LastName
    Public ReadOnly Property BillAddress As IAddress = New Address("BillAddress") Implements ICustomerAdd.BillAddress, ICustomerMod.BillAddress
    Public ReadOnly Property ShipAddress As IAddress = New Address("ShipAddress") Implements ICustomerAdd.ShipAddress, ICustomerMod.ShipAddress
    Public ReadOnly Property Phone As IQBStringType = New QBStringType(21) Implements ICustomerAdd.Phone, ICustomerMod.Phone
    Public ReadOnly Property AltPhone As IQBStringType = New QBStringType(21) Implements ICustomerAdd.AltPhone, ICustomerMod.AltPhone
    Public ReadOnly Property Fax As IQBStringType = New QBStringType(21) Implements ICustomerAdd.Fax, ICustomerMod.Fax
    Public ReadOnly Property Email As IQBStringType = New QBStringType(1023) Implements ICustomerAdd.Email, ICustomerMod.Email
    Public ReadOnly Property Contact As IQBStringType = New QBStringType(41) Implements ICustomerAdd.Contact, ICustomerMod.Contact
    Public ReadOnly Property TermsRef As IQBBaseRef = New QBBaseRef Implements ICustomerAdd.TermsRef, ICustomerMod.TermsRef
    Public ReadOnly Property IncludeRetElementList As IBSTRList = New BSTRList Implements ICustomerAdd.IncludeRetElementList
End Class

' ---------- transaction adds ----------

''' <summary>BillAdd and VendorCreditAdd.</summary>
Public Class PurchaseAddRq
    Inherits QBBase
    Implements IBillAdd, IVendorCreditAdd

    Public ReadOnly Lines As New ItemLineList

    Public Sub New(typeName As String)
        MyBase.New(typeName)
    End Sub

    Public ReadOnly Property VendorRef As IQBBaseRef = New QBBaseRef Implements IBillAdd.VendorRef, IVendorCreditAdd.VendorRef
    Public ReadOnly Property APAccountRef As IQBBaseRef = New QBBaseRef Implements IBillAdd.APAccountRef, IVendorCreditAdd.APAccountRef
    Public ReadOnly Property TxnDate As IQBDateType = New QBDateType Implements IBillAdd.TxnDate, IVendorCreditAdd.TxnDate
    Public ReadOnly Property DueDate As IQBDateType = New QBDateType Implements IBillAdd.DueDate
    Public ReadOnly Property RefNumber As IQBStringType = New QBStringType(20) Implements IBillAdd.RefNumber, IVendorCreditAdd.RefNumber

    Public ReadOnly Property ORItemLineAddList As IORItemLineAddList Implements IBillAdd.ORItemLineAddList, IVendorCreditAdd.ORItemLineAddList
        Get
            Return Lines
        End Get
    End Property
End Class

Public Class ItemLineList
    Inherits QBBase
    Implements IORItemLineAddList

    Public ReadOnly Items As New List(Of ItemLine)

    Public Sub New()
        MyBase.New("ORItemLineAddList")
    End Sub

    Public Function Append() As IORItemLineAdd Implements IORItemLineAddList.Append
        Dim line As New ItemLine
        Items.Add(line)
        Return line
    End Function
End Class

''' <summary>An item line of a bill or vendor credit. The OR wrapper has one choice here, so the
''' line is its own wrapper.</summary>
Public Class ItemLine
    Inherits QBBase
    Implements IORItemLineAdd, IItemLineAdd

    Public Sub New()
        MyBase.New("ItemLineAdd")
    End Sub

    Public ReadOnly Property ItemLineAdd As IItemLineAdd Implements IORItemLineAdd.ItemLineAdd
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property ItemRef As IQBBaseRef = New QBBaseRef Implements IItemLineAdd.ItemRef
    Public ReadOnly Property Desc As IQBStringType = New QBStringType(4095) Implements IItemLineAdd.Desc
    Public ReadOnly Property Quantity As IQBQuanType = New QBNumberType Implements IItemLineAdd.Quantity
    Public ReadOnly Property Cost As IQBPriceType = New QBNumberType Implements IItemLineAdd.Cost
    Public ReadOnly Property ClassRef As IQBBaseRef = New QBBaseRef Implements IItemLineAdd.ClassRef
    Public ReadOnly Property SalesTaxCodeRef As IQBBaseRef = New QBBaseRef Implements IItemLineAdd.SalesTaxCodeRef
End Class

Public Class CheckAddRq
    Inherits QBBase
    Implements ICheckAdd

    Public ReadOnly Lines As New ExpenseLineList

    Public Sub New()
        MyBase.New("CheckAdd")
    End Sub

    Public ReadOnly Property AccountRef As IQBBaseRef = New QBBaseRef Implements ICheckAdd.AccountRef
    Public ReadOnly Property PayeeEntityRef As IQBBaseRef = New QBBaseRef Implements ICheckAdd.PayeeEntityRef
    Public ReadOnly Property RefNumber As IQBStringType = New QBStringType(11) Implements ICheckAdd.RefNumber
    Public ReadOnly Property TxnDate As IQBDateType = New QBDateType Implements ICheckAdd.TxnDate
    Public ReadOnly Property Memo As IQBStringType = New QBStringType(4095) Implements ICheckAdd.Memo

    Public ReadOnly Property ExpenseLineAddList As IExpenseLineAddList Implements ICheckAdd.ExpenseLineAddList
        Get
            Return Lines
        End Get
    End Property
End Class

Public Class ExpenseLineList
    Inherits QBBase
    Implements IExpenseLineAddList

    Public ReadOnly Items As New List(Of ExpenseLineAdd)

    Public Sub New()
        MyBase.New("ExpenseLineAddList")
    End Sub

    Public Function Append() As IExpenseLineAdd Implements IExpenseLineAddList.Append
        Dim line As New ExpenseLineAdd
        Items.Add(line)
        Return line
    End Function
End Class

Public Class ExpenseLineAdd
    Inherits QBBase
    Implements IExpenseLineAdd

    Public Sub New()
        MyBase.New("ExpenseLineAdd")
    End Sub

    Public ReadOnly Property AccountRef As IQBBaseRef = New QBBaseRef Implements IExpenseLineAdd.AccountRef
    Public ReadOnly Property Amount As IQBAmountType = New QBNumberType Implements IExpenseLineAdd.Amount
    Public ReadOnly Property Memo As IQBStringType = New QBStringType(4095) Implements IExpenseLineAdd.Memo
    Public ReadOnly Property CustomerRef As IQBBaseRef = New QBBaseRef Implements IExpenseLineAdd.CustomerRef
    Public ReadOnly Property ClassRef As IQBBaseRef = New QBBaseRef Implements IExpenseLineAdd.ClassRef
End Class

''' <summary>InvoiceAdd and CreditMemoAdd.</summary>
Public Class SalesAddRq
    Inherits QBBase
    Implements IInvoiceAdd, ICreditMemoAdd

    Public ReadOnly Lines As New SalesLineList

    Public Sub New(typeName As String)
        MyBase.New(typeName)
    End Sub

    Public ReadOnly Property CustomerRef As IQBBaseRef = New QBBaseRef Implements IInvoiceAdd.CustomerRef, ICreditMemoAdd.CustomerRef
    Public ReadOnly Property ClassRef As IQBBaseRef = New QBBaseRef Implements IInvoiceAdd.ClassRef, ICreditMemoAdd.ClassRef
    Public ReadOnly Property ARAccountRef As IQBBaseRef = New QBBaseRef Implements IInvoiceAdd.ARAccountRef, ICreditMemoAdd.ARAccountRef
    Public ReadOnly Property TxnDate As IQBDateType = New QBDateType Implements IInvoiceAdd.TxnDate, ICreditMemoAdd.TxnDate
    Public ReadOnly Property RefNumber As IQBStringType = New QBStringType(11) Implements IInvoiceAdd.RefNumber, ICreditMemoAdd.RefNumber
    Public ReadOnly Property IsPending As IQBBoolType = New QBBoolType Implements IInvoiceAdd.IsPending, ICreditMemoAdd.IsPending
    Public ReadOnly Property PONumber As IQBStringType = New QBStringType(25) Implements IInvoiceAdd.PONumber, ICreditMemoAdd.PONumber
    Public ReadOnly Property TermsRef As IQBBaseRef = New QBBaseRef Implements IInvoiceAdd.TermsRef, ICreditMemoAdd.TermsRef
    Public ReadOnly Property DueDate As IQBDateType = New QBDateType Implements IInvoiceAdd.DueDate, ICreditMemoAdd.DueDate
    Public ReadOnly Property SalesRepRef As IQBBaseRef = New QBBaseRef Implements IInvoiceAdd.SalesRepRef, ICreditMemoAdd.SalesRepRef
    Public ReadOnly Property ShipDate As IQBDateType = New QBDateType Implements IInvoiceAdd.ShipDate
    Public ReadOnly Property IsToBePrinted As IQBBoolType = New QBBoolType Implements IInvoiceAdd.IsToBePrinted, ICreditMemoAdd.IsToBePrinted

    Public ReadOnly Property ORInvoiceLineAddList As IORInvoiceLineAddList Implements IInvoiceAdd.ORInvoiceLineAddList
        Get
            Return Lines
        End Get
    End Property

    Public ReadOnly Property ORCreditMemoLineAddList As IORCreditMemoLineAddList Implements ICreditMemoAdd.ORCreditMemoLineAddList
        Get
            Return Lines
        End Get
    End Property
End Class

Public Class SalesLineList
    Inherits QBBase
    Implements IORInvoiceLineAddList, IORCreditMemoLineAddList

    Public ReadOnly Items As New List(Of SalesLineAdd)

    Public Sub New()
        MyBase.New("SalesLineAddList")
    End Sub

    Public Function AppendInvoiceLine() As IORInvoiceLineAdd Implements IORInvoiceLineAddList.Append
        Dim line As New SalesLineAdd("InvoiceLineAdd")
        Items.Add(line)
        Return line
    End Function

    Public Function AppendCreditMemoLine() As IORCreditMemoLineAdd Implements IORCreditMemoLineAddList.Append
        Dim line As New SalesLineAdd("CreditMemoLineAdd")
        Items.Add(line)
        Return line
    End Function
End Class

''' <summary>A line of an invoice or credit memo; it is its own OR wrapper.</summary>
Public Class SalesLineAdd
    Inherits QBBase
    Implements IORInvoiceLineAdd, IInvoiceLineAdd, IORCreditMemoLineAdd, ICreditMemoLineAdd, IORRatePriceLevel

    Public Sub New(typeName As String)
        MyBase.New(typeName)
    End Sub

    Public ReadOnly Property InvoiceLineAdd As IInvoiceLineAdd Implements IORInvoiceLineAdd.InvoiceLineAdd
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property CreditMemoLineAdd As ICreditMemoLineAdd Implements IORCreditMemoLineAdd.CreditMemoLineAdd
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property ORRatePriceLevel As IORRatePriceLevel Implements IInvoiceLineAdd.ORRatePriceLevel, ICreditMemoLineAdd.ORRatePriceLevel
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property ItemRef As IQBBaseRef = New QBBaseRef Implements IInvoiceLineAdd.ItemRef, ICreditMemoLineAdd.ItemRef
    Public ReadOnly Property Desc As IQBStringType = New QBStringType(4095) Implements IInvoiceLineAdd.Desc, ICreditMemoLineAdd.Desc
    Public ReadOnly Property Quantity As IQBQuanType = New QBNumberType Implements IInvoiceLineAdd.Quantity, ICreditMemoLineAdd.Quantity
    Public ReadOnly Property Rate As IQBPriceType = New QBNumberType Implements IORRatePriceLevel.Rate
    Public ReadOnly Property ClassRef As IQBBaseRef = New QBBaseRef Implements IInvoiceLineAdd.ClassRef, ICreditMemoLineAdd.ClassRef
    Public ReadOnly Property SalesTaxCodeRef As IQBBaseRef = New QBBaseRef Implements IInvoiceLineAdd.SalesTaxCodeRef, ICreditMemoLineAdd.SalesTaxCodeRef
End Class

Public Class JournalEntryAddRq
    Inherits QBBase
    Implements IJournalEntryAdd

    Public ReadOnly Lines As New JournalLineList

    Public Sub New()
        MyBase.New("JournalEntryAdd")
    End Sub

    Public ReadOnly Property TxnDate As IQBDateType = New QBDateType Implements IJournalEntryAdd.TxnDate
    Public ReadOnly Property RefNumber As IQBStringType = New QBStringType(11) Implements IJournalEntryAdd.RefNumber

    Public ReadOnly Property ORJournalLineList As IORJournalLineList Implements IJournalEntryAdd.ORJournalLineList
        Get
            Return Lines
        End Get
    End Property
End Class

Public Class JournalLineList
    Inherits QBBase
    Implements IORJournalLineList

    Public ReadOnly Items As New List(Of ORJournalLine)

    Public Sub New()
        MyBase.New("ORJournalLineList")
    End Sub

    Public Function Append() As IORJournalLine Implements IORJournalLineList.Append
        Dim line As New ORJournalLine
        Items.Add(line)
        Return line
    End Function
End Class

''' <summary>One journal line: a debit or a credit, whichever branch the caller fills in.</summary>
Public Class ORJournalLine
    Inherits QBBase
    Implements IORJournalLine

    Public ReadOnly Debit As New JournalLine("JournalDebitLine")
    Public ReadOnly Credit As New JournalLine("JournalCreditLine")

    Public Sub New()
        MyBase.New("ORJournalLine")
    End Sub

    Public ReadOnly Property JournalDebitLine As IJournalDebitLine Implements IORJournalLine.JournalDebitLine
        Get
            Return Debit
        End Get
    End Property

    Public ReadOnly Property JournalCreditLine As IJournalCreditLine Implements IORJournalLine.JournalCreditLine
        Get
            Return Credit
        End Get
    End Property
End Class

Public Class JournalLine
    Inherits QBBase
    Implements IJournalDebitLine, IJournalCreditLine

    Public Sub New(typeName As String)
        MyBase.New(typeName)
    End Sub

    Public ReadOnly Property AccountRef As IQBBaseRef = New QBBaseRef Implements IJournalDebitLine.AccountRef, IJournalCreditLine.AccountRef
    Public ReadOnly Property Amount As IQBAmountType = New QBNumberType Implements IJournalDebitLine.Amount, IJournalCreditLine.Amount
    Public ReadOnly Property Memo As IQBStringType = New QBStringType(4095) Implements IJournalDebitLine.Memo, IJournalCreditLine.Memo
    Public ReadOnly Property ClassRef As IQBBaseRef = New QBBaseRef Implements IJournalDebitLine.ClassRef, IJournalCreditLine.ClassRef

    ''' <summary>True when the caller filled in anything on this branch.</summary>
    Public ReadOnly Property IsUsed As Boolean
        Get
            Return DirectCast(AccountRef, QBBaseRef).IsSet OrElse DirectCast(Amount, QBNumberType).IsSet
        End Get
    End Property
End Class

Public Class ReceivePaymentAddRq
    Inherits QBBase
    Implements IReceivePaymentAdd, IORApplyPayment

    Public ReadOnly Applied As New AppliedToTxnList

    Public Sub New()
        MyBase.New("ReceivePaymentAdd")
    End Sub

    Public ReadOnly Property CustomerRef As IQBBaseRef = New QBBaseRef Implements IReceivePaymentAdd.CustomerRef
    Public ReadOnly Property ARAccountRef As IQBBaseRef = New QBBaseRef Implements IReceivePaymentAdd.ARAccountRef
    Public ReadOnly Property TxnDate As IQBDateType = New QBDateType Implements IReceivePaymentAdd.TxnDate
    Public ReadOnly Property RefNumber As IQBStringType = New QBStringType(20) Implements IReceivePaymentAdd.RefNumber
    Public ReadOnly Property TotalAmount As IQBAmountType = New QBNumberType Implements IReceivePaymentAdd.TotalAmount
    Public ReadOnly Property PaymentMethodRef As IQBBaseRef = New QBBaseRef Implements IReceivePaymentAdd.PaymentMethodRef
    Public ReadOnly Property DepositToAccountRef As IQBBaseRef = New QBBaseRef Implements IReceivePaymentAdd.DepositToAccountRef
    Public ReadOnly Property Memo As IQBStringType = New QBStringType(4095) Implements IReceivePaymentAdd.Memo

    ''' <summary>The ApplyPayment choice lives on the payment itself.</summary>
    Public ReadOnly Property ORApplyPayment As IORApplyPayment Implements IReceivePaymentAdd.ORApplyPayment
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property IsAutoApply As IQBBoolType = New QBBoolType Implements IORApplyPayment.IsAutoApply

    Public ReadOnly Property AppliedToTxnAddList As IAppliedToTxnAddList Implements IORApplyPayment.AppliedToTxnAddList
        Get
            Return Applied
        End Get
    End Property
End Class

Public Class AppliedToTxnList
    Inherits QBBase
    Implements IAppliedToTxnAddList

    Public ReadOnly Items As New List(Of AppliedToTxnAdd)

    Public Sub New()
        MyBase.New("AppliedToTxnAddList")
    End Sub

    Public Function Append() As IAppliedToTxnAdd Implements IAppliedToTxnAddList.Append
        Dim line As New AppliedToTxnAdd
        Items.Add(line)
        Return line
    End Function
End Class

Public Class AppliedToTxnAdd
    Inherits QBBase
    Implements IAppliedToTxnAdd

    Public Sub New()
        MyBase.New("AppliedToTxnAdd")
    End Sub

    Public ReadOnly Property TxnID As IQBIDType = New QBIDType Implements IAppliedToTxnAdd.TxnID
    Public ReadOnly Property PaymentAmount As IQBAmountType = New QBNumberType Implements IAppliedToTxnAdd.PaymentAmount
End Class

Public Class TxnDelRq
    Inherits QBBase
    Implements ITxnDel

    Public Sub New()
        MyBase.New("TxnDel")
    End Sub

    Public ReadOnly Property TxnDelType As IQBENTxnDelTypeType = New QBTxnDelTypeType Implements ITxnDel.TxnDelType
    Public ReadOnly Property TxnID As IQBIDType = New QBIDType Implements ITxnDel.TxnID
End Class
