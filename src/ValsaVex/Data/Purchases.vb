' Maps XML purchase data on three levels: the Purchases root holds repeated Purchase elements, and
' each Purchase holds header values plus repeated PurchaseAmts lines. Each property is a plain
' get/set wrapper over a private field, so a field's initial value is what the property returns
' when its element is absent from the file.
Imports System.Xml
Imports System.Xml.Serialization

Namespace ValsaVex.Data
''' <summary>
''' Same valsavex root as Sales and Payments; the type passed to the deserializer decides how a file
''' is read. Purchase elements sit directly under the root with no wrapper.
''' </summary>
<Serializable()>
<XmlRootAttribute("valsavex", Namespace:="", IsNullable:=False)>
Public Class Purchases

    ''' <summary>
    ''' Each Purchase element under the root becomes one entry, in document order.
    ''' </summary>
    Private purchaseField() As Purchase
    <XmlElement("Purchase")> _
    Public Property PurchaseCollection() As Purchase()
        Get
            Return Me.purchaseField
        End Get
        Set(ByVal value As Purchase())
            Me.purchaseField = value
        End Set
    End Property
End Class

''' <summary>
''' The XmlRootAttribute here applies only when a Purchase is serialized on its own; inside
''' Purchases, the element name comes from the XmlElement on PurchaseCollection.
''' </summary>
<Serializable()>
<XmlRootAttribute(Namespace:="", IsNullable:=False)> _
Public Class Purchase

    ''' <summary>
    ''' Text fields start as String.Empty rather than Nothing, so they hold a string even when their
    ''' element is missing.
    ''' </summary>
    Private invoicenoField As String = String.Empty
    Private supplierCodeField As String = String.Empty
    Private supplierIdField As String = String.Empty
    ''' <summary>
    ''' Date.MinValue is left when the Date element is missing. Text that is present must parse as
    ''' an XML dateTime, or Deserialize throws.
    ''' </summary>
    Private dateField As Date = Date.MinValue
    Private locationField As String = String.Empty
    Private locationCodeField As String = String.Empty
    ''' <summary>
    ''' TotalPurch is kept exactly as read and is not recomputed from the PurchaseAmts lines.
    ''' </summary>
    Private totalPurchField As Decimal = 0.0

    ''' <summary>
    ''' This field has no initializer, so a new Purchase starts with it as Nothing, unlike the other
    ''' fields.
    ''' </summary>
    Private purchaseAmtsField() As PurchaseAmts

    Public Property Invoiceno() As String
        Get
            Return Me.invoicenoField
        End Get
        Set(ByVal value As String)
            Me.invoicenoField = value
        End Set
    End Property
    Public Property SupplierCode() As String
        Get
            Return Me.supplierCodeField
        End Get
        Set(ByVal value As String)
            Me.supplierCodeField = value
        End Set
    End Property
    Public Property SupplierId() As String
        Get
            Return Me.supplierIdField
        End Get
        Set(ByVal value As String)
            Me.supplierIdField = value
        End Set
    End Property
    Public Property [Date]() As Date
        Get
            Return Me.dateField
        End Get
        Set(ByVal value As Date)
            Me.dateField = value
        End Set
    End Property
    Public Property Location() As String
        Get
            Return Me.locationField
        End Get
        Set(ByVal value As String)
            Me.locationField = value
        End Set
    End Property
    Public Property LocationCode() As String
        Get
            Return Me.locationCodeField
        End Get
        Set(ByVal value As String)
            Me.locationCodeField = value
        End Set
    End Property
    Public Property TotalPurch() As Decimal
        Get
            Return Me.totalPurchField
        End Get
        Set(ByVal value As Decimal)
            Me.totalPurchField = value
        End Set
    End Property
    ''' <summary>
    ''' PurchaseAmts elements repeat directly inside Purchase with no wrapper element, and each
    ''' becomes one array entry in order.
    ''' </summary>
    <XmlElement("PurchaseAmts")> _
    Public Property PurchaseAmtsCollection() As PurchaseAmts()
        Get
            Return Me.purchaseAmtsField
        End Get
        Set(ByVal value As PurchaseAmts())
            Me.purchaseAmtsField = value
        End Set
    End Property
