' Maps XML payment data, where the Payments root holds Payment records.
Imports System.Xml
Imports System.Xml.Serialization

Namespace ValsaVex.Data
''' <summary>
''' Shares the valsavex root with Sales and Purchases, so the caller must pass the matching type.
''' </summary>
<Serializable()>
<XmlRootAttribute("valsavex", Namespace:="", IsNullable:=False)>
Public Class Payments

    Private _Payments() As Payment
    ''' <summary>
    ''' Payment elements sit directly under the root with no wrapper, and each one becomes one array
    ''' entry in document order.
    ''' </summary>
    <XmlElement("Payment")>
    Public Property PaymentCollection() As Payment()
        Get
            Return _Payments
        End Get
        Set(ByVal Value As Payment())
            _Payments = Value
        End Set
    End Property
End Class

<Serializable()>
<XmlRootAttribute(Namespace:="", IsNullable:=False)>
Public Class Payment
    Public Property Invoiceno As String = String.Empty
    Public Property CustomerCode As String = String.Empty
    Public Property CustomerName As String = String.Empty
    ''' <summary>
    ''' A property whose element is missing keeps its initial value, so DateTime.MinValue or 0 can
    ''' mean absent. Text that is present must be a valid XML date or decimal, or deserialization
    ''' throws.
    ''' </summary>
    Public Property [Date] As DateTime = DateTime.MinValue
    Public Property Subtotal As Decimal = 0.0
    Public Property GST As Decimal = 0.0
    Public Property Total As Decimal = 0.0
    Public Property Type As String = String.Empty
    Public Property Location As String = String.Empty
    Public Property LocationCode As String = String.Empty

    '--- new fields ---'
    Public Property IsAutoApply As Boolean = True
    Public Property AppliedToTxnTxnID As String = String.Empty
    Public Property AppliedToTxnPaymentAmount As Decimal = 0.0
    Public Property TaxCode As String = String.Empty
End Class
End Namespace
