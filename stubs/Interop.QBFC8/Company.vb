' Stand-in for the QuickBooks SDK (Interop.QBFC8), which cannot be had here: the in-memory company that
' carries out the requests. It is loaded from and saved to a plain XML file of this stand-in's own:
'
'   <QBCompany NextID="12">
'     <Preferences ClosingDate="2024-01-31" />
'     <Account ListID=".." Name="Cheque Account" AccountType="Bank" />
'     <Item ListID=".." Name="WIDGET-A" ItemType="Inventory" SalesTaxCode="GST" PurchaseTaxCode="GST" />
'     <Customer ListID=".." Name=".." EditSequence=".." ... />
'     <Invoice TxnID=".." RefNumber=".." TxnDate="2024-02-01" Customer=".." Total="10.00" BalanceRemaining="10.00">
'       <Line Item=".." Desc=".." Quantity="1" Rate="10.00" Amount="10.00" Class=".." SalesTaxCode="GST" />
'     </Invoice>
'     <ReceivePayment TxnID=".." ...><Applied TxnID=".." Amount="4.00" /></ReceivePayment>
'   </QBCompany>
'
' Every child of the root is one record: its element name is the record kind and its attributes are
' its fields; child elements are its lines. List records (Account, Class, Customer, Employee, Item,
' PaymentMethod, SalesRep, SalesTaxCode, Terms, Vendor) have a ListID and a Name (a sales rep's Name is
' its Initial); transactions (Bill, VendorCredit, Invoice, CreditMemo, ReceivePayment, Check,
' JournalEntry) have a TxnID. Records read without an ID get one. NextID numbers new IDs.

Imports System.Globalization
Imports System.IO

''' <summary>A request that fails: becomes the response's status code and message.</summary>
Public Class QBError
    Inherits Exception

    Public ReadOnly Code As Integer

    Public Sub New(code As Integer, message As String)
        MyBase.New(message)
        Me.Code = code
    End Sub
End Class

''' <summary>One record of the company file (or one line of a transaction).</summary>
Public Class Rec
    Public ReadOnly Kind As String
    Public ReadOnly Fields As New Dictionary(Of String, String)
    Public ReadOnly Lines As New List(Of Rec)

    Public Sub New(kind As String)
        Me.Kind = kind
    End Sub

    ''' <summary>A field's value; "" when absent.</summary>
    Default Public Property Item(name As String) As String
        Get
            Dim value As String = Nothing
            If Fields.TryGetValue(name, value) Then Return value
            Return ""
        End Get
        Set(value As String)
            Fields(name) = value
        End Set
    End Property
End Class

Public Class Company
    Private Shared ReadOnly ListKinds As String() = {"Account", "Class", "Customer", "Employee", "Item", "PaymentMethod", "SalesRep", "SalesTaxCode", "Terms", "Vendor"}
    Private Shared ReadOnly TxnKinds As String() = {"Bill", "VendorCredit", "Invoice", "CreditMemo", "ReceivePayment", "Check", "JournalEntry"}
    Private Shared ReadOnly EntityKinds As String() = {"Customer", "Vendor", "Employee"}
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    Public ReadOnly Path As String
    Public ReadOnly Records As New List(Of Rec)
    ''' <summary>True when something changed since the last Save.</summary>
    Public Changed As Boolean
    Private _nextID As Long

    Private Sub New(path As String)
        Me.Path = path
    End Sub

