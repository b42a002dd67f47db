' Stand-in for the QuickBooks SDK (Interop.QBFC8), which cannot be had here: the Ret objects that
' IResponse.Detail carries. Company.vb fills them in from its records.

''' <summary>AccountRet, CustomerRet, EmployeeRet and SalesRepRet: a list element.</summary>
Public Class ListRet
    Inherits QBBase
    Implements IAccountRet, ICustomerRet, IEmployeeRet, ISalesRepRet

    Private ReadOnly _entity As IQBBaseRef

    Public Sub New(typeName As String, listID As String, Optional editSequence As String = Nothing, Optional entity As IQBBaseRef = Nothing)
        MyBase.New(typeName)
        Me.ListID.SetValue(listID)
        If editSequence IsNot Nothing Then Me.EditSequence.SetValue(editSequence)
        _entity = entity
    End Sub

    Public ReadOnly Property ListID As IQBIDType = New QBIDType Implements IAccountRet.ListID, ICustomerRet.ListID, IEmployeeRet.ListID, ISalesRepRet.ListID
    ''' <summary>
    ''' EditSequence is exposed only through ICustomerRet here, although the SDK's account, employee
    ''' and sales-rep Ret objects carry an EditSequence too.
    ''' </summary>
    Public ReadOnly Property EditSequence As IQBStringType = New QBStringType Implements ICustomerRet.EditSequence

    ''' <summary>Nothing when the rep's entity is not known.</summary>
    Public ReadOnly Property SalesRepEntityRef As IQBBaseRef Implements ISalesRepRet.SalesRepEntityRef
        Get
            Return _entity
        End Get
    End Property
End Class

Public Class AccountRetList
    Inherits QBBase
    Implements IAccountRetList

    Public ReadOnly Items As New List(Of ListRet)

    Public Sub New()
        MyBase.New("AccountRetList")
    End Sub

    Public Function GetAt(index As Integer) As IAccountRet Implements IAccountRetList.GetAt
        Return Items(index)
    End Function
End Class

Public Class CustomerRetList
    Inherits QBBase
    Implements ICustomerRetList

    Public ReadOnly Items As New List(Of ListRet)

    Public Sub New()
        MyBase.New("CustomerRetList")
    End Sub

    Public Function GetAt(index As Integer) As ICustomerRet Implements ICustomerRetList.GetAt
        Return Items(index)
    End Function
End Class

Public Class EmployeeRetList
    Inherits QBBase
    Implements IEmployeeRetList

    Public ReadOnly Items As New List(Of ListRet)

    Public Sub New()
        MyBase.New("EmployeeRetList")
    End Sub

    Public Function GetAt(index As Integer) As IEmployeeRet Implements IEmployeeRetList.GetAt
        Return Items(index)
    End Function
End Class

Public Class SalesRepRetList
    Inherits QBBase
    Implements ISalesRepRetList

    Public ReadOnly Items As New List(Of ListRet)

    Public Sub New()
        MyBase.New("SalesRepRetList")
    End Sub

    Public ReadOnly Property Count As Integer Implements ISalesRepRetList.Count
        Get
            Return Items.Count
        End Get
    End Property

    Public Function GetAt(index As Integer) As ISalesRepRet Implements ISalesRepRetList.GetAt
        Return Items(index)
    End Function
End Class

''' <summary>BillRet, VendorCreditRet, InvoiceRet, CreditMemoRet, ReceivePaymentRet, CheckRet and
''' JournalEntryRet. IsPaid and BalanceRemaining are filled in for invoices.</summary>
Public Class TxnRet
    Inherits QBBase
    Implements IBillRet, IVendorCreditRet, IInvoiceRet, ICreditMemoRet, IReceivePaymentRet, ICheckRet, IJournalEntryRet

    Public Sub New(typeName As String, txnID As String)
        MyBase.New(typeName)
        Me.TxnID.SetValue(txnID)
    End Sub

    Public ReadOnly Property TxnID As IQBIDType = New QBIDType Implements IBillRet.TxnID, IVendorCreditRet.TxnID, IInvoiceRet.TxnID,
        ICreditMemoRet.TxnID, IReceivePaymentRet.TxnID, ICheckRet.TxnID, IJournalEntryRet.TxnID
    Public ReadOnly Property IsPaid As IQBBoolType = New QBBoolType Implements IInvoiceRet.IsPaid
    Public ReadOnly Property BalanceRemaining As IQBAmountType = New QBNumberType Implements IInvoiceRet.BalanceRemaining
End Class

Public Class InvoiceRetList
    Inherits QBBase
    Implements IInvoiceRetList

    Public ReadOnly Items As New List(Of TxnRet)

    Public Sub New()
        MyBase.New("InvoiceRetList")
    End Sub

    Public Function GetAt(index As Integer) As IInvoiceRet Implements IInvoiceRetList.GetAt
        Return Items(index)
    End Function
