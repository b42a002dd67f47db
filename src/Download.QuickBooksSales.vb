' Imports one downloaded sales file into QuickBooks as invoices and credit memos. The file is read
' into a Sales object, and then every stage walks its InvoiceCollection in turn, filling in item
' codes, tax codes and totals on the same Invoice objects that the final stage turns into add
' requests. Stages that must run in order are the closing-date check, the item check, the creation
' of missing customers, classes and sales reps, and then one batched request for all transactions.
' If any transaction in the batch fails, the ones that succeeded are deleted and an error is
' thrown. The file is moved only when no exception occurs, and any exception is rethrown wrapped
' with the file name.
#Region "Imports"

Imports System.IO
Imports System.Xml.Serialization
Imports System.Collections.Generic
Imports System.Configuration
Imports LumenWorks.Framework.IO.Csv
Imports System.IO.File
Imports Interop.QBFC8
Imports WindowsApplication1.ValsaVex.Data
Imports WindowsApplication1.QuickBooksAPI

#End Region

Partial Public Class Download
    Inherits System.Windows.Forms.Form

#Region "Declare variable"
#End Region

    ''' <summary>
    ''' FileName must be a path that GetValsaVexDataObject can read as a Sales object. Customers,
    ''' classes and reps are created in QuickBooks before the transactions are sent, and they stay
    ''' even if a later step throws.
    ''' </summary>
    Public Sub QuickBooksImport_Step2_CustomerInvoice(ByVal FileName As String)

#Region "Declare and assign varibale"
        ' Set only when a response in the final batch fails. That path always throws, so in
        ' practice it blocks the file move together with the Catch block.
        Dim IsError As Boolean = False
        Dim oSales As Sales = Nothing
        ' Holds distinct item codes that are neither already collected nor found by Items.Existed,
        ' so each missing code appears once.
        Dim ItemList As New ArrayList
        Dim MissingClass As New List(Of String)
        Dim MissingSalesRep As New List(Of String)
        ' Keyed by CustomerCode, so a customer appearing on several invoices is inserted once,
        ' using the Customer object from its first invoice.
        Dim Customers As New Dictionary(Of String, ValsaVex.Data.Customer)
#End Region

#Region "Body"
        Try

#Region "Remove commission, bonus and addDed items from downloaded tran"
            ' When this returns Nothing, every later block is skipped, IsError stays False, and
            ' the file is still moved.
            oSales = ValsaVex.Data.Controllers.GetValsaVexDataObject(FileName, GetType(Sales))
            If oSales IsNot Nothing AndAlso oSales.InvoiceCollection IsNot Nothing Then
                ' The check ignores case, so a path such as "in\Sales_Carrier_7.xml" keeps its
                ' commission, bonus, add/ded and rebate amounts. Any other file keeps only the
                ' InvoiceAmtsCollection lines.
                If Not FileName.ToUpper.Contains("SALES_CARRIER") Then
                    For Each i As ValsaVex.Data.Invoice In oSales.InvoiceCollection
                        i.CommissionAmts = Nothing
                        i.BonusAmts = Nothing
                        i.AddDedAmts = Nothing
                        i.RebateAmts = Nothing
                    Next
                End If
            End If
#End Region

#Region "Remove tran that have no invoiceAmts or commission, rebate, bonus or addDed item and commission, rebate, bonus or addDed amt"
            If oSales IsNot Nothing AndAlso oSales.InvoiceCollection IsNot Nothing Then
                Dim invoices As List(Of ValsaVex.Data.Invoice)
                invoices = New List(Of ValsaVex.Data.Invoice)
                ' An invoice survives if any of its five amount groups is present. For non-carrier
                ' files only InvoiceAmtsCollection can still be set, so an invoice without item
                ' lines is dropped.
                For Each oInvoice As ValsaVex.Data.Invoice In oSales.InvoiceCollection
                    If oInvoice.InvoiceAmtsCollection IsNot Nothing OrElse oInvoice.RebateAmts IsNot Nothing _
                        OrElse oInvoice.AddDedAmts IsNot Nothing OrElse oInvoice.BonusAmts IsNot Nothing _
                        OrElse oInvoice.CommissionAmts IsNot Nothing Then
                        invoices.Add(oInvoice)
                    End If
                Next
                ' Setting the collection to Nothing instead of an empty array lets the IsNot
                ' Nothing guards below skip straight to moving the file when no invoice is left.
                oSales.InvoiceCollection = Nothing
                If invoices.Count > 0 Then
                    oSales.InvoiceCollection = invoices.ToArray
                End If
            End If
#End Region

            If oSales IsNot Nothing AndAlso oSales.InvoiceCollection IsNot Nothing Then

#Region "If Txn date on or before the closing date of the company data file will not be import, should manually process"

                ' Date.MinValue is treated as no closing date, so in that case the check below
                ' never rejects anything.
                Dim closingDate As Date = Preferences.GetAccountingPrefsClosingDate()
                ' Comparing against SaleDate.Date drops the time of day. A sale at 14:00 on the
                ' closing day therefore compares equal and is rejected.
                For Each oInvoice As ValsaVex.Data.Invoice In oSales.InvoiceCollection
                    ' A sale dated on or before the closing date (when one is set) throws before
                    ' any item, customer, class, rep or transaction is created, so nothing from
                    ' this file is imported and the file is not moved.
                    If closingDate > Date.MinValue AndAlso closingDate.CompareTo(oInvoice.SaleDate.Date) >= 0 Then
                        Throw New InformationException(String.Format("Invoice #{0} has a date that is on or before the closing date of the company data file. " & _
                                                                     "This invoice will NOT be imported and should be processed manually", oInvoice.Invoiceno))
                    End If
                Next

#End Region

#Region "Compose item list and insert item"
                For Each oInvoice As ValsaVex.Data.Invoice In oSales.InvoiceCollection
                    If oInvoice.InvoiceAmtsCollection IsNot Nothing Then
                        For Each item As InvoiceAmts In oInvoice.InvoiceAmtsCollection
                            ' A line without a code takes paramMiscStock, and that default is
                            ' written back into the line. Later tax lookup and request building
                            ' then see the same code.
                            Dim ItemCode As String = paramMiscStock
                            If item.ItemCode <> String.Empty Then
                                ItemCode = item.ItemCode
                            Else
                                item.ItemCode = ItemCode
                            End If
                            ' Checking ItemList first avoids another Items.Existed lookup for a
                            ' code that is already collected. An empty code is never collected,
                            ' which happens when both the line code and the setting are empty.
                            If ItemCode <> String.Empty AndAlso Not ItemList.Contains(ItemCode) AndAlso Not Items.Existed(ItemCode) Then
                                ItemList.Add(ItemCode)
                            End If
                        Next
                    End If
                    If oInvoice.RebateAmts IsNot Nothing Then
                        ' Rebate, commission, add/ded and bonus amounts follow the same pattern as
                        ' item lines, each with its own default item setting written back when its
                        ' ItemCode is empty.
                        Dim ItemCode As String = paramRebateItem
                        If oInvoice.RebateAmts.ItemCode <> String.Empty Then
                            ItemCode = oInvoice.RebateAmts.ItemCode
                        Else
                            oInvoice.RebateAmts.ItemCode = ItemCode
                        End If

                        If ItemCode <> String.Empty AndAlso Not ItemList.Contains(ItemCode) AndAlso Not Items.Existed(ItemCode) Then
                            ItemList.Add(ItemCode)
                        End If
                    End If
                    If oInvoice.CommissionAmts IsNot Nothing Then
                        Dim ItemCode As String = paramCommissionItem
                        If oInvoice.CommissionAmts.ItemCode <> String.Empty Then
                            ItemCode = oInvoice.CommissionAmts.ItemCode
                        Else
                            oInvoice.CommissionAmts.ItemCode = ItemCode
                        End If
                        If ItemCode <> String.Empty AndAlso Not ItemList.Contains(ItemCode) AndAlso Not Items.Existed(ItemCode) Then
                            ItemList.Add(ItemCode)
                        End If
                    End If
                    If oInvoice.AddDedAmts IsNot Nothing Then
                        Dim ItemCode As String = paramAddDeDItem
                        If oInvoice.AddDedAmts.ItemCode <> String.Empty Then
                            ItemCode = oInvoice.AddDedAmts.ItemCode
                        Else
                            oInvoice.AddDedAmts.ItemCode = ItemCode
                        End If
                        If ItemCode <> String.Empty AndAlso Not ItemList.Contains(ItemCode) AndAlso Not Items.Existed(ItemCode) Then
                            ItemList.Add(ItemCode)
                        End If
                    End If
                    If oInvoice.BonusAmts IsNot Nothing Then
                        Dim ItemCode As String = paramBonusItem
                        If oInvoice.BonusAmts.ItemCode <> String.Empty Then
                            ItemCode = oInvoice.BonusAmts.ItemCode
                        Else
                            oInvoice.BonusAmts.ItemCode = ItemCode
                        End If
                        If ItemCode <> String.Empty AndAlso Not ItemList.Contains(ItemCode) AndAlso Not Items.Existed(ItemCode) Then
                            ItemList.Add(ItemCode)
                        End If
                    End If
                Next
                ' Receives only the codes missing from QuickBooks, each once. It runs before any
                ' customer, class, rep or transaction is created.
                CheckException(ItemList)
#End Region

#Region "CompositeSale Tax Code"
                For Each oInvoice As ValsaVex.Data.Invoice In oSales.InvoiceCollection
                    Dim total As Decimal = 0
                    If oInvoice.InvoiceAmtsCollection IsNot Nothing Then
                        For Each Item As InvoiceAmts In oInvoice.InvoiceAmtsCollection
                            If Item.SalesGST <> 0 Then
                                Item.TaxCode = paramDefaultTax
                            Else
                                Item.TaxCode = paramDefaultTaxFree
                            End If
                            Dim fullitemname As String = paramMiscStock
                            If Item.ItemCode <> String.Empty Then fullitemname = Item.ItemCode
                            If fullitemname <> String.Empty Then Item.TaxCode = Items.GetItemsTaxCode(fullitemname)
                            ' Each invoice's total is the sum of SalesSubtotal over item lines and
                            ' the four extra amounts. For example, item lines of 100 and 20 with a
                            ' rebate of -130 give -10.
                            total += Item.SalesSubtotal
                        Next
                    End If
                    If oInvoice.RebateAmts IsNot Nothing Then
                        If oInvoice.RebateAmts.SalesGST <> 0 Then
                            oInvoice.RebateAmts.TaxCode = paramDefaultTax
                        Else
                            oInvoice.RebateAmts.TaxCode = paramDefaultTaxFree
                        End If
                        Dim fullitemname As String = paramRebateItem
                        If oInvoice.RebateAmts.ItemCode <> String.Empty Then fullitemname = oInvoice.RebateAmts.ItemCode
                        If fullitemname <> String.Empty Then oInvoice.RebateAmts.TaxCode = Items.GetItemsTaxCode(fullitemname)
                        total += oInvoice.RebateAmts.SalesSubtotal
                    End If
                    If oInvoice.CommissionAmts IsNot Nothing Then
                        If oInvoice.CommissionAmts.SalesGST <> 0 Then
                            oInvoice.CommissionAmts.TaxCode = paramDefaultTax
                        Else
                            oInvoice.CommissionAmts.TaxCode = paramDefaultTaxFree
                        End If
                        Dim fullitemname As String = paramCommissionItem
                        If oInvoice.CommissionAmts.ItemCode <> String.Empty Then fullitemname = oInvoice.CommissionAmts.ItemCode
                        If fullitemname <> String.Empty Then oInvoice.CommissionAmts.TaxCode = Items.GetItemsTaxCode(fullitemname)
                        total += oInvoice.CommissionAmts.SalesSubtotal
                    End If
                    If oInvoice.AddDedAmts IsNot Nothing Then
                        If oInvoice.AddDedAmts.SalesGST <> 0 Then
                            oInvoice.AddDedAmts.TaxCode = paramDefaultTax
                        Else
                            oInvoice.AddDedAmts.TaxCode = paramDefaultTaxFree
                        End If
                        Dim fullitemname As String = paramAddDeDItem
                        If oInvoice.AddDedAmts.ItemCode <> String.Empty Then fullitemname = oInvoice.AddDedAmts.ItemCode
                        If fullitemname <> String.Empty Then oInvoice.AddDedAmts.TaxCode = Items.GetItemsTaxCode(fullitemname)
                        total += oInvoice.AddDedAmts.SalesSubtotal
                    End If
                    If oInvoice.BonusAmts IsNot Nothing Then
                        If oInvoice.BonusAmts.SalesGST <> 0 Then
                            oInvoice.BonusAmts.TaxCode = paramDefaultTax
                        Else
                            oInvoice.BonusAmts.TaxCode = paramDefaultTaxFree
                        End If
                        Dim fullitemname As String = paramBonusItem
                        If oInvoice.BonusAmts.ItemCode <> String.Empty Then fullitemname = oInvoice.BonusAmts.ItemCode
                        If fullitemname <> String.Empty Then oInvoice.BonusAmts.TaxCode = Items.GetItemsTaxCode(fullitemname)
                        total += oInvoice.BonusAmts.SalesSubtotal
                    End If
                    ' TotalSale's sign later decides the transaction type. Positive builds an
                    ' invoice, negative builds a credit memo, and zero builds nothing.
                    oInvoice.TotalSale = total
                Next
#End Region

#Region "Prepare customer and class for sale"
                For Each oInvoice As ValsaVex.Data.Invoice In oSales.InvoiceCollection
                    If oInvoice.Customer IsNot Nothing Then
                        ' Customer code "0" marks a cash sale. The name is taken from the
                        ' paramCashSale setting, or "Cash Sales" when that setting is empty.
                        ' Because Customers is keyed by code, at most one cash customer is queued,
                        ' using the first cash invoice's Customer.
                        If oInvoice.Customer.CustomerCode = "0" Then
                            If ConfigurationManager.AppSettings("paramCashSale") <> String.Empty Then
                                oInvoice.Customer.CoName = ConfigurationManager.AppSettings("paramCashSale")
                                If Not QuickBooksAPI.Customer.Existed(ConfigurationManager.AppSettings("paramCashSale")) Then
                                    If Not Customers.ContainsKey(oInvoice.Customer.CustomerCode) Then Customers.Add(oInvoice.Customer.CustomerCode, oInvoice.Customer)
                                End If
                            Else
                                oInvoice.Customer.CoName = "Cash Sales"
                                If Not QuickBooksAPI.Customer.Existed("Cash Sales") Then
                                    If Not Customers.ContainsKey(oInvoice.Customer.CustomerCode) Then Customers.Add(oInvoice.Customer.CustomerCode, oInvoice.Customer)
                                End If
                            End If
                        Else
                            ' The composed name is used only for the existence check, while Insert
                            ' receives the Customer object itself. It is at most 25 characters of
                            ' the name plus " (code)". For example, "Northern Timber Supplies Pty
                            ' Ltd" with code C12 becomes "Northern Timber Supplies  (C12)", with
                            ' two spaces because character 25 is a space.
                            Dim name As String = String.Empty
                            If oInvoice.Customer.CoName.Length > 0 Then
                                If oInvoice.Customer.CoName.Length < 25 Then
                                    name = oInvoice.Customer.CoName & String.Format(" ({0})", oInvoice.Customer.CustomerCode)
                                Else
                                    name = oInvoice.Customer.CoName.Substring(0, 25) & String.Format(" ({0})", oInvoice.Customer.CustomerCode)
                                End If
                            Else
                                ' When CoName is empty, first name and surname are joined and
                                ' trimmed. With a blank first name, this leaves just the surname
                                ' before the code suffix.
                                name = String.Format("{0} {1}", oInvoice.Customer.Name, oInvoice.Customer.Surname).Trim
                                If name.Length < 25 Then
                                    name &= String.Format(" ({0})", oInvoice.Customer.CustomerCode)
                                Else
                                    name = name.Substring(0, 25) & String.Format(" ({0})", oInvoice.Customer.CustomerCode)
                                End If
                            End If
                            If Not QuickBooksAPI.Customer.Existed(name) Then
                                If Not Customers.ContainsKey(oInvoice.Customer.CustomerCode) Then Customers.Add(oInvoice.Customer.CustomerCode, oInvoice.Customer)
                            End If
                        End If
                    End If
                    ' Distinct unknown sale locations are collected here and created as classes
                    ' after the loop.
                    If oInvoice.SaleLocation <> String.Empty AndAlso Not ClassList.Existed(oInvoice.SaleLocation) Then
                        If Not MissingClass.Contains(oInvoice.SaleLocation) Then MissingClass.Add(oInvoice.SaleLocation)
                    End If

                    ' A rep already known to SalesRep gets its ListID now. Unknown reps are
                    ' collected once each and resolved after the customers and classes are
                    ' created.
                    If oInvoice.SalesRep <> String.Empty Then
                        If Not SalesRep.Existed(oInvoice.SalesRep) Then
                            If Not MissingSalesRep.Contains(oInvoice.SalesRep) Then MissingSalesRep.Add(oInvoice.SalesRep)
                        Else
                            oInvoice.SalesRepID = SalesRep.GetListID(oInvoice.SalesRep)
                        End If
                    End If
                Next

                If Customers.Count > 0 Then
                    For Each Customer As String In Customers.Keys
                        ' One request per queued customer. The first non-zero status throws, and
                        ' customers inserted before it are left in QuickBooks.
                        Dim result As IResponse = QuickBooksAPI.Customer.Insert(Customers(Customer))
                        If result.StatusCode <> 0 Then
                            Throw New QuickBooksException("Error occurred during insert customer. " & vbNewLine & String.Format("[{0}] {1}", result.StatusCode, result.StatusMessage))
                        End If
                    Next
                End If

                If MissingClass.Count > 0 Then
                    For Each [Class] As String In MissingClass
                        ' Classes are inserted one by one with the same stop-at-first-failure rule
                        ' as customers.
                        Dim result As IResponse = ClassList.Insert([Class])
                        If result.StatusCode <> 0 Then
                            Throw New QuickBooksException("Error occurred during insert class. " & vbNewLine & String.Format("[{0}] {1}", result.StatusCode, result.StatusMessage))
                        End If
                    Next
                End If
                ' Maps each missing rep name to the ListID of its employee record, either existing
                ' or newly inserted.
                Dim employeeListIDs As New Dictionary(Of String, String)
                If MissingSalesRep.Count > 0 Then
                    Dim employeeid As String = String.Empty
                    For Each rep As String In MissingSalesRep
                        'if missing sales rep, insert employee. check if employee exists, if not insert employee .
                        employeeid = Employee.GetListID(rep)
                        If employeeid = String.Empty Then
                            Dim result As IResponse = Employee.Insert(rep)
                            If result.StatusCode = 0 Then employeeid = CType(result.Detail, IEmployeeRet).ListID.GetValue
                        End If
                        If employeeid <> String.Empty Then
                            employeeListIDs.Add(rep, employeeid)
                        End If
                    Next
                    For Each i As String In employeeListIDs.Keys
                        ' On success, the new rep's ListID is stamped onto every invoice carrying
                        ' that rep name. A failed rep insert is ignored in the same way as a
                        ' failed employee insert.
                        Dim result As IResponse = SalesRep.Insert(employeeListIDs(i), i)
                        If result.StatusCode = 0 Then
                            For Each oInvoice As ValsaVex.Data.Invoice In oSales.InvoiceCollection
                                If oInvoice.SalesRep = i Then
                                    oInvoice.SalesRepID = CType(result.Detail, ISalesRepRet).ListID.GetValue
                                End If
                            Next
                        End If
                    Next
                End If
#End Region

#Region "Build new invoices and check response"
                ' All add requests go into one message set and are sent with a single DoRequests
                ' call. The responses are then read back by index.
                If oSales.InvoiceCollection IsNot Nothing AndAlso oSales.InvoiceCollection.Length > 0 Then
                    Dim reqSet As IMsgSetRequest = Utility.CreateEmptyMsgSet()
                    For Each OInvoice As ValsaVex.Data.Invoice In oSales.InvoiceCollection
                        ' An invoice whose total is exactly zero produces no request, so it never
                        ' reaches QuickBooks, yet the file is still moved.
                        If OInvoice.TotalSale > 0 Then
                            QuickBooksAPI.Invoice.BuildInvoiceAddRq(reqSet, OInvoice)
                        ElseIf OInvoice.TotalSale < 0 Then
                            CreditMemo.BuildCreditMemoAddRq(reqSet, OInvoice)
                        End If
                    Next
                    Dim errMsg As String = String.Empty
                    Dim respList As IResponseList = Utility.DoRequests(reqSet)
                    ' Every failing response is appended to errMsg as "[status]message" on its own
                    ' line before anything is deleted, so the error lists all failures.
                    If respList IsNot Nothing AndAlso respList.Count > 0 Then
                        For i As Integer = 0 To respList.Count - 1
                            If respList.GetAt(i).StatusCode <> 0 Then
                                IsError = True
                                errMsg &= String.Format("[{0}]{1}", respList.GetAt(i).StatusCode, respList.GetAt(i).StatusMessage) & vbNewLine
                            End If
                        Next
                    End If
                    If IsError Then
                        ' When any transaction failed, each successful one is deleted by TxnID.
                        ' None of the file's invoices or credit memos remain, and the file stays
                        ' in place.
                        For i As Integer = 0 To respList.Count - 1
                            If respList.GetAt(i).StatusCode = 0 Then
                                Dim txnid As String = String.Empty
                                ' Detail.Type names the returned record, which selects both the
                                ' interface to cast to and the deletion type.
                                Select Case respList.GetAt(i).Detail.Type.GetAsString
                                    Case "InvoiceRet"
                                        txnid = CType(respList.GetAt(i).Detail, IInvoiceRet).TxnID.GetValue
                                        TxnDel.Deleted(txnid, ENTxnDelType.tdtInvoice)
                                    Case "CreditMemoRet"
                                        txnid = CType(respList.GetAt(i).Detail, ICreditMemoRet).TxnID.GetValue
                                        TxnDel.Deleted(txnid, ENTxnDelType.tdtCreditMemo)
                                End Select
                            End If
                        Next
                        ' The message is logged and shown before the throw. The Catch block below
                        ' then shows the full exception text again.
                        Log(errMsg)
                        UpdateStatusMessage(errMsg)
                        Throw New InformationException("Error occurred during create a invoice. " & vbNewLine & errMsg)
                    End If
                End If
#End Region

            End If

            ' Reached without an exception, including when the file had no usable invoices, so
            ' such files are moved too.
            If Not IsError Then

#Region "Move file"
                MoveFile(FileName)
#End Region
            End If
        Catch ex As Exception
            ' Every failure, including the closing-date and QuickBooks errors, is rethrown as a
            ' plain Exception naming the file. The original is kept as InnerException.
            UpdateStatusMessage(ex.ToString)
            Throw New Exception("Error Occurred during processing of file " & FileName, ex)
        End Try
#End Region

    End Sub

End Class
