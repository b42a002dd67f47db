Imports System.Xml
Imports System.IO.StreamReader
Imports System.Xml.Serialization
Imports LumenWorks.Framework.IO.Csv

Namespace ValsaVex.Data


    ''' <summary>
    ''' Root of a sales file: &lt;valsavex&gt; holding repeated &lt;Invoice&gt; elements with no
    ''' wrapper. Elements must be in no XML namespace.
    ''' </summary>
    <Serializable(), XmlRoot("valsavex", Namespace:="", IsNullable:=False)> _
Public Class Sales

        ''' <summary>
        ''' On a Sales created with New this stays Nothing until assigned.
        ''' </summary>
        Private _invoice() As Invoice

        ''' <summary>
        ''' XmlElement flattens the array, so each Invoice element is read straight under valsavex.
        ''' Without it the serializer would look for an InvoiceCollection wrapper holding the items.
        ''' </summary>
        <XmlElement("Invoice")> _
        Public Property InvoiceCollection() As Invoice()
            Get
                Return Me._invoice
            End Get
            Set(ByVal value As Invoice())
                Me._invoice = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' One sale. Scalar children match properties by exact, case-sensitive name. Customer,
    ''' RebateAmts, CommissionAmts, AddDedAmts and BonusAmts are single nested elements, and
    ''' InvoiceAmts repeats once per line directly inside &lt;Invoice&gt;.
    ''' </summary>
    <Serializable(), XmlRoot(Namespace:="", IsNullable:=False)> _