End Class

''' <summary>One item. Only the branch of the item's own type is set; the others are Nothing.</summary>
Public Class ORItemRet
    Inherits QBBase
    Implements IORItemRet

    Private ReadOnly _ortype As ENORItemRet
    Private ReadOnly _ret As ItemRet

    Public Sub New(ortype As ENORItemRet, ret As ItemRet)
        MyBase.New("ORItemRet")
        _ortype = ortype
        _ret = ret
    End Sub

    Public ReadOnly Property ortype As ENORItemRet Implements IORItemRet.ortype
        Get
            Return _ortype
        End Get
    End Property

    Private Function Branch(kind As ENORItemRet) As ItemRet
        Return If(_ortype = kind, _ret, Nothing)
    End Function

    Public ReadOnly Property ItemInventoryRet As IItemInventoryRet Implements IORItemRet.ItemInventoryRet
        Get
            Return Branch(ENORItemRet.orirItemInventoryRet)
        End Get
    End Property

    Public ReadOnly Property ItemNonInventoryRet As IItemNonInventoryRet Implements IORItemRet.ItemNonInventoryRet
        Get
            Return Branch(ENORItemRet.orirItemNonInventoryRet)
        End Get
    End Property

    Public ReadOnly Property ItemServiceRet As IItemServiceRet Implements IORItemRet.ItemServiceRet
        Get
            Return Branch(ENORItemRet.orirItemServiceRet)
        End Get
    End Property

    Public ReadOnly Property ItemOtherChargeRet As IItemOtherChargeRet Implements IORItemRet.ItemOtherChargeRet
        Get
            Return Branch(ENORItemRet.orirItemOtherChargeRet)
        End Get
    End Property

    Public ReadOnly Property ItemSalesTaxRet As IItemSalesTaxRet Implements IORItemRet.ItemSalesTaxRet
        Get
            Return Branch(ENORItemRet.orirItemSalesTaxRet)
        End Get
    End Property
End Class

''' <summary>The fields of an item that the program reads, whatever its type. A field the item does
''' not have is Nothing.</summary>
Public Class ItemRet
    Inherits QBBase
    Implements IItemInventoryRet, IItemNonInventoryRet, IItemServiceRet, IItemOtherChargeRet, IItemSalesTaxRet

    Private ReadOnly _name As IQBStringType
    Private ReadOnly _salesTax As IQBBaseRef
    Private ReadOnly _purchaseTax As IQBBaseRef

    Public Sub New(typeName As String, name As IQBStringType, salesTax As IQBBaseRef, purchaseTax As IQBBaseRef)
        MyBase.New(typeName)
        _name = name
        _salesTax = salesTax
        _purchaseTax = purchaseTax
    End Sub

    ''' <summary>
    ''' Name is exposed only through IItemSalesTaxRet here, whereas every item Ret type in the SDK,
    ''' such as inventory, non-inventory, service and other-charge, has a Name.
    ''' </summary>
    Public ReadOnly Property Name As IQBStringType Implements IItemSalesTaxRet.Name
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property SalesTaxCodeRef As IQBBaseRef Implements IItemInventoryRet.SalesTaxCodeRef, IItemNonInventoryRet.SalesTaxCodeRef,
        IItemServiceRet.SalesTaxCodeRef, IItemOtherChargeRet.SalesTaxCodeRef
        Get
            Return _salesTax
        End Get
    End Property

    Public ReadOnly Property PurchaseTaxCodeRef As IQBBaseRef Implements IItemInventoryRet.PurchaseTaxCodeRef
        Get
            Return _purchaseTax
        End Get
    End Property
End Class

Public Class ORItemRetList
    Inherits QBBase
    Implements IORItemRetList

    Public ReadOnly Items As New List(Of ORItemRet)

    Public Sub New()
        MyBase.New("ORItemRetList")
    End Sub

    Public Function GetAt(index As Integer) As IORItemRet Implements IORItemRetList.GetAt
        Return Items(index)
    End Function
End Class

Public Class PreferencesRet
    Inherits QBBase
    Implements IPreferencesRet, IAccountingPreferences

    Private ReadOnly _closingDate As IQBDateType

    ''' <summary>closingDate Nothing: the company has no closing date.</summary>
    Public Sub New(closingDate As IQBDateType)
        MyBase.New("PreferencesRet")
        _closingDate = closingDate
    End Sub

    Public ReadOnly Property AccountingPreferences As IAccountingPreferences Implements IPreferencesRet.AccountingPreferences
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property ClosingDate As IQBDateType Implements IAccountingPreferences.ClosingDate
        Get
            Return _closingDate
        End Get
    End Property
End Class