#Region "File"

    Public Shared Function Load(path As String) As Company
        If String.IsNullOrEmpty(path) OrElse Not File.Exists(path) Then
            Throw New FileNotFoundException("Could not find the QuickBooks company file '" & path & "'.", path)
        End If
        Dim doc As New XmlDocument
        doc.Load(path)
        Dim company As New Company(path)
        Dim nextID As String = doc.DocumentElement.GetAttribute("NextID")
        company._nextID = If(nextID = "", 0, CLng(nextID))
        For Each el In doc.DocumentElement.ChildNodes.OfType(Of XmlElement)()
            company.Records.Add(ReadRec(el))
        Next
        For Each r In company.Records
            If ListKinds.Contains(r.Kind) AndAlso r("ListID") = "" Then r("ListID") = company.NewID()
            If TxnKinds.Contains(r.Kind) AndAlso r("TxnID") = "" Then r("TxnID") = company.NewID()
            If r.Kind = "Customer" AndAlso r("EditSequence") = "" Then r("EditSequence") = company.NewEditSequence()
        Next
        Return company
    End Function

    Private Shared Function ReadRec(el As XmlElement) As Rec
        Dim r As New Rec(el.Name)
        For Each a As XmlAttribute In el.Attributes
            r(a.Name) = a.Value
        Next
        For Each child In el.ChildNodes.OfType(Of XmlElement)()
            r.Lines.Add(ReadRec(child))
        Next
        Return r
    End Function

    Public Sub Save()
        Dim doc As New XmlDocument
        doc.AppendChild(doc.CreateXmlDeclaration("1.0", "utf-8", Nothing))
        Dim root = doc.CreateElement("QBCompany")
        root.SetAttribute("NextID", CStr(_nextID))
        doc.AppendChild(root)
        For Each r In Records
            root.AppendChild(WriteRec(doc, r))
        Next
        doc.Save(Path)
        Changed = False
    End Sub

    Private Shared Function WriteRec(doc As XmlDocument, r As Rec) As XmlElement
        Dim el = doc.CreateElement(r.Kind)
        For Each f In r.Fields
            el.SetAttribute(f.Key, f.Value)
        Next
        For Each line In r.Lines
            el.AppendChild(WriteRec(doc, line))
        Next
        Return el
    End Function

    ''' <summary>A new ListID or TxnID, e.g. "8000000C-1200000012".</summary>
    Private Function NewID() As String
        _nextID += 1
        Changed = True
        Return String.Format("{0:X}-{1}", &H80000000L + _nextID, 1200000000L + _nextID)
    End Function

    Private Function NewEditSequence() As String
        _nextID += 1
        Changed = True
        Return CStr(1300000000L + _nextID)
    End Function

#End Region

#Region "Lookups and field helpers"

    Private Function Find(kind As String, name As String) As Rec
        Return Records.FirstOrDefault(Function(r) r.Kind = kind AndAlso String.Equals(r("Name"), name, StringComparison.OrdinalIgnoreCase))
    End Function

    Private Function FindListID(kind As String, listID As String) As Rec
        Return Records.FirstOrDefault(Function(r) r.Kind = kind AndAlso r("ListID") = listID)
    End Function

    Private Function FindTxn(kind As String, txnID As String) As Rec
        Return Records.FirstOrDefault(Function(r) r.Kind = kind AndAlso r("TxnID") = txnID)
    End Function

    ''' <summary>Resolves a reference among the given kinds. Returns Nothing when the caller did not
    ''' set it (an empty FullName counts as not set); fails with 3140 when it names nothing.</summary>
    Private Function Resolve(ref As IQBBaseRef, field As String, required As Boolean, ParamArray kinds As String()) As Rec
        Dim r = DirectCast(ref, QBBaseRef)
        If Not r.IsSet Then
            If required Then Throw New QBError(3000, String.Format("The request is missing the required element {0}.", field))
            Return Nothing
        End If
        For Each kind In kinds
            Dim found = If(r.IDValue <> "", FindListID(kind, r.IDValue), Find(kind, r.NameValue))
            If found IsNot Nothing Then Return found
        Next
        Throw New QBError(3140, String.Format("There is an invalid reference to QuickBooks {0} ""{1}"" in the {2}.",
                                              kinds(0), If(r.IDValue <> "", r.IDValue, r.NameValue), field))
    End Function

    ''' <summary>Stores a resolved reference as two fields: the name and the ListID.</summary>
    Private Shared Sub SetRef(target As Rec, field As String, found As Rec)
        If found Is Nothing Then Return
        target(field) = found("Name")
        target(field & "ListID") = found("ListID")
    End Sub

    ''' <summary>A string field's value ("" when not set); 3070 when longer than its limit.</summary>
    Private Shared Function Txt(f As IQBStringType) As String
        Dim s = DirectCast(f, QBStringType)
        If s.MaxLength > 0 AndAlso s.Value.Length > s.MaxLength Then
            Throw New QBError(3070, String.Format("The string ""{0}"" is too long (maximum length {1}).", s.Value, s.MaxLength))
        End If
        Return s.Value
    End Function

    Private Shared Function IsSet(f As IQBStringType) As Boolean
        Return DirectCast(f, QBStringType).IsSet
    End Function

    ''' <summary>An amount, price or quantity; dflt when not set.</summary>
    Private Shared Function Num(f As Object, dflt As Decimal) As Decimal
        Dim n = DirectCast(f, QBNumberType)
        Return If(n.IsSet, CDec(n.Value), dflt)
    End Function

    ''' <summary>A date field as stored in the file; today when not set.</summary>
    Private Shared Function Dt(f As IQBDateType) As String
        Dim d = DirectCast(f, QBDateType)
        Return If(d.IsSet, d.Value, Date.Today).ToString("yyyy-MM-dd", Inv)
    End Function

    Private Shared Function Money(d As Decimal) As String
        Return Math.Round(d, 2, MidpointRounding.AwayFromZero).ToString("0.00", Inv)
    End Function

    Private Shared Function ToDec(s As String) As Decimal
        Return If(s = "", 0D, Decimal.Parse(s, Inv))
    End Function

    Private Sub CheckNameFree(kind As String, name As String)
        If name = "" Then Throw New QBError(3000, "The request is missing the required element Name.")
        If Find(kind, name) IsNot Nothing Then
            Throw New QBError(3100, String.Format("The name ""{0}"" of the list element is already in use.", name))
        End If
    End Sub

    Private Shared Function NotFound() As QBError
        Return New QBError(1, "A query request did not find a matching object in QuickBooks")
    End Function

#End Region

    ''' <summary>Carries out one request and answers it.</summary>
    Public Function Process(detail As IQBBase, requestID As String) As Response
        Try
            Return New Response(0, "Status OK", Run(detail), requestID)
        Catch ex As QBError
            Return New Response(ex.Code, ex.Message, Nothing, requestID)
        End Try
    End Function

    Private Function Run(detail As IQBBase) As IQBBase
        Dim kind As String = detail.Type.GetAsString()
        Select Case kind
            Case "AccountQuery", "ClassQuery", "CustomerQuery", "EmployeeQuery", "ItemQuery", "PaymentMethodQuery", "SalesRepQuery", "VendorQuery"
                Return QueryList(DirectCast(detail, ListQueryRq), kind.Substring(0, kind.Length - "Query".Length))
            Case "InvoiceQuery" : Return QueryInvoices(DirectCast(detail, InvoiceQueryRq))
            Case "PreferencesQuery" : Return QueryPreferences()
            Case "ClassAdd", "PaymentMethodAdd", "VendorAdd" : Return AddByName(DirectCast(detail, NameAddRq), kind.Substring(0, kind.Length - "Add".Length))
            Case "CustomerAdd" : Return AddCustomer(DirectCast(detail, CustomerRq))
            Case "CustomerMod" : Return ModCustomer(DirectCast(detail, CustomerRq))
            Case "EmployeeAdd" : Return AddEmployee(DirectCast(detail, EmployeeAddRq))
            Case "SalesRepAdd" : Return AddSalesRep(DirectCast(detail, SalesRepAddRq))
            Case "BillAdd", "VendorCreditAdd" : Return AddPurchase(DirectCast(detail, PurchaseAddRq), kind.Substring(0, kind.Length - "Add".Length))
            Case "InvoiceAdd", "CreditMemoAdd" : Return AddSale(DirectCast(detail, SalesAddRq), kind.Substring(0, kind.Length - "Add".Length))
            Case "ReceivePaymentAdd" : Return AddPayment(DirectCast(detail, ReceivePaymentAddRq))
            Case "CheckAdd" : Return AddCheck(DirectCast(detail, CheckAddRq))
            Case "JournalEntryAdd" : Return AddJournalEntry(DirectCast(detail, JournalEntryAddRq))
            Case "TxnDel" : Return DeleteTxn(DirectCast(detail, TxnDelRq))
        End Select
        ' Any request type not listed above fails here with status 3000. The QuickBooks SDK itself
        ' handles many more request types.
        Throw New QBError(3000, "Unsupported request " & kind)
    End Function

