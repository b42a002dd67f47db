' Stand-in for the QuickBooks SDK (Interop.QBFC8), which cannot be had here: the session manager and the
' message sets. BeginSession loads the company file (this stand-in's own XML, see Company.vb), DoRequests
' runs the requests in order against it, and the company is written back after every set that changed
' something and at EndSession.

Public Class QBSessionManager
    Implements IQBSessionManager

    Private _connected As Boolean
    Private _company As Company

    ''' <summary>
    ''' The application ID, name and connection type are ignored here, and no program is contacted;
    ''' in the SDK this call opens a connection to QuickBooks under the given application name.
    ''' </summary>
    Public Overridable Sub OpenConnection2(AppID As String, AppName As String, connType As ENConnectionType) Implements IQBSessionManager.OpenConnection2
        _connected = True
    End Sub

    ''' <summary>
    ''' The open mode is ignored here, so single-user and multi-user requests behave alike, unlike
    ''' the SDK, where the mode decides how QuickBooks opens the company file.
    ''' </summary>
    Public Overridable Sub BeginSession(qbFile As String, openMode As ENOpenMode) Implements IQBSessionManager.BeginSession
        If Not _connected Then Throw New InvalidOperationException("BeginSession: OpenConnection2 has not been called.")
        If _company IsNot Nothing Then Throw New InvalidOperationException("BeginSession: a session is already open.")
        _company = Company.Load(qbFile)
    End Sub

    Public Overridable Sub EndSession() Implements IQBSessionManager.EndSession
        If _company Is Nothing Then Return
        _company.Save()
        _company = Nothing
    End Sub

    Public Overridable Sub CloseConnection() Implements IQBSessionManager.CloseConnection
        EndSession()
        _connected = False
    End Sub

    ''' <summary>
    ''' The country and qbXML version arguments are ignored here, and every set is built the same
    ''' way; in the SDK they choose the country edition and qbXML version that the request set
    ''' targets.
    ''' </summary>
    Public Overridable Function CreateMsgSetRequest(Country As String, qbXMLMajorVersion As Short, qbXMLMinorVersion As Short) As IMsgSetRequest Implements IQBSessionManager.CreateMsgSetRequest
        Return New MsgSetRequest
    End Function

    Public Overridable Function DoRequests(request As IMsgSetRequest) As IMsgSetResponse Implements IQBSessionManager.DoRequests
        If _company Is Nothing Then Throw New InvalidOperationException("DoRequests: no session is open (call BeginSession first).")
        Dim msgSet = DirectCast(request, MsgSetRequest)
        Dim responses As New ResponseList
        For i As Integer = 0 To msgSet.Requests.Count - 1
            Dim response = _company.Process(msgSet.Requests(i).Detail, CStr(i))
            responses.Items.Add(response)
            ' Status 1 (nothing found) is a warning, not an error.
            If response.StatusCode > 1 AndAlso msgSet.Attributes.OnError = ENRqOnError.roeStop Then Exit For
        Next
        If _company.Changed Then _company.Save()
        Return New MsgSetResponse(responses)
    End Function
End Class

''' <summary>The same manager under its other creatable name.</summary>
Public Class QBSessionManagerClass
    Inherits QBSessionManager
End Class

Public Class AttributesRqSet
    Implements IAttributesRqSet

    Public Property OnError As ENRqOnError = ENRqOnError.roeStop Implements IAttributesRqSet.OnError
End Class

Public Class Request
    Implements IRequest

    Private ReadOnly _detail As IQBBase

    Public Sub New(detail As IQBBase)
        _detail = detail
    End Sub

    Public ReadOnly Property Detail As IQBBase Implements IRequest.Detail
        Get
            Return _detail
        End Get
    End Property
End Class

Public Class RequestList
    Implements IRequestList

    Private ReadOnly _items As List(Of Request)

    Public Sub New(items As List(Of Request))
        _items = items
    End Sub

    Public Function GetAt(index As Integer) As IRequest Implements IRequestList.GetAt
        Return _items(index)
    End Function
End Class

