' Plain data holders for sales-type amounts and stock transfers, shaped so that XmlSerializer can
' write them to XML and read them back. Four classes with identical fields (tax code, customer,
' invoice type, item and three money amounts) are written with no XML namespace, and each has its
' own root element name. Transfers wraps an array of Transfer records under a fixed root element.
' No logic links the classes or checks any value, so whatever a caller sets is what gets written.
' On reading, XmlSerializer builds each object with its implicit parameterless constructor, so the
' field initializers run first and any element missing from the XML keeps its default.
Imports System.Xml.Serialization
Namespace ValsaVex.Data

    ''' <summary>
    ''' Don't name this Class Sales, because confusion may arise with D.O.M.Sales
    ''' </summary>
    <Serializable(), _
    XmlRootAttribute(Namespace:="", IsNullable:=False)> _
    Public Class RebateAmts

        ''' <summary>
        ''' String fields start as String.Empty rather than Nothing, so a fresh object serializes
        ''' each of them as an empty element such as &lt;TaxCode /&gt;; if a setter is given
        ''' Nothing, XmlSerializer leaves that element out instead.
        ''' </summary>
        Private _TaxCode As String = String.Empty
        Private _CustomerCode As String = String.Empty
        Private _InvoiceType As String = String.Empty
        Private _ItemCode As String = String.Empty
        Private _ItemDescription As String = String.Empty
        ''' <summary>
        ''' Assigning Nothing to a Decimal gives its default of 0D, so an amount that is never set
        ''' is written as 0, not left out.
        ''' </summary>
        Private _SalesSubtotal As Decimal = Nothing
        Private _SalesGST As Decimal = Nothing
        Private _SalesTotal As Decimal = Nothing

        ''' <summary>
        ''' Properties declared with no access modifier are Public in VB, and XmlSerializer picks up
        ''' public read/write properties, using each property name as the element name unless an
        ''' attribute changes it.
        ''' </summary>
        Property TaxCode() As String
            Get
                Return _TaxCode
            End Get
            Set(ByVal value As String)
                _TaxCode = value
            End Set
        End Property

        Property CustomerCode() As String
            Get
                Return _CustomerCode
            End Get
            Set(ByVal value As String)
                _CustomerCode = value
            End Set
        End Property

        Property InvoiceType() As String
            Get
                Return _InvoiceType
            End Get
            Set(ByVal value As String)
                _InvoiceType = value
            End Set
        End Property


        Property ItemCode() As String
            Get
                Return _ItemCode
            End Get
            Set(ByVal value As String)
                _ItemCode = value
            End Set
        End Property
        Property ItemDescription() As String
            Get
                Return _ItemDescription
            End Get
            Set(ByVal value As String)
                _ItemDescription = value
            End Set
        End Property

        ''' <summary>
        ''' Each amount is stored exactly as given, with no rounding and no check for sign or scale.
        ''' </summary>
        Property SalesSubtotal() As Decimal
            Get
                Return _SalesSubtotal
            End Get
            Set(ByVal value As Decimal)
                _SalesSubtotal = value
            End Set
        End Property


        Property SalesGST() As Decimal
            Get
                Return _SalesGST
            End Get
            Set(ByVal value As Decimal)
                _SalesGST = value
            End Set
        End Property

        ''' <summary>
        ''' SalesTotal is not derived from the other two amounts: setting SalesSubtotal to 100 and
        ''' SalesGST to 10 leaves SalesTotal at 0 until it is set to 110 explicitly, and nothing
        ''' rejects a total that disagrees.
        ''' </summary>
        Property SalesTotal() As Decimal
            Get
                Return _SalesTotal
            End Get
            Set(ByVal value As Decimal)
                _SalesTotal = value
            End Set
        End Property


    End Class

    ''' <summary>
    ''' Same fields and XML shape as RebateAmts, but the four amount classes share no base class or
    ''' interface. A member added to one shows up only in that class's XML and must be copied by
    ''' hand if the others should match.
    ''' </summary>
    <Serializable(), _
    XmlRootAttribute(Namespace:="", IsNullable:=False)> _
    Public Class CommissionAmts
        ''' <summary>
        ''' Each instance holds its own fields; nothing here is shared or static across objects.
        ''' </summary>
        Private _TaxCode As String = String.Empty
        Private _CustomerCode As String = String.Empty
        Private _InvoiceType As String = String.Empty
        Private _ItemCode As String = String.Empty
        Private _ItemDescription As String = String.Empty
        ''' <summary>
        ''' Defaults to 0 when unset, as in the other amount classes.
        ''' </summary>
        Private _SalesSubtotal As Decimal = Nothing
        Private _SalesGST As Decimal = Nothing
        Private _SalesTotal As Decimal = Nothing

        Property TaxCode() As String
            Get
                Return _TaxCode
            End Get
            Set(ByVal value As String)
                _TaxCode = value
            End Set
        End Property

        Property CustomerCode() As String
            Get
                Return _CustomerCode
            End Get
            Set(ByVal value As String)
                _CustomerCode = value
            End Set
        End Property

        Property InvoiceType() As String
            Get
                Return _InvoiceType
            End Get
            Set(ByVal value As String)
                _InvoiceType = value
            End Set
        End Property


        Property ItemCode() As String
            Get
                Return _ItemCode
            End Get
            Set(ByVal value As String)
                _ItemCode = value
            End Set
        End Property
        Property ItemDescription() As String
            Get
                Return _ItemDescription
            End Get
            Set(ByVal value As String)
                _ItemDescription = value
            End Set
        End Property

        ''' <summary>
        ''' Decimal values are written in invariant format, so the XML holds a dot as the decimal
        ''' separator whatever the machine's culture is.
        ''' </summary>
        Property SalesSubtotal() As Decimal
            Get
                Return _SalesSubtotal
            End Get
            Set(ByVal value As Decimal)
                _SalesSubtotal = value
            End Set
        End Property


        Property SalesGST() As Decimal
            Get
                Return _SalesGST
            End Get
            Set(ByVal value As Decimal)
                _SalesGST = value
            End Set
        End Property

        Property SalesTotal() As Decimal
            Get
                Return _SalesTotal
            End Get
            Set(ByVal value As Decimal)
                _SalesTotal = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' When this class is the document root, the element is named AddDedAmts after the class, since
    ''' the attribute sets only the namespace and nullability.
    ''' </summary>
    <Serializable(), _
    XmlRootAttribute(Namespace:="", IsNullable:=False)> _
    Public Class AddDedAmts
        ''' <summary>
        ''' A missing element on read keeps this String.Empty default, while an empty element reads
        ''' back as an empty string.
        ''' </summary>
        Private _TaxCode As String = String.Empty
        Private _CustomerCode As String = String.Empty
        Private _InvoiceType As String = String.Empty
        Private _ItemCode As String = String.Empty
        Private _ItemDescription As String = String.Empty
        Private _SalesSubtotal As Decimal = Nothing
        Private _SalesGST As Decimal = Nothing
        Private _SalesTotal As Decimal = Nothing

        Property TaxCode() As String
            Get
                Return _TaxCode
            End Get
            Set(ByVal value As String)
                _TaxCode = value
            End Set
        End Property

        Property CustomerCode() As String
            Get
                Return _CustomerCode
            End Get
            Set(ByVal value As String)
                _CustomerCode = value
            End Set
        End Property

        Property InvoiceType() As String
            Get
                Return _InvoiceType
            End Get
            Set(ByVal value As String)
                _InvoiceType = value
            End Set
        End Property


        Property ItemCode() As String
            Get
                Return _ItemCode
            End Get
            Set(ByVal value As String)
                _ItemCode = value
            End Set
        End Property
        Property ItemDescription() As String
            Get
                Return _ItemDescription
            End Get
            Set(ByVal value As String)
                _ItemDescription = value
            End Set
        End Property

        ''' <summary>
        ''' No validation runs here, so a negative value passes through unchanged.
        ''' </summary>
        Property SalesSubtotal() As Decimal
            Get
                Return _SalesSubtotal
            End Get
            Set(ByVal value As Decimal)
                _SalesSubtotal = value
            End Set
        End Property


        Property SalesGST() As Decimal
            Get
                Return _SalesGST
            End Get
            Set(ByVal value As Decimal)
                _SalesGST = value
            End Set
        End Property

        Property SalesTotal() As Decimal
            Get
                Return _SalesTotal
            End Get
            Set(ByVal value As Decimal)
                _SalesTotal = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' BonusAmts repeats the same eight-member layout; code that fills these objects has to set
    ''' each class's properties separately.
    ''' </summary>
    <Serializable(), _
    XmlRootAttribute(Namespace:="", IsNullable:=False)> _
    Public Class BonusAmts
        Private _TaxCode As String = String.Empty
        Private _CustomerCode As String = String.Empty
        Private _InvoiceType As String = String.Empty
        Private _ItemCode As String = String.Empty
        Private _ItemDescription As String = String.Empty
        ''' <summary>
        ''' Zero here can mean either a real zero or a value that was never set, because the type
        ''' cannot tell them apart.
        ''' </summary>
        Private _SalesSubtotal As Decimal = Nothing
        Private _SalesGST As Decimal = Nothing
        Private _SalesTotal As Decimal = Nothing

        Property TaxCode() As String
            Get
                Return _TaxCode
            End Get
            Set(ByVal value As String)
                _TaxCode = value
            End Set
        End Property

        Property CustomerCode() As String
            Get
                Return _CustomerCode
            End Get
            Set(ByVal value As String)
                _CustomerCode = value
            End Set
        End Property

        Property InvoiceType() As String
            Get
                Return _InvoiceType
            End Get
            Set(ByVal value As String)
                _InvoiceType = value
            End Set
        End Property


        Property ItemCode() As String
            Get
                Return _ItemCode
            End Get
            Set(ByVal value As String)
                _ItemCode = value
            End Set
        End Property
        Property ItemDescription() As String
            Get
                Return _ItemDescription
            End Get
            Set(ByVal value As String)
                _ItemDescription = value
            End Set
        End Property

        Property SalesSubtotal() As Decimal
            Get
                Return _SalesSubtotal
            End Get
            Set(ByVal value As Decimal)
                _SalesSubtotal = value
            End Set
        End Property


        Property SalesGST() As Decimal
            Get
                Return _SalesGST
            End Get
            Set(ByVal value As Decimal)
                _SalesGST = value
            End Set
        End Property

        ''' <summary>
        ''' As in the other classes, the total is stored as supplied and is not computed from the
        ''' subtotal and GST.
        ''' </summary>
        Property SalesTotal() As Decimal
            Get
                Return _SalesTotal
            End Get
            Set(ByVal value As Decimal)
                _SalesTotal = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' The root element is fixed as "valsavex" regardless of the class name. Serializable only
    ''' affects runtime serialization; XmlSerializer ignores it.
    ''' </summary>
    <Serializable()> _
    <XmlRoot("valsavex", Namespace:="", IsNullable:=False)> _
    Public Class Transfers
        ''' <summary>
        ''' Stays Nothing until the setter is called. The setter keeps the array reference it
        ''' receives and does not copy it, so later changes to that array are seen here.
        ''' </summary>
        Private _Transfer() As Transfer

        ''' <summary>
        ''' XmlElement on an array writes each item as a &lt;Transfer&gt; element directly under the
        ''' root, with no &lt;TransferCollection&gt; wrapper. A document of
        ''' &lt;valsavex&gt;&lt;Transfer&gt;…&lt;/Transfer&gt;&lt;Transfer&gt;…&lt;/Transfer&gt;&lt;/valsavex&gt;
        ''' therefore maps to a two-item array. When the array is Nothing, no Transfer elements are
        ''' written.
        ''' </summary>
        <XmlElement("Transfer")> _
        Public Property TransferCollection() As Transfer()
            Get
                Return _Transfer
            End Get
            Set(ByVal value() As Transfer)
                _Transfer = value
            End Set
        End Property
    End Class

    <Serializable()> _
    <XmlRoot(Namespace:="", IsNullable:=False)> _
    Public Class Transfer
        ''' <summary>
        ''' New Date gives DateTime.MinValue, so a transfer whose date is never set is still written
        ''' with that minimum value rather than being left out.
        ''' </summary>
        Private _Date As New Date
        Private _Cost As Decimal = Nothing
        Private _ConsNo As String = String.Empty
        Private _AccountRef As String = String.Empty
        Private _FromLocation As String = String.Empty
        Private _FromLocationCode As String = String.Empty
        Private _ToLocation As String = String.Empty
        Private _ToLocationCode As String = String.Empty

        ''' <summary>
        ''' Date is a VB keyword, so the property name is bracketed. XmlElement("Date") keeps the
        ''' element name fixed as Date, written in xs:dateTime form.
        ''' </summary>
        <XmlElement("Date")> _
        Property [Date]() As Date
            Get
                Return _Date
            End Get
            Set(ByVal value As Date)
                _Date = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to 0 when unset and is stored as given, with no check for a negative cost.
        ''' </summary>
        Property Cost() As Decimal
            Get
                Return _Cost
            End Get
            Set(ByVal value As Decimal)
                _Cost = value
            End Set
        End Property


        ''' <summary>
        ''' Starts as an empty string, so an unset value serializes as an empty element rather than
        ''' being left out.
        ''' </summary>
        Property ConsNo() As String
            Get
                Return _ConsNo
            End Get
            Set(ByVal value As String)
                _ConsNo = value
            End Set
        End Property


        Property AccountRef() As String
            Get
                Return _AccountRef
            End Get
            Set(ByVal value As String)
                _AccountRef = value
            End Set
        End Property


        ''' <summary>
        ''' The location name and its code are separate properties, and nothing keeps them
        ''' consistent with each other.
        ''' </summary>
        Property FromLocation() As String
            Get
                Return _FromLocation
            End Get
            Set(ByVal value As String)
                _FromLocation = value
            End Set
        End Property


        ''' <summary>
        ''' Written as its own element beside FromLocation, with no lookup or format check.
        ''' </summary>
        Property FromLocationCode() As String
            Get
                Return _FromLocationCode
            End Get
            Set(ByVal value As String)
                _FromLocationCode = value
            End Set
        End Property


        ''' <summary>
        ''' The destination name is independent of ToLocationCode; the class accepts any pair of
        ''' values.
        ''' </summary>
        Property ToLocation() As String
            Get
                Return _ToLocation
            End Get
            Set(ByVal value As String)
                _ToLocation = value
            End Set
        End Property


        ''' <summary>
        ''' Like the other strings in Transfer, a missing element on read leaves this as
        ''' String.Empty.
        ''' </summary>
        Property ToLocationCode() As String
            Get
                Return _ToLocationCode
            End Get
            Set(ByVal value As String)
                _ToLocationCode = value
            End Set
        End Property

    End Class
End Namespace
