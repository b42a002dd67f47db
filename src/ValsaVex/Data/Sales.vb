' Maps XML sales data: the Sales root holds repeated Invoice elements, each with header values,
' single nested blocks for the customer and amount groups, and repeated InvoiceAmts lines.
Imports System.Xml
Imports System.Xml.Serialization

Namespace ValsaVex.Data
<Serializable()>
<XmlRootAttribute("valsavex", Namespace:="", IsNullable:=False)>
Public Class Sales

    Private _invoice() As Invoice
    ''' <summary>
    ''' Invoice elements sit directly under the valsavex root, which Payments and Purchases also
    ''' use, so the type given to Deserialize decides which class reads a file.
    ''' </summary>
    <XmlElement("Invoice")>
    Public Property InvoiceCollection() As Invoice()
        Get
            Return Me._invoice
        End Get
        Set(ByVal value As Invoice())
            Me._invoice = value
        End Set
    End Property

End Class

<Serializable()>
<XmlRootAttribute(Namespace:="", IsNullable:=False)>
Public Class Invoice
    Public Property Invoiceno() As String = String.Empty
    Public Property CustomerCode() As String = String.Empty
    Public Property InternalRef() As String = String.Empty
    Public Property InvStatus() As String = String.Empty
    Public Property OrderNo() As String = String.Empty
    Public Property PromoType() As String = String.Empty
    ''' <summary>
    ''' Date.MinValue and 0 remain when SaleDate or TotalSale is absent; TotalSale is not summed
    ''' from the InvoiceAmts lines.
    ''' </summary>
    Public Property SaleDate() As Date = Date.MinValue
    Public Property SaleLocation() As String = String.Empty
    Public Property SaleLocationCode() As String = String.Empty
    Public Property SalesRep() As String = String.Empty
    Public Property SalesRepID() As String = String.Empty
    Public Property TotalSale() As Decimal = 0.0
    ''' <summary>
    ''' Reuses the Customer class from the CSV import, so child elements must use its property
    ''' names, such as CustomerCode rather than CODE. A missing element leaves this Nothing.
    ''' </summary>
    <XmlElement("Customer")>
    Public Property Customer() As Customer
    <XmlElement("RebateAmts")>
    Public Property RebateAmts() As RebateAmts
    <XmlElement("CommissionAmts")>
    Public Property CommissionAmts() As CommissionAmts
    <XmlElement("AddDedAmts")>
    Public Property AddDedAmts() As AddDedAmts
    <XmlElement("BonusAmts")>
    Public Property BonusAmts() As BonusAmts
    ''' <summary>
    ''' InvoiceAmts elements repeat directly inside Invoice with no wrapper.
    ''' </summary>
    <XmlElement("InvoiceAmts")>
    Public Property InvoiceAmtsCollection() As InvoiceAmts()
End Class

<Serializable()>
<XmlRootAttribute(Namespace:="", IsNullable:=False)>
Public Class InvoiceAmts
    Public Property TaxCode() As String = String.Empty
    Public Property CustomerCode() As String = String.Empty
    Public Property InvoiceType() As String = String.Empty
    Public Property ItemCode() As String = String.Empty
    Public Property ItemDescription() As String = String.Empty
    Public Property SalesSubtotal() As Decimal = 0.0
    Public Property SalesGST() As Decimal = 0.0
    Public Property SalesTotal() As Decimal = 0.0
End Class
End Namespace