End Class

''' <summary>
''' One line of a purchase. It repeats SupplierCode, SupplierId, Location and LocationCode from its
''' Purchase, and nothing here checks that the two agree.
''' </summary>
<Serializable()>
<XmlRootAttribute(Namespace:="", IsNullable:=False)> _
Public Class PurchaseAmts

    ''' <summary>
    ''' These seven text fields have no initializer, unlike those in Purchase, so a line whose
    ''' element omits one returns Nothing for it.
    ''' </summary>
    Private supplierCodeField As String
    Private supplierIdField As String
    Private invoiceTypeField As String
    Private locationField As String
    Private locationCodeField As String
    Private itemCodeField As String
    Private itemDescriptionField As String
    ''' <summary>
    ''' Amounts start at 0. Subtotal, GST and Total are each read from their own element and not
    ''' derived from one another, so a line with Subtotal 100 and GST 10 keeps whatever Total the
    ''' file gives.
    ''' </summary>
    Private subtotalField As Decimal = 0.0
    Private gSTField As Decimal = 0.0
    Private totalField As Decimal = 0.0
    ''' <summary>
    ''' The tax fields default to String.Empty, like Purchase's text fields, not Nothing like the
    ''' other line fields.
    ''' </summary>
    Private _taxCode As String = String.Empty
    Private _taxCodeId As String = String.Empty

    Public Property SupplierCode() As String
        Get
            Return Me.supplierCodeField
        End Get
        Set(ByVal value As String)
            Me.supplierCodeField = value
        End Set
    End Property
    Public Property SupplierId() As String
        Get
            Return Me.supplierIdField
        End Get
        Set(ByVal value As String)
            Me.supplierIdField = value
        End Set
    End Property
    Public Property InvoiceType() As String
        Get
            Return Me.invoiceTypeField
        End Get
        Set(ByVal value As String)
            Me.invoiceTypeField = value
        End Set
    End Property
    Public Property Location() As String
        Get
            Return Me.locationField
        End Get
        Set(ByVal value As String)
            Me.locationField = value
        End Set
    End Property
    Public Property LocationCode() As String
        Get
            Return Me.locationCodeField
        End Get
        Set(ByVal value As String)
            Me.locationCodeField = value
        End Set
    End Property
    Public Property ItemCode() As String
        Get
            Return Me.itemCodeField
        End Get
        Set(ByVal value As String)
            Me.itemCodeField = value
        End Set
    End Property
    Public Property ItemDescription() As String
        Get
            Return Me.itemDescriptionField
        End Get
        Set(ByVal value As String)
            Me.itemDescriptionField = value
        End Set
    End Property
    Public Property Subtotal() As Decimal
        Get
            Return Me.subtotalField
        End Get
        Set(ByVal value As Decimal)
            Me.subtotalField = value
        End Set
    End Property
    Public Property GST() As Decimal
        Get
            Return Me.gSTField
        End Get
        Set(ByVal value As Decimal)
            Me.gSTField = value
        End Set
    End Property
    Public Property Total() As Decimal
        Get
            Return Me.totalField
        End Get
        Set(ByVal value As Decimal)
            Me.totalField = value
        End Set
    End Property
    Public Property TaxCode() As String
        Get
            Return _taxCode
        End Get
        Set(ByVal value As String)
            _taxCode = value
        End Set
    End Property

    ''' <summary>
    ''' TaxCodeId is read only from its own element; nothing here links it to TaxCode.
    ''' </summary>
    Public Property TaxCodeId() As String
        Get
            Return _taxCodeId
        End Get
        Set(ByVal value As String)
            _taxCodeId = value
        End Set
    End Property
End Class
End Namespace