Public Class MsgSetRequest
    Implements IMsgSetRequest

    Public ReadOnly Requests As New List(Of Request)

    Public ReadOnly Property Attributes As IAttributesRqSet = New AttributesRqSet Implements IMsgSetRequest.Attributes

    Public ReadOnly Property RequestList As IRequestList Implements IMsgSetRequest.RequestList
        Get
            Return New RequestList(Requests)
        End Get
    End Property

    Private Function Append(Of T As IQBBase)(detail As T) As T
        Requests.Add(New Request(detail))
        Return detail
    End Function

    Public Function AppendAccountQueryRq() As IAccountQuery Implements IMsgSetRequest.AppendAccountQueryRq
        Return Append(New ListQueryRq("AccountQuery"))
    End Function

    Public Function AppendBillAddRq() As IBillAdd Implements IMsgSetRequest.AppendBillAddRq
        Return Append(New PurchaseAddRq("BillAdd"))
    End Function

    Public Function AppendCheckAddRq() As ICheckAdd Implements IMsgSetRequest.AppendCheckAddRq
        Return Append(New CheckAddRq)
    End Function

    Public Function AppendClassQueryRq() As IClassQuery Implements IMsgSetRequest.AppendClassQueryRq
        Return Append(New ListQueryRq("ClassQuery"))
    End Function

    Public Function AppendClassAddRq() As IClassAdd Implements IMsgSetRequest.AppendClassAddRq
        Return Append(New NameAddRq("ClassAdd"))
    End Function

    Public Function AppendCreditMemoAddRq() As ICreditMemoAdd Implements IMsgSetRequest.AppendCreditMemoAddRq
        Return Append(New SalesAddRq("CreditMemoAdd"))
    End Function

    Public Function AppendCustomerQueryRq() As ICustomerQuery Implements IMsgSetRequest.AppendCustomerQueryRq
        Return Append(New ListQueryRq("CustomerQuery"))
    End Function

    Public Function AppendCustomerAddRq() As ICustomerAdd Implements IMsgSetRequest.AppendCustomerAddRq
        Return Append(New CustomerRq("CustomerAdd"))
    End Function

    Public Function AppendCustomerModRq() As ICustomerMod Implements IMsgSetRequest.AppendCustomerModRq
        Return Append(New CustomerRq("CustomerMod"))
    End Function

    Public Function AppendEmployeeQueryRq() As IEmployeeQuery Implements IMsgSetRequest.AppendEmployeeQueryRq
        Return Append(New ListQueryRq("EmployeeQuery"))
    End Function

    Public Function AppendEmployeeAddRq() As IEmployeeAdd Implements IMsgSetRequest.AppendEmployeeAddRq
        Return Append(New EmployeeAddRq)
    End Function

    Public Function AppendInvoiceAddRq() As IInvoiceAdd Implements IMsgSetRequest.AppendInvoiceAddRq
        Return Append(New SalesAddRq("InvoiceAdd"))
    End Function

    Public Function AppendInvoiceQueryRq() As IInvoiceQuery Implements IMsgSetRequest.AppendInvoiceQueryRq
        Return Append(New InvoiceQueryRq)
    End Function

    Public Function AppendItemQueryRq() As IItemQuery Implements IMsgSetRequest.AppendItemQueryRq
        Return Append(New ListQueryRq("ItemQuery"))
    End Function

    Public Function AppendJournalEntryAddRq() As IJournalEntryAdd Implements IMsgSetRequest.AppendJournalEntryAddRq
        Return Append(New JournalEntryAddRq)
    End Function

    Public Function AppendPaymentMethodQueryRq() As IPaymentMethodQuery Implements IMsgSetRequest.AppendPaymentMethodQueryRq
        Return Append(New ListQueryRq("PaymentMethodQuery"))
    End Function

    Public Function AppendPaymentMethodAddRq() As IPaymentMethodAdd Implements IMsgSetRequest.AppendPaymentMethodAddRq
        Return Append(New NameAddRq("PaymentMethodAdd"))
    End Function

    Public Function AppendPreferencesQueryRq() As IPreferencesQuery Implements IMsgSetRequest.AppendPreferencesQueryRq
        Return Append(New PreferencesQueryRq)
    End Function

    Public Function AppendReceivePaymentAddRq() As IReceivePaymentAdd Implements IMsgSetRequest.AppendReceivePaymentAddRq
        Return Append(New ReceivePaymentAddRq)
    End Function

    Public Function AppendSalesRepQueryRq() As ISalesRepQuery Implements IMsgSetRequest.AppendSalesRepQueryRq
        Return Append(New ListQueryRq("SalesRepQuery"))
    End Function

    Public Function AppendSalesRepAddRq() As ISalesRepAdd Implements IMsgSetRequest.AppendSalesRepAddRq
        Return Append(New SalesRepAddRq)
    End Function

    Public Function AppendTxnDelRq() As ITxnDel Implements IMsgSetRequest.AppendTxnDelRq
        Return Append(New TxnDelRq)
    End Function

    Public Function AppendVendorQueryRq() As IVendorQuery Implements IMsgSetRequest.AppendVendorQueryRq
        Return Append(New ListQueryRq("VendorQuery"))
    End Function

    Public Function AppendVendorAddRq() As IVendorAdd Implements IMsgSetRequest.AppendVendorAddRq
        Return Append(New NameAddRq("VendorAdd"))
    End Function

    Public Function AppendVendorCreditAddRq() As IVendorCreditAdd Implements IMsgSetRequest.AppendVendorCreditAddRq
        Return Append(New PurchaseAddRq("VendorCreditAdd"))
    End Function
End Class

Public Class Response
    Implements IResponse

    Private ReadOnly _code As Integer
    Private ReadOnly _message As String
    Private ReadOnly _detail As IQBBase
    Private ReadOnly _requestID As String

    Public Sub New(code As Integer, message As String, detail As IQBBase, requestID As String)
        _code = code
        _message = message
        _detail = detail
        _requestID = requestID
    End Sub

    Public ReadOnly Property StatusCode As Integer Implements IResponse.StatusCode
        Get
            Return _code
        End Get
    End Property

    Public ReadOnly Property StatusMessage As String Implements IResponse.StatusMessage
        Get
            Return _message
        End Get
    End Property

    Public ReadOnly Property Detail As IQBBase Implements IResponse.Detail
        Get
            Return _detail
        End Get
    End Property

    Public ReadOnly Property RequestID As String Implements IResponse.RequestID
        Get
            Return _requestID
        End Get
    End Property
End Class

Public Class ResponseList
    Implements IResponseList

    Public ReadOnly Items As New List(Of Response)

    Public ReadOnly Property Count As Integer Implements IResponseList.Count
        Get
            Return Items.Count
        End Get
    End Property

    Public Function GetAt(index As Integer) As IResponse Implements IResponseList.GetAt
        Return Items(index)
    End Function
End Class

Public Class MsgSetResponse
    Implements IMsgSetResponse

    Private ReadOnly _list As ResponseList

    Public Sub New(list As ResponseList)
        _list = list
    End Sub

    Public ReadOnly Property ResponseList As IResponseList Implements IMsgSetResponse.ResponseList
        Get
            Return _list
        End Get
    End Property
End Class