#Region "Queries"

    ''' <summary>Selects by FullNameList, else ListIDList, else the name filter (starts-with), else all.</summary>
    Private Function QueryList(rq As ListQueryRq, kind As String) As IQBBase
        Dim names = DirectCast(rq.Query.FullNameList, BSTRList).Items
        Dim ids = DirectCast(rq.Query.ListIDList, BSTRList).Items
        Dim filterName = DirectCast(rq.Query.ListFilter.ORNameFilter.NameFilter.Name, QBStringType)
        Dim found As List(Of Rec)
        If names.Count > 0 Then
            found = names.Select(Function(n) Find(kind, n)).Where(Function(r) r IsNot Nothing).Distinct().ToList()
        ElseIf ids.Count > 0 Then
            found = ids.Select(Function(i) FindListID(kind, i)).Where(Function(r) r IsNot Nothing).Distinct().ToList()
        ElseIf filterName.IsSet Then
            ' The name filter always matches on the start of the name and ignores the request's
            ' match criterion, unlike QuickBooks, which also offers contains and ends-with
            ' matching.
            found = Records.Where(Function(r) r.Kind = kind AndAlso r("Name").StartsWith(filterName.Value, StringComparison.OrdinalIgnoreCase)).ToList()
        Else
            found = Records.Where(Function(r) r.Kind = kind).ToList()
        End If
        If found.Count = 0 Then Throw NotFound()

        ' Each returned record carries only a few fields. All have the ListID; customers also have
        ' the EditSequence, sales reps their entity, and items their name and tax codes.
        ' QuickBooks returns the full record in each Ret.
        Select Case kind
            Case "Account"
                Dim list As New AccountRetList
                list.Items.AddRange(found.Select(Function(r) New ListRet("AccountRet", r("ListID"))))
                Return list
            Case "Customer"
                Dim list As New CustomerRetList
                list.Items.AddRange(found.Select(Function(r) New ListRet("CustomerRet", r("ListID"), r("EditSequence"))))
                Return list
            Case "Employee"
                Dim list As New EmployeeRetList
                list.Items.AddRange(found.Select(Function(r) New ListRet("EmployeeRet", r("ListID"))))
                Return list
            Case "SalesRep"
                Dim list As New SalesRepRetList
                list.Items.AddRange(found.Select(Function(r) New ListRet("SalesRepRet", r("ListID"), entity:=SalesRepEntity(r))))
                Return list
            Case "Item"
                Dim list As New ORItemRetList
                list.Items.AddRange(found.Select(Function(r) ItemToRet(r)))
                Return list
        End Select
        ' Class, PaymentMethod and Vendor: the program reads only the status.
        Return New QBBase(kind & "RetList")
    End Function

    ''' <summary>The entity a rep stands for, by its current name; Nothing if it is gone.</summary>
    Private Function SalesRepEntity(rep As Rec) As IQBBaseRef
        For Each kind In EntityKinds
            Dim entity = FindListID(kind, rep("EntityListID"))
            If entity IsNot Nothing Then Return New QBBaseRef(entity("Name"), entity("ListID"))
        Next
        Return Nothing
    End Function

    Private Function TaxCodeRef(name As String) As IQBBaseRef
        Dim code = Find("SalesTaxCode", name)
        Return New QBBaseRef(name, If(code Is Nothing, "", code("ListID")))
    End Function

    Private Function ItemToRet(item As Rec) As ORItemRet
        Dim name As New QBStringType
        name.SetValue(item("Name"))
        Dim salesTax = If(item("SalesTaxCode") = "", Nothing, TaxCodeRef(item("SalesTaxCode")))
        Select Case item("ItemType")
            Case "Inventory"
                Dim purchaseTax = If(item("PurchaseTaxCode") = "", Nothing, TaxCodeRef(item("PurchaseTaxCode")))
                Return New ORItemRet(ENORItemRet.orirItemInventoryRet, New ItemRet("ItemInventoryRet", name, salesTax, purchaseTax))
            Case "NonInventory"
                Return New ORItemRet(ENORItemRet.orirItemNonInventoryRet, New ItemRet("ItemNonInventoryRet", name, salesTax, Nothing))
            Case "Service"
                Return New ORItemRet(ENORItemRet.orirItemServiceRet, New ItemRet("ItemServiceRet", name, salesTax, Nothing))
            Case "OtherCharge"
                Return New ORItemRet(ENORItemRet.orirItemOtherChargeRet, New ItemRet("ItemOtherChargeRet", name, salesTax, Nothing))
            Case "SalesTax"
                Return New ORItemRet(ENORItemRet.orirItemSalesTaxRet, New ItemRet("ItemSalesTaxRet", name, Nothing, Nothing))
        End Select
        Throw New QBError(3000, String.Format("Item ""{0}"" has an unknown ItemType ""{1}"" in the company file.", item("Name"), item("ItemType")))
    End Function

    Private Function QueryInvoices(rq As InvoiceQueryRq) As IQBBase
        ' Only the RefNumber list filters the invoices here; every other filter of the invoice
        ' query is ignored, unlike QuickBooks, which applies them.
        Dim refs = DirectCast(rq.RefNumberList, BSTRList).Items
        Dim list As New InvoiceRetList
        For Each r In Records
            If r.Kind <> "Invoice" Then Continue For
            If refs.Count > 0 AndAlso Not refs.Any(Function(n) String.Equals(n, r("RefNumber"), StringComparison.OrdinalIgnoreCase)) Then Continue For
            Dim ret As New TxnRet("InvoiceRet", r("TxnID"))
            Dim balance = ToDec(r("BalanceRemaining"))
            ret.BalanceRemaining.SetValue(CDbl(balance))
            ret.IsPaid.SetValue(balance <= 0)
            list.Items.Add(ret)
        Next
        If list.Items.Count = 0 Then Throw NotFound()
        Return list
    End Function

    Private Function QueryPreferences() As IQBBase
        Dim prefs = Records.FirstOrDefault(Function(r) r.Kind = "Preferences")
        Dim closingDate As QBDateType = Nothing
        If prefs IsNot Nothing AndAlso prefs("ClosingDate") <> "" Then
            closingDate = New QBDateType
            closingDate.SetValue(Date.ParseExact(prefs("ClosingDate"), "yyyy-MM-dd", Inv))
        End If
        ' Only the closing date is filled in, unlike QuickBooks, which returns the company's full
        ' preference set.
        Return New PreferencesRet(closingDate)
    End Function