Public Class Invoice

        ''' <summary>
        ''' Strings start as String.Empty, so an invoice missing any scalar string element reads
        ''' back an empty string rather than Nothing. The nested objects and the line array have no
        ''' initializer.
        ''' </summary>
        Private _Invoiceno As String = String.Empty
        ''' <summary>
        ''' A customer code can appear here, inside the nested Customer and on each InvoiceAmts
        ''' line. The classes keep every copy as read and never check that they match.
        ''' </summary>
        Private _CustomerCode As String = String.Empty
        Private _InternalRef As String = String.Empty
        ''' <summary>
        ''' Held as raw text; nothing in this class limits it to a set of status values.
        ''' </summary>
        Private _InvStatus As String = String.Empty
        Private _OrderNo As String = String.Empty
        Private _PromoType As String = String.Empty
        ''' <summary>
        ''' An absent &lt;SaleDate&gt; gives Date.MinValue and an absent &lt;TotalSale&gt; gives 0,
        ''' so a real zero looks the same.
        ''' </summary>
        Private _SaleDate As Date = Nothing
        ''' <summary>
        ''' SaleLocation and SaleLocationCode are stored side by side; neither is derived from the
        ''' other.
        ''' </summary>
        Private _SaleLocation As String = String.Empty
        Private _SaleLocationCode As String = String.Empty
        ''' <summary>
        ''' SalesRep and SalesRepID are likewise two independent strings.
        ''' </summary>
        Private _SalesRep As String = String.Empty
        Private _SalesRepID As String = String.Empty
        ''' <summary>
        ''' TotalSale is kept as read, and nothing here sums the SalesTotal of the InvoiceAmts lines
        ''' or compares the result with it. A file with lines of 60.00 and 40.00 and a TotalSale of
        ''' 90.00 still loads.
        ''' </summary>
        Private _TotalSale As Decimal = Nothing
        ''' <summary>
        ''' Stays Nothing when the invoice has no &lt;Customer&gt; element.
        ''' </summary>
        Private _Customer As Customer
        ''' <summary>
        ''' Each of these four holds a single nested element of the matching name and stays Nothing
        ''' when the invoice has no such element.
        ''' </summary>
        Private _RebateAmts As RebateAmts
        Private _CommissionAmts As CommissionAmts
        Private _AddDedAmts As AddDedAmts
        Private _BonusAmts As BonusAmts
        ''' <summary>
        ''' On an Invoice created with New this stays Nothing until assigned, so hand-built invoices
        ''' must set it before their lines are iterated.
        ''' </summary>
        Private _InvoiceAmts() As InvoiceAmts

        Public Property Invoiceno() As String
            Get
                Return Me._Invoiceno
            End Get
            Set(ByVal Value As String)
                Me._Invoiceno = Value
            End Set
        End Property

        Public Property CustomerCode() As String
            Get
                Return Me._CustomerCode
            End Get
            Set(ByVal Value As String)
                Me._CustomerCode = Value
            End Set
        End Property

        ''' <summary>
        ''' InternalRef, OrderNo and PromoType are stored as read; nothing in this class ties them
        ''' to other records.
        ''' </summary>
        Public Property InternalRef() As String
            Get
                Return Me._InternalRef
            End Get
            Set(ByVal Value As String)
                Me._InternalRef = Value
            End Set
        End Property

        Public Property InvStatus() As String
            Get
                Return Me._InvStatus
            End Get
            Set(ByVal Value As String)
                Me._InvStatus = Value
            End Set
        End Property

        Public Property OrderNo() As String
            Get
                Return Me._OrderNo
            End Get
            Set(ByVal Value As String)
                Me._OrderNo = Value
            End Set
        End Property

        Public Property PromoType() As String
            Get
                Return Me._PromoType
            End Get
            Set(ByVal Value As String)
                Me._PromoType = Value
            End Set
        End Property

        ''' <summary>
        ''' Parsed with the same XML date rules as Payment's Date. A date in a regional format fails
        ''' the whole Sales file, not just this invoice.
        ''' </summary>
        Public Property SaleDate() As Date
            Get
                Return Me._SaleDate
            End Get
            Set(ByVal Value As Date)
                Me._SaleDate = Value
            End Set
        End Property

        Public Property SaleLocation() As String
            Get
                Return Me._SaleLocation
            End Get
            Set(ByVal Value As String)
                Me._SaleLocation = Value
            End Set
        End Property

        Public Property SaleLocationCode() As String
            Get
                Return Me._SaleLocationCode
            End Get
            Set(ByVal Value As String)
                Me._SaleLocationCode = Value
            End Set
        End Property

        Public Property SalesRep() As String
            Get
                Return Me._SalesRep
            End Get
            Set(ByVal Value As String)
                Me._SalesRep = Value
            End Set
        End Property

        Public Property SalesRepID() As String
            Get
                Return Me._SalesRepID
            End Get
            Set(ByVal Value As String)
                Me._SalesRepID = Value
            End Set
        End Property

        ''' <summary>
        ''' For example, 1250.00 loads as 1250.00, while 1,250.00 fails because XML decimals allow
        ''' no group separator.
        ''' </summary>
        Public Property TotalSale() As Decimal
            Get
                Return Me._TotalSale
            End Get
            Set(ByVal Value As Decimal)
                Me._TotalSale = Value
            End Set
        End Property

        ''' <summary>
        ''' Uses the same Customer class as the CSV import, but here its fields come from child
        ''' elements named after the properties, e.g. &lt;CustomerCode&gt; and &lt;Add&gt;, not from
        ''' CSV column names.
        ''' </summary>
        <XmlElement("Customer")> _
        Public Property Customer() As Customer
            Get
                ' Returns Nothing for an invoice without a Customer element, so reading
                ' Customer.Name on such an invoice throws NullReferenceException.
                Return Me._Customer
            End Get
            Set(ByVal Value As Customer)
                Me._Customer = Value
            End Set
        End Property

        <XmlElement("RebateAmts")> _
        Public Property RebateAmts() As RebateAmts
            Get
                Return Me._RebateAmts
            End Get
            Set(ByVal Value As RebateAmts)
                Me._RebateAmts = Value
            End Set
        End Property

        <XmlElement("CommissionAmts")> _
        Public Property CommissionAmts() As CommissionAmts
            Get
                Return Me._CommissionAmts
            End Get
            Set(ByVal Value As CommissionAmts)
                Me._CommissionAmts = Value
            End Set
        End Property

        <XmlElement("AddDedAmts")> _
        Public Property AddDedAmts() As AddDedAmts
            Get
                Return Me._AddDedAmts
            End Get
            Set(ByVal Value As AddDedAmts)
                Me._AddDedAmts = Value
            End Set
        End Property

        <XmlElement("BonusAmts")> _
        Public Property BonusAmts() As BonusAmts
            Get
                Return Me._BonusAmts
            End Get
            Set(ByVal Value As BonusAmts)
                Me._BonusAmts = Value
            End Set
        End Property

        ''' <summary>
        ''' Each repeated &lt;InvoiceAmts&gt; element becomes one entry, in document order.
        ''' </summary>
        <XmlElement("InvoiceAmts")> _
        Public Property InvoiceAmtsCollection() As InvoiceAmts()
            Get
                Return Me._InvoiceAmts
            End Get
            Set(ByVal Value As InvoiceAmts())
                Me._InvoiceAmts = Value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' One sale line. Amounts must be in XML number format with '.' as the separator. Absent
    ''' amounts stay 0 and absent strings stay "".
    ''' </summary>
    <Serializable(), XmlRoot(Namespace:="", IsNullable:=False)> _
    Public Class InvoiceAmts

        ''' <summary>
        ''' TaxCode is held per line, so one invoice can carry different tax codes on different
        ''' lines.
        ''' </summary>
        Private _TaxCode As String = String.Empty
        Private _CustomerCode As String = String.Empty
        ''' <summary>
        ''' InvoiceType is free text per line; nothing in this class restricts its values.
        ''' </summary>
        Private _InvoiceType As String = String.Empty
        Private _ItemCode As String = String.Empty
        Private _ItemDescription As String = String.Empty
        ''' <summary>
        ''' SalesSubtotal, SalesGST and SalesTotal are independent. For a line of 100.00 and 10.00,
        ''' the class keeps whatever SalesTotal the file states instead of deriving 110.00.
        ''' </summary>
        Private _SalesSubtotal As Decimal = Nothing
        Private _SalesGST As Decimal = Nothing
        Private _SalesTotal As Decimal = Nothing

        Public Property TaxCode() As String
            Get
                Return Me._TaxCode
            End Get
            Set(ByVal Value As String)
                Me._TaxCode = Value
            End Set
        End Property

        Public Property CustomerCode() As String
            Get
                Return Me._CustomerCode
            End Get
            Set(ByVal Value As String)
                Me._CustomerCode = Value
            End Set
        End Property

        Public Property InvoiceType() As String
            Get
                Return Me._InvoiceType
            End Get
            Set(ByVal Value As String)
                Me._InvoiceType = Value
            End Set
        End Property

        ''' <summary>
        ''' Unlike on PurchaseAmts, an absent ItemCode here reads back as an empty string, because
        ''' the backing field starts as String.Empty.
        ''' </summary>
        Public Property ItemCode() As String
            Get
                Return Me._ItemCode
            End Get
            Set(ByVal Value As String)
                Me._ItemCode = Value
            End Set
        End Property

        Public Property ItemDescription() As String
            Get
                Return Me._ItemDescription
            End Get
            Set(ByVal Value As String)
                Me._ItemDescription = Value
            End Set
        End Property

        Public Property SalesSubtotal() As Decimal
            Get
                Return Me._SalesSubtotal
            End Get
            Set(ByVal Value As Decimal)
                Me._SalesSubtotal = Value
            End Set
        End Property

        Public Property SalesGST() As Decimal
            Get
                Return Me._SalesGST
            End Get
            Set(ByVal Value As Decimal)
                Me._SalesGST = Value
            End Set
        End Property

        Public Property SalesTotal() As Decimal
            Get
                Return Me._SalesTotal
            End Get
            Set(ByVal Value As Decimal)
                Me._SalesTotal = Value
            End Set
        End Property

    End Class

End Namespace