#End Region

#Region "List adds and mods"

    Private Function AddByName(rq As NameAddRq, kind As String) As IQBBase
        Dim name = Txt(rq.Name)
        CheckNameFree(kind, name)
        Dim r As New Rec(kind)
        r("ListID") = NewID()
        r("Name") = name
        If kind = "Vendor" Then r("AccountNumber") = Txt(rq.AccountNumber)
        Records.Add(r)
        Return New QBBase(kind & "Ret")
    End Function

    ''' <summary>Copies every customer field the request set (an Add sets them all).</summary>
    Private Sub CopyCustomerFields(rq As CustomerRq, r As Rec)
        Dim texts As New Dictionary(Of String, IQBStringType) From {
            {"Name", rq.Name}, {"AccountNumber", rq.AccountNumber}, {"CompanyName", rq.CompanyName}, {"Salutation", rq.Salutation},
            {"FirstName", rq.FirstName}, {"LastName", rq.LastName}, {"Phone", rq.Phone}, {"AltPhone", rq.AltPhone}, {"Fax", rq.Fax},
            {"Email", rq.Email}, {"Contact", rq.Contact}}
        For Each prefix In {"Bill", "Ship"}
            Dim a As IAddress = If(prefix = "Bill", rq.BillAddress, rq.ShipAddress)
            texts.Add(prefix & "Addr1", a.Addr1)
            texts.Add(prefix & "Addr2", a.Addr2)
            texts.Add(prefix & "Addr3", a.Addr3)
            texts.Add(prefix & "Addr4", a.Addr4)
            texts.Add(prefix & "City", a.City)
            texts.Add(prefix & "PostalCode", a.PostalCode)
        Next
        For Each t In texts
            If IsSet(t.Value) Then r(t.Key) = Txt(t.Value)
        Next
        Dim active = DirectCast(rq.IsActive, QBBoolType)
        If active.IsSet Then r("IsActive") = CStr(active.Value)
        SetRef(r, "Terms", Resolve(rq.TermsRef, "TermsRef", False, "Terms"))
    End Sub

    Private Function AddCustomer(rq As CustomerRq) As IQBBase
        Dim name = Txt(rq.Name)
        CheckNameFree("Customer", name)
        Dim r As New Rec("Customer")
        r("IsActive") = "True"
        CopyCustomerFields(rq, r)
        r("ListID") = NewID()
        r("EditSequence") = NewEditSequence()
        Records.Add(r)
        Return New ListRet("CustomerRet", r("ListID"), r("EditSequence"))
    End Function

    Private Function ModCustomer(rq As CustomerRq) As IQBBase
        Dim listID = rq.ListID.GetValue()
        Dim r = FindListID("Customer", listID)
        If r Is Nothing Then Throw New QBError(3120, String.Format("Object ""{0}"" specified in the request cannot be found.", listID))
        If Txt(rq.EditSequence) <> r("EditSequence") Then
            Throw New QBError(3200, String.Format("The provided edit sequence ""{0}"" is out-of-date.", Txt(rq.EditSequence)))
        End If
        If IsSet(rq.Name) Then
            Dim other = Find("Customer", Txt(rq.Name))
            If Txt(rq.Name) = "" OrElse (other IsNot Nothing AndAlso other IsNot r) Then CheckNameFree("Customer", Txt(rq.Name))
        End If
        ' Copy into a scratch record first, so a failing reference leaves the customer unchanged.
        Dim changes As New Rec("Customer")
        CopyCustomerFields(rq, changes)
        For Each f In changes.Fields
            r(f.Key) = f.Value
        Next
        r("EditSequence") = NewEditSequence()
        Return New ListRet("CustomerRet", r("ListID"), r("EditSequence"))
    End Function

    Private Function AddEmployee(rq As EmployeeAddRq) As IQBBase
        Dim first = Txt(rq.FirstName)
        Dim last = Txt(rq.LastName)
        Dim name = (first & " " & last).Trim()
        CheckNameFree("Employee", name)
        Dim r As New Rec("Employee")
        r("ListID") = NewID()
        r("Name") = name
        r("FirstName") = first
        r("LastName") = last
        r("Addr1") = Txt(rq.EmployeeAddress.Addr1)
        r("Addr2") = Txt(rq.EmployeeAddress.Addr2)
        r("IsActive") = CStr(Not DirectCast(rq.IsActive, QBBoolType).IsSet OrElse rq.IsActive.GetValue())
        Records.Add(r)
        Return New ListRet("EmployeeRet", r("ListID"))
    End Function

    Private Function AddSalesRep(rq As SalesRepAddRq) As IQBBase
        Dim initial = Txt(rq.Initial)
        CheckNameFree("SalesRep", initial)
        Dim entity = Resolve(rq.SalesRepEntityRef, "SalesRepEntityRef", True, EntityKinds)
        Dim r As New Rec("SalesRep")
        r("ListID") = NewID()
        r("Name") = initial
        r("EntityListID") = entity("ListID")
        r("Entity") = entity("Name")
        r("IsActive") = CStr(Not DirectCast(rq.IsActive, QBBoolType).IsSet OrElse rq.IsActive.GetValue())
        Records.Add(r)
        Return New ListRet("SalesRepRet", r("ListID"), entity:=New QBBaseRef(entity("Name"), entity("ListID")))
    End Function

#End Region

#Region "Transactions"

    ''' <summary>Adds a finished transaction record with a new TxnID and answers with its Ret.</summary>
    Private Function Commit(t As Rec) As TxnRet
        t("TxnID") = NewID()
        Records.Add(t)
        Return New TxnRet(t.Kind & "Ret", t("TxnID"))
    End Function

    ''' <summary>Adds an item line (of a bill, vendor credit, invoice or credit memo) to t; its amount,
    ''' returned, is the quantity (1 when unset) times the price, which the line names Cost or Rate.</summary>
    Private Function AddItemLine(t As Rec, itemRef As IQBBaseRef, desc As IQBStringType, quantity As IQBQuanType,
                                 priceName As String, price As IQBPriceType, classRef As IQBBaseRef, taxRef As IQBBaseRef) As Decimal
        Dim l As New Rec("Line")
        SetRef(l, "Item", Resolve(itemRef, "ItemRef", True, "Item"))
        l("Desc") = Txt(desc)
        Dim qty = Num(quantity, 1D)
        Dim unitPrice = Num(price, 0D)
        l("Quantity") = qty.ToString(Inv)
        l(priceName) = unitPrice.ToString(Inv)
        Dim amount = Math.Round(qty * unitPrice, 2, MidpointRounding.AwayFromZero)
        l("Amount") = Money(amount)
        SetRef(l, "Class", Resolve(classRef, "ClassRef", False, "Class"))
        SetRef(l, "SalesTaxCode", Resolve(taxRef, "SalesTaxCodeRef", False, "SalesTaxCode"))
        t.Lines.Add(l)
        Return amount
    End Function

    Private Function AddPurchase(rq As PurchaseAddRq, kind As String) As IQBBase
        Dim t As New Rec(kind)
        SetRef(t, "Vendor", Resolve(rq.VendorRef, "VendorRef", True, "Vendor"))
        SetRef(t, "APAccount", Resolve(rq.APAccountRef, "APAccountRef", False, "Account"))
        t("TxnDate") = Dt(rq.TxnDate)
        If DirectCast(rq.DueDate, QBDateType).IsSet Then t("DueDate") = Dt(rq.DueDate)
        t("RefNumber") = Txt(rq.RefNumber)
        Dim total As Decimal = 0
        For Each line In rq.Lines.Items
            total += AddItemLine(t, line.ItemRef, line.Desc, line.Quantity, "Cost", line.Cost, line.ClassRef, line.SalesTaxCodeRef)
        Next
        t("Total") = Money(total)
        Return Commit(t)
    End Function

    Private Function AddSale(rq As SalesAddRq, kind As String) As IQBBase
        Dim t As New Rec(kind)
        SetRef(t, "Customer", Resolve(rq.CustomerRef, "CustomerRef", True, "Customer"))
        SetRef(t, "Class", Resolve(rq.ClassRef, "ClassRef", False, "Class"))
        SetRef(t, "ARAccount", Resolve(rq.ARAccountRef, "ARAccountRef", False, "Account"))
        SetRef(t, "Terms", Resolve(rq.TermsRef, "TermsRef", False, "Terms"))
        SetRef(t, "SalesRep", Resolve(rq.SalesRepRef, "SalesRepRef", False, "SalesRep"))
        t("TxnDate") = Dt(rq.TxnDate)
        If DirectCast(rq.DueDate, QBDateType).IsSet Then t("DueDate") = Dt(rq.DueDate)
        If DirectCast(rq.ShipDate, QBDateType).IsSet Then t("ShipDate") = Dt(rq.ShipDate)
        t("RefNumber") = Txt(rq.RefNumber)
        t("PONumber") = Txt(rq.PONumber)
        t("IsPending") = CStr(rq.IsPending.GetValue())
        t("IsToBePrinted") = CStr(rq.IsToBePrinted.GetValue())
        Dim total As Decimal = 0
        For Each line In rq.Lines.Items
            total += AddItemLine(t, line.ItemRef, line.Desc, line.Quantity, "Rate", line.Rate, line.ClassRef, line.SalesTaxCodeRef)
        Next
        ' The total is just the sum of the line amounts; no sales tax is computed or added for
        ' taxable lines, unlike QuickBooks.
        t("Total") = Money(total)
        If kind = "Invoice" Then t("BalanceRemaining") = Money(total)
        Return Commit(t)
    End Function

    ''' <summary>A payment; each AppliedToTxn reduces that invoice's balance.</summary>
    Private Function AddPayment(rq As ReceivePaymentAddRq) As IQBBase
        Dim t As New Rec("ReceivePayment")
        SetRef(t, "Customer", Resolve(rq.CustomerRef, "CustomerRef", True, "Customer"))
        SetRef(t, "ARAccount", Resolve(rq.ARAccountRef, "ARAccountRef", False, "Account"))
        SetRef(t, "PaymentMethod", Resolve(rq.PaymentMethodRef, "PaymentMethodRef", False, "PaymentMethod"))
        SetRef(t, "DepositToAccount", Resolve(rq.DepositToAccountRef, "DepositToAccountRef", False, "Account"))
        t("TxnDate") = Dt(rq.TxnDate)
        t("RefNumber") = Txt(rq.RefNumber)
        t("Memo") = Txt(rq.Memo)
        Dim total = Num(rq.TotalAmount, 0D)
        t("TotalAmount") = Money(total)
        ' Check every application before changing any invoice.
        Dim invoices As New List(Of Rec)
        For Each a In rq.Applied.Items
            Dim invoice = FindTxn("Invoice", a.TxnID.GetValue())
            If invoice Is Nothing Then
                Throw New QBError(3140, String.Format("There is an invalid reference to QuickBooks Invoice ""{0}"" in the AppliedToTxn.", a.TxnID.GetValue()))
            End If
            invoices.Add(invoice)
        Next
        Dim applied As Decimal = 0
        For i As Integer = 0 To invoices.Count - 1
            Dim amount = Num(rq.Applied.Items(i).PaymentAmount, 0D)
            invoices(i)("BalanceRemaining") = Money(ToDec(invoices(i)("BalanceRemaining")) - amount)
            Dim l As New Rec("Applied")
            l("TxnID") = invoices(i)("TxnID")
            l("Amount") = Money(amount)
            t.Lines.Add(l)
            applied += amount
        Next
        t("UnusedPayment") = Money(total - applied)
        Return Commit(t)
    End Function

    Private Function AddCheck(rq As CheckAddRq) As IQBBase
        Dim t As New Rec("Check")
        SetRef(t, "Account", Resolve(rq.AccountRef, "AccountRef", True, "Account"))
        SetRef(t, "PayeeEntity", Resolve(rq.PayeeEntityRef, "PayeeEntityRef", False, EntityKinds))
        t("TxnDate") = Dt(rq.TxnDate)
        t("RefNumber") = Txt(rq.RefNumber)
        t("Memo") = Txt(rq.Memo)
        Dim total As Decimal = 0
        For Each line In rq.Lines.Items
            Dim l As New Rec("Expense")
            SetRef(l, "Account", Resolve(line.AccountRef, "ExpenseLine AccountRef", True, "Account"))
            Dim amount = Num(line.Amount, 0D)
            l("Amount") = Money(amount)
            l("Memo") = Txt(line.Memo)
            SetRef(l, "Customer", Resolve(line.CustomerRef, "CustomerRef", False, "Customer"))
            SetRef(l, "Class", Resolve(line.ClassRef, "ClassRef", False, "Class"))
            t.Lines.Add(l)
            total += amount
        Next
        t("Total") = Money(total)
        Return Commit(t)
    End Function

    ''' <summary>Each line is a debit or a credit, whichever branch was filled in; the two sides
    ''' must balance.</summary>
    Private Function AddJournalEntry(rq As JournalEntryAddRq) As IQBBase
        Dim t As New Rec("JournalEntry")
        t("TxnDate") = Dt(rq.TxnDate)
        t("RefNumber") = Txt(rq.RefNumber)
        Dim debits As Decimal = 0, credits As Decimal = 0
        For Each orLine In rq.Lines.Items
            Dim side As JournalLine
            If orLine.Debit.IsUsed Then
                side = orLine.Debit
            ElseIf orLine.Credit.IsUsed Then
                side = orLine.Credit
            Else
                Continue For
            End If
            Dim l As New Rec(If(side Is orLine.Debit, "Debit", "Credit"))
            SetRef(l, "Account", Resolve(side.AccountRef, "AccountRef", True, "Account"))
            Dim amount = Num(side.Amount, 0D)
            l("Amount") = Money(amount)
            l("Memo") = Txt(side.Memo)
            SetRef(l, "Class", Resolve(side.ClassRef, "ClassRef", False, "Class"))
            t.Lines.Add(l)
            If side Is orLine.Debit Then debits += amount Else credits += amount
        Next
        If Money(debits) <> Money(credits) Then
            Throw New QBError(3000, String.Format("The journal entry is not in balance: debits {0}, credits {1}.", Money(debits), Money(credits)))
        End If
        t("Total") = Money(debits)
        Return Commit(t)
    End Function

    Private Function DeleteTxn(rq As TxnDelRq) As IQBBase
        Dim kind As String
        Select Case DirectCast(rq.TxnDelType, QBTxnDelTypeType).Value
            Case ENTxnDelType.tdtBill : kind = "Bill"
            Case ENTxnDelType.tdtVendorCredit : kind = "VendorCredit"
            Case ENTxnDelType.tdtInvoice : kind = "Invoice"
            Case ENTxnDelType.tdtCreditMemo : kind = "CreditMemo"
            Case ENTxnDelType.tdtReceivePayment : kind = "ReceivePayment"
            Case ENTxnDelType.tdtCheck : kind = "Check"
            ' Any other delete type is treated as a journal entry, unlike the SDK, where the
            ' delete type names many further transaction kinds, each deleted as itself.
            Case Else : kind = "JournalEntry"
        End Select
        Dim txnID = rq.TxnID.GetValue()
        Dim t = FindTxn(kind, txnID)
        If t Is Nothing Then Throw New QBError(3120, String.Format("Object ""{0}"" specified in the request cannot be found.", txnID))
        If kind = "ReceivePayment" Then
            ' Undo the payment's applications.
            For Each a In t.Lines
                Dim invoice = FindTxn("Invoice", a("TxnID"))
                If invoice IsNot Nothing Then invoice("BalanceRemaining") = Money(ToDec(invoice("BalanceRemaining")) + ToDec(a("Amount")))
            Next
        ElseIf kind = "Invoice" Then
            ' Payments applied to it become unapplied.
            For Each p In Records.Where(Function(r) r.Kind = "ReceivePayment")
                Dim gone = p.Lines.Where(Function(a) a("TxnID") = txnID).ToList()
                For Each a In gone
                    p("UnusedPayment") = Money(ToDec(p("UnusedPayment")) + ToDec(a("Amount")))
                    p.Lines.Remove(a)
                Next
            Next
        End If
        Records.Remove(t)
        Changed = True
        Return New QBBase("TxnDelRet")
    End Function

#End Region

End Class
