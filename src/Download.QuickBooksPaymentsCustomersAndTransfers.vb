' Imports data files from another system into QuickBooks through QBFC8 wrapper calls, with one
' routine each for payments, customers and transfers. The payment and transfer routines follow the
' same path. They load the file and reject it if any item is dated on or before the closing date.
' They create any customers, payment methods or classes QuickBooks lacks, batch all transaction
' add requests into one message set and send it. If any response fails, they delete the
' transactions that did succeed and throw. A file is moved with MoveFile only when its routine
' finishes without throwing; otherwise dtCustomerCRPayments is replaced with an empty table and
' the exception is rethrown wrapped with the file name. Payments that cannot be matched to an open
' invoice are added as rows to dtCustomerCRPayments, which showReport later saves as XML and
' passes to the PDF report on the form's thread.
Imports System.IO
Imports LumenWorks.Framework.IO
Imports Interop
Partial Public Class Download
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works in four passes over the loaded payments: filter and match each to its invoice, check
    ''' settings and the closing date, create missing reference list entries, then send every
    ''' transaction in one batch and roll back the batch if any part fails.
    ''' </summary>
    Public Sub QuickBooksImport_Step3_Payments(ByVal FileName As String)
        ' Set only by a failed batch response, and a failed batch always throws before the move,
        ' so reaching the MoveFile check means no request failed.
        Dim isError As Boolean = False
        Dim PaymentData As ValsaVex.Data.Payments = Nothing
        ' Keyed by CustomerCode, so several payments from the same new customer queue only one
        ' insert.
        Dim CustomerCollection As New Dictionary(Of String, WindowsApplication1.ValsaVex.Data.Customer)
        Dim PaymentMethodCollection As New List(Of String)
        Dim ClassListCollection As New List(Of String)
        ' Both flags are set before the zero-subtotal and "nil pay" filtering, so a payment that
        ' is later dropped can still trigger the BankAccount or paramBTCStock checks.
        Dim hasExcessPayment As Boolean = False
        Dim hasBitcoin As Boolean = False
        Try
            ' If loading yields Nothing, every later block is skipped, and the file is still moved
            ' as if it had been imported.
            PaymentData = CType(ValsaVex.Data.Controllers.GetValsaVexDataObject(FileName, GetType(ValsaVex.Data.Payments)), ValsaVex.Data.Payments)
            If Not PaymentData Is Nothing Then
                If Not PaymentData.PaymentCollection Is Nothing Then
                    ' Collects only the payments that pass validation; it replaces the loaded
                    ' array after the loop.
                    Dim datPaymentCollection As New List(Of ValsaVex.Data.Payment)
                    For Each oPayment In PaymentData.PaymentCollection
                        Dim validatePayment As Boolean = True
                        Dim isExistedInQuickBooks As Boolean = False
                        Dim InvoiceIsPaid As Boolean = False
                        Dim InvoiceTxnID As String = String.Empty
                        Dim InvoiceBalance As Decimal = 0
                        Dim PaymentAmountApplied As Decimal = 0
                        Dim AutoApply As Boolean = True
                        ' Only the sign of Subtotal is checked here: a positive value passes, a
                        ' negative one passes and marks an excess payment, and zero drops the
                        ' payment.
                        If oPayment.Subtotal > 0.0@ Then
                        ElseIf oPayment.Subtotal < 0.0@ Then
                            hasExcessPayment = True
                        Else
                            validatePayment = False
                        End If

                        ' A "nil pay" type, compared without case, drops the payment whatever its
                        ' amounts.
                        If oPayment.Type.ToLower() = "nil pay" Then
                            validatePayment = False
                        End If

                        If oPayment.Type.ToLower() = "btc" Then
                            hasBitcoin = True
                        End If

                        If validatePayment = True Then
                            ' Only positive totals are matched to an invoice, looked up by
                            ' Invoiceno; a zero total skips both branches and leaves the payment
                            ' unmatched.
                            If oPayment.Total > 0.0@ Then

                                Dim pInvoice As Interop.QBFC8.IInvoiceRet = QuickBooksAPI.Invoice.Load(oPayment.Invoiceno)
                                If Not pInvoice Is Nothing Then
                                    isExistedInQuickBooks = True
                                    InvoiceTxnID = pInvoice.TxnID.GetValue()
                                    InvoiceIsPaid = pInvoice.IsPaid.GetValue()
                                    InvoiceBalance = pInvoice.BalanceRemaining.GetValue()
                                    ' The applied amount is capped at the open balance: with a
                                    ' balance of 80 and a total of 100, 80 is applied; with a
                                    ' balance of 120, the full 100 is applied.
                                    If InvoiceBalance < oPayment.Total Then
                                        PaymentAmountApplied = InvoiceBalance
                                    Else
                                        PaymentAmountApplied = oPayment.Total
                                    End If
                                End If


                            ElseIf oPayment.Total < 0.0@ Then
                                ' A negative total that is not a credit note counts as existing so
                                ' that it is not reported as unmatched below, although its invoice
                                ' ID stays empty and its balance stays 0.
                                If oPayment.Type.ToLower.Trim() <> "credit note" Then
                                    isExistedInQuickBooks = True
                                End If

                            End If


                            ' Auto-apply stays on only for a found, unpaid invoice with a positive
                            ' balance; for example, a negative total always ends with AutoApply
                            ' False because its InvoiceBalance is still 0.
                            If isExistedInQuickBooks = False Or InvoiceIsPaid = True Or InvoiceBalance <= 0.0@ Then
                                AutoApply = False
                            End If

                            ' For an unmatched payment, these are an empty TxnID and an amount of
                            ' 0.
                            oPayment.AppliedToTxnTxnID = InvoiceTxnID
                            oPayment.AppliedToTxnPaymentAmount = PaymentAmountApplied
                            oPayment.IsAutoApply = AutoApply
                        End If



                        If validatePayment = True Then

                            ' Only positive payments are reported to the credit table: those whose
                            ' invoice was not found, and those whose invoice was found with
                            ' nothing left to pay. Both are still imported.
                            If oPayment.Total > 0.0@ Then
                                If isExistedInQuickBooks = False Then
                                    Dim messageToLog As String = String.Format("Invoice #{0} not found in Quickbooks.  This payment will be imported but you need allocate to the invoice when it is entered.", oPayment.Invoiceno)
                                    Log(messageToLog)
                                    dtCustomerCRPayments.AddNewRow(oPayment.Invoiceno, oPayment.CustomerCode, oPayment.CustomerName, oPayment.Date.Date.ToString, oPayment.Subtotal.ToString, oPayment.GST.ToString, oPayment.Total.ToString, oPayment.Type, oPayment.Location, oPayment.LocationCode, messageToLog)
                                ElseIf isExistedInQuickBooks = True And InvoiceBalance <= 0.0@ Then
                                    Dim messageToLog As String = String.Format("Invoice #{0} is already paid.  This payment will be imported but you need allocate to the invoice or delete it.", oPayment.Invoiceno)
                                    Log(messageToLog)
                                    dtCustomerCRPayments.AddNewRow(oPayment.Invoiceno, oPayment.CustomerCode, oPayment.CustomerName, oPayment.Date.Date.ToString, oPayment.Subtotal.ToString, oPayment.GST.ToString, oPayment.Total.ToString, oPayment.Type, oPayment.Location, oPayment.LocationCode, messageToLog)
                                End If
                            End If


                        End If

                        If validatePayment = True Then
                            datPaymentCollection.Add(oPayment)
                        End If
                    Next

                    ' Replaces the loaded array with the filtered list, or with Nothing when every
                    ' payment was dropped; in that case the rest of the routine is skipped and the
                    ' file is moved.
                    PaymentData.PaymentCollection = Nothing
                    If datPaymentCollection.Count > 0 Then
                        PaymentData.PaymentCollection = datPaymentCollection.ToArray()
                    End If

                End If
            End If

            If Not PaymentData Is Nothing AndAlso Not PaymentData.PaymentCollection Is Nothing Then
                ' This app stock Item
                If hasExcessPayment Then
                    ' An excess payment needs BankAccount to be set and to name an account that
                    ' exists in QuickBooks; otherwise the import stops before anything is written.
                    If System.Configuration.ConfigurationManager.AppSettings("BankAccount") Is Nothing OrElse System.Configuration.ConfigurationManager.AppSettings("BankAccount") = String.Empty Then
                        Throw New InformationException("Please select the correct GL account for Bank.  Setting of [BankAccount] is empty.")
                    End If

                    If Not QuickBooksAPI.Accounts.Existed(System.Configuration.ConfigurationManager.AppSettings("BankAccount")) Then
                        Throw New InformationException(String.Format("Please select the correct GL account for Bank.  Account [{0}] does not exist.", System.Configuration.ConfigurationManager.AppSettings("BankAccount")))
                    End If
                End If

                If hasBitcoin Then
                    ' Bitcoin payments need paramBTCStock to be set and to name an existing item,
                    ' and these checks also come before any write.
                    If System.Configuration.ConfigurationManager.AppSettings("paramBTCStock") Is Nothing OrElse System.Configuration.ConfigurationManager.AppSettings("paramBTCStock") = String.Empty Then
                        Throw New InformationException("Setting of [paramBTCStock] is empty (for BTC Points).")
                    End If

                    If Not QuickBooksAPI.Items.Existed(System.Configuration.ConfigurationManager.AppSettings("paramBTCStock")) Then
                        Throw New InformationException(String.Format("[{0}] stock item is missing from Quickbooks (for BTC Points).  Please create it within Quickbooks or change this setting to the correct code'", System.Configuration.ConfigurationManager.AppSettings("paramBTCStock")))
                    End If
                End If

                ' A closing date equal to Date.MinValue is treated as none set, and the check
                ' below then passes every payment.
                Dim accClosingDate As DateTime = QuickBooksAPI.Preferences.GetAccountingPrefsClosingDate()
                For Each Payment In PaymentData.PaymentCollection
                    ' Rejects the whole file when any one payment's day is on or before a set
                    ' closing date. This runs before any customer, method or class is created, so
                    ' nothing has been written yet.
                    If accClosingDate > Date.MinValue AndAlso accClosingDate.CompareTo(Payment.Date.Date) >= 0 Then
                        Throw New InformationException(String.Format("Payment for invoice #{0} has a date that is on or before the closing date of the company data file. This invoice will NOT be imported and should be processed manually", Payment.Invoiceno))
                    End If
                Next


                ' Customer, PaymentMethod & Class Reference

                For Each Payment In PaymentData.PaymentCollection


                    ' Builds the name used in QuickBooks. Code "0" maps to the paramCashSale
                    ' setting or, when it is missing or empty (VB compares Nothing equal to an
                    ' empty string), to "Cash Sales". Any other code gives up to 25 characters of
                    ' the name plus " (code)". For example, "Acme" with code 123 becomes "Acme
                    ' (123)".
                    If Not Payment.CustomerName = String.Empty Then
                        Dim fullCustomerName As String = String.Empty
                        If Payment.CustomerCode = "0" Then
                            If Not System.Configuration.ConfigurationManager.AppSettings("paramCashSale") = String.Empty Then
                                fullCustomerName = System.Configuration.ConfigurationManager.AppSettings("paramCashSale")
                            Else
                                fullCustomerName = "Cash Sales"
                            End If
                        Else
                            If Payment.CustomerName.Length < 25 Then
                                fullCustomerName = Payment.CustomerName & String.Format(" ({0})", Payment.CustomerCode)
                            Else
                                fullCustomerName = Payment.CustomerName.Substring(0, 25) & String.Format(" ({0})", Payment.CustomerCode)
                            End If

                        End If

                        ' Lookup is by the composed name, while the queue is keyed by code, so a
                        ' second name variant under one code still queues only the first one seen.
                        If Not QuickBooksAPI.Customer.Existed(fullCustomerName) Then

                            If Not CustomerCollection.ContainsKey(Payment.CustomerCode) Then
                                Dim oCustomer As New ValsaVex.Data.Customer

                                oCustomer.CustomerCode = Payment.CustomerCode
                                ' CoName takes the original name here, before the composed name
                                ' overwrites Payment.CustomerName below.
                                oCustomer.CoName = Payment.CustomerName

                                CustomerCollection.Add(Payment.CustomerCode, oCustomer)
                            End If


                        End If

                        ' From here on, the payment carries the composed QuickBooks name instead
                        ' of the name in the file, including when it is passed to the request
                        ' builders.
                        Payment.CustomerName = fullCustomerName
                    End If

                    If Not Payment.Type = String.Empty Then
                        ' The local list is checked first, so each new method name is looked up in
                        ' QuickBooks once and inserted once.
                        If Not PaymentMethodCollection.Contains(Payment.Type) Then
                            If Not QuickBooksAPI.PaymentMethodList.Existed(Payment.Type) Then
                                PaymentMethodCollection.Add(Payment.Type)
                            End If
                        End If
                    End If


                    If Not Payment.Location = String.Empty Then
                        ' Locations become QuickBooks classes and use the same local-first
                        ' deduplication as payment methods.
                        If Not ClassListCollection.Contains(Payment.Location) Then
                            If Not QuickBooksAPI.ClassList.Existed(Payment.Location) Then
                                ClassListCollection.Add(Payment.Location)
                            End If
                        End If
                    End If
                Next

                ' Check to Add Customer First
                If CustomerCollection.Count > 0 Then
                    ' Customers are inserted before methods, classes and payments, and the first
                    ' failed insert throws. Entries already created in this step and the next two
                    ' are left in QuickBooks; only transactions are rolled back later.
                    For Each customerCode As String In CustomerCollection.Keys
                        Dim rsCustomerAdd = QuickBooksAPI.Customer.Insert(CustomerCollection(customerCode))
                        If rsCustomerAdd.StatusCode <> 0 Then
                            Throw New QuickBooksAPI.QuickBooksException("Error occurred during insert customer. " & vbCrLf & String.Format("[{0}] {1}", rsCustomerAdd.StatusCode, rsCustomerAdd.StatusMessage))
                        End If
                    Next
                End If

                ' Check to Add PaymentMethod
                If PaymentMethodCollection.Count > 0 Then
                    For Each paymentMethodName As String In PaymentMethodCollection
                        Dim rsPaymentMethodlistAdd = QuickBooksAPI.PaymentMethodList.Insert(paymentMethodName)
                        If rsPaymentMethodlistAdd.StatusCode <> 0 Then
                            Throw New QuickBooksAPI.QuickBooksException("Error occurred during insert payment method. " & vbCrLf & String.Format("[{0}] {1}", rsPaymentMethodlistAdd.StatusCode, rsPaymentMethodlistAdd.StatusMessage))
                        End If
                    Next
                End If

                ' Check to Add ClassList
                If ClassListCollection.Count > 0 Then
                    For Each className As String In ClassListCollection
                        Dim rsClassListAdd = QuickBooksAPI.ClassList.Insert(className)
                        If rsClassListAdd.StatusCode <> 0 Then
                            Throw New QuickBooksAPI.QuickBooksException("Error occurred during insert class. " & vbCrLf & String.Format("[{0}] {1}", rsClassListAdd.StatusCode, rsClassListAdd.StatusMessage))
                        End If
                    Next
                End If


                ' Generate Payments
                Dim requestMsgSet As Interop.QBFC8.IMsgSetRequest = QuickBooksAPI.Utility.CreateEmptyMsgSet()
                ' Routing: any "btc" payment becomes a credit memo whatever its sign. Other
                ' payments become a receive payment when the total is positive, or a check when
                ' the total is negative and the type is not "credit note". A zero total or a
                ' negative credit note adds no request.
                For Each Payment In PaymentData.PaymentCollection

                    If Payment.Type.ToLower() = "btc" Then
                        QuickBooksAPI.CreditMemo.BuildCreditMemoAddRq(requestMsgSet, Payment)
                    Else
                        If Payment.Total > 0.0@ Then
                            QuickBooksAPI.ReceivePayments.BuildReceivePaymentAddRq(requestMsgSet, Payment)
                        ElseIf Payment.Total < 0.0@ AndAlso Not Payment.Type.ToLower.Trim() = "credit note" Then
                            QuickBooksAPI.CheckAdd.BuildCheckAddRq(requestMsgSet, Payment)
                        End If
                    End If
                Next


                Dim errString As String = String.Empty
                ' All requests go in one call; when any response fails, the loop gathers a message
                ' for every failure before anything is deleted.
                Dim rsResponse As Interop.QBFC8.IResponseList = QuickBooksAPI.Utility.DoRequests(requestMsgSet)
                If Not rsResponse Is Nothing AndAlso rsResponse.Count > 0 Then
                    For i As Integer = 0 To rsResponse.Count - 1
                        If rsResponse.GetAt(i).StatusCode <> 0 Then
                            isError = True
                            ' The failed request is found by its RequestID to learn its type. The
                            ' detail is then cast to the matching add interface, and its RefNumber
                            ' is added to the message as the invoice number.
                            If Not requestMsgSet.RequestList.GetAt(rsResponse.GetAt(i).RequestID).Detail Is Nothing Then
                                Dim result As String = requestMsgSet.RequestList.GetAt(rsResponse.GetAt(i).RequestID).Detail.Type.GetAsString()


                                If result = "CreditMemoAdd" Then
                                    Dim DetailInfo As Interop.QBFC8.ICreditMemoAdd = requestMsgSet.RequestList.GetAt(i).Detail
                                    errString &= "Invoice #" & DetailInfo.RefNumber.GetValue & vbCrLf
                                ElseIf result = "ReceivePaymentAdd" Then
                                    Dim DetailInfo As Interop.QBFC8.IReceivePaymentAdd = requestMsgSet.RequestList.GetAt(i).Detail
                                    errString &= "Invoice #" & DetailInfo.RefNumber.GetValue & vbCrLf
                                ElseIf result = "CheckAdd" Then
                                    Dim DetailInfo As Interop.QBFC8.ICheckAdd = requestMsgSet.RequestList.GetAt(i).Detail
                                    errString &= "Invoice #" & DetailInfo.RefNumber.GetValue & vbCrLf
                                End If


                            End If
                            ' Each failure adds its status code and message to errString, whether
                            ' or not the request detail was found.
                            errString &= String.Format("[{0}]{1}", rsResponse.GetAt(i).StatusCode, rsResponse.GetAt(i).StatusMessage) & vbCrLf
                        End If
                    Next
                End If


                ' Rollback deletes every transaction whose response succeeded, using the TxnID
                ' from its returned record and the delete type that matches that record.
                If isError Then
                    UpdateStatusMessage("Error occurred during create a payments. Data will be rolled back." & vbCrLf)

                    For i As Integer = 0 To rsResponse.Count - 1
                        If rsResponse.GetAt(i).StatusCode = 0 Then
                            Dim txndelId As String = String.Empty
                            Dim txnretType As String = rsResponse.GetAt(i).Detail.Type.GetAsString()
                            If txnretType = "CreditMemoRet" Then
                                txndelId = CType(rsResponse.GetAt(i).Detail, Interop.QBFC8.ICreditMemoRet).TxnID.GetValue()
                                QuickBooksAPI.TxnDel.Deleted(txndelId, Interop.QBFC8.ENTxnDelType.tdtCreditMemo)
                            ElseIf txnretType = "ReceivePaymentRet" Then
                                txndelId = CType(rsResponse.GetAt(i).Detail, Interop.QBFC8.IReceivePaymentRet).TxnID.GetValue()
                                QuickBooksAPI.TxnDel.Deleted(txndelId, Interop.QBFC8.ENTxnDelType.tdtReceivePayment)
                            ElseIf txnretType = "CheckRet" Then
                                txndelId = CType(rsResponse.GetAt(i).Detail, Interop.QBFC8.ICheckRet).TxnID.GetValue()
                                QuickBooksAPI.TxnDel.Deleted(txndelId, Interop.QBFC8.ENTxnDelType.tdtCheck)
                            End If

                            ' The bar counts down as responses are undone: with five responses,
                            ' index 0 shows 100, index 2 shows 50 and index 4 shows 0.
                            UpdateProgressBar((1 - (i / (rsResponse.Count - 1))) * 100)
                        End If
                    Next
                    Log(errString)
                    UpdateStatusMessage(errString)
                    ' The error goes to the log and the status line, and this throw is caught
                    ' below and wrapped again, so the file is left in place.
                    Throw New InformationException("Error occurred during create a payments. " & vbCrLf & errString)
                End If
            End If


            If Not isError Then
                ' Reached only when no request failed or there was nothing to send.
                MoveFile(FileName)
            End If


        Catch ex As Exception
            ' Replacing the table discards any unmatched-payment rows added for this file, so a
            ' failed file leaves nothing to report.
            dtCustomerCRPayments = New CustomerCreditPayment
            UpdateStatusMessage(ex.ToString)
            Throw New Exception("Error Occurred during processing of file " & FileName, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Updates each customer in the file when QuickBooks already has one with the composed name,
    ''' and inserts it otherwise. Each customer is a separate call, so a failure stops the loop and
    ''' leaves earlier customers saved.
    ''' </summary>
    Public Sub QuickBooksImport_Step4_Customers(ByVal FileName As String)
        Dim isError As Boolean = False
        Dim Customers As List(Of ValsaVex.Data.Customer) = Nothing
        Try
            Customers = ValsaVex.Data.Customer.GetObjects(FileName)
            If Not Customers Is Nothing Then
                For Each Customer In Customers

                    Dim qbCustomerName As String = String.Empty
                    ' With CoName set, the name is built as in the payment step, so a customer
                    ' created from a payment is found here and updated. Without CoName, "Name
                    ' Surname" is trimmed and used instead; for example, "Jo" with an empty
                    ' surname and code 42 becomes "Jo (42)".
                    If Customer.CoName.Length > 0 Then
                        If Customer.CoName.Length < 25 Then
                            qbCustomerName = Customer.CoName & String.Format(" ({0})", Customer.CustomerCode)
                        Else
                            qbCustomerName = Customer.CoName.Substring(0, 25) & String.Format(" ({0})", Customer.CustomerCode)
                        End If
                    Else
                        qbCustomerName = String.Format("{0} {1}", Customer.Name, Customer.Surname).Trim()
                        If qbCustomerName.Length < 25 Then
                            qbCustomerName = qbCustomerName & String.Format(" ({0})", Customer.CustomerCode)
                        Else
                            qbCustomerName = qbCustomerName.Substring(0, 25) & String.Format(" ({0})", Customer.CustomerCode)
                        End If
                    End If

                    Dim returnStatus As Interop.QBFC8.IResponse = Nothing
                    ' An update needs the current ListID and EditSequence, and both are fetched by
                    ' the composed name just before the call.
                    If QuickBooksAPI.Customer.Existed(qbCustomerName) Then
                        Dim existing_ListID As String = QuickBooksAPI.Customer.GetListID(qbCustomerName)
                        Dim existing_EditSequence As String = QuickBooksAPI.Customer.GetEditSequence(qbCustomerName)
                        returnStatus = QuickBooksAPI.Customer.Update(existing_ListID, existing_EditSequence, Customer)
                    Else
                        returnStatus = QuickBooksAPI.Customer.Insert(Customer)
                    End If
                    ' The null-conditional reads let the error message be built even when no
                    ' response came back at all.
                    If returnStatus Is Nothing OrElse returnStatus.StatusCode <> 0 Then
                        Throw New QuickBooksAPI.QuickBooksException("Error occurred during insert customer. " & vbCrLf & String.Format("[{0}] {1}", returnStatus?.StatusCode, returnStatus?.StatusMessage))
                    End If
                Next
            End If

            If Not isError Then
                MoveFile(FileName)
            End If

        Catch ex As Exception
            dtCustomerCRPayments = New CustomerCreditPayment
            UpdateStatusMessage(ex.ToString)
            Throw New Exception("Error Occurred during processing of file " & FileName, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Turns each transfer into one journal entry. Its from and to locations become classes, and
    ''' the batch is rolled back when any entry fails.
    ''' </summary>
    Public Sub QuickBooksImport_Step5_Transfers(ByVal FileName As String)
        Dim isError As Boolean = False
        Dim TransferData As ValsaVex.Data.Transfers = Nothing
        Dim ClassListCollection As New List(Of String)
        Try
            TransferData = CType(ValsaVex.Data.Controllers.GetValsaVexDataObject(FileName, GetType(ValsaVex.Data.Transfers)), ValsaVex.Data.Transfers)
            ' The closing date is read before the data is checked. As in the payment step,
            ' Date.MinValue means no closing date is enforced.
            Dim accClosingDate As DateTime = QuickBooksAPI.Preferences.GetAccountingPrefsClosingDate()

            If Not TransferData Is Nothing AndAlso Not TransferData.TransferCollection Is Nothing Then
                For Each Transfer In TransferData.TransferCollection
                    ' As with payments, one transfer dated on or before the closing date stops the
                    ' whole file before anything is written.
                    If accClosingDate > Date.MinValue AndAlso accClosingDate.CompareTo(Transfer.Date.Date) >= 0 Then
                        Throw New InformationException(String.Format("The Transfer #{0} has a date that is on or before the closing date of the company data file. This transfer will NOT be imported and should be processed manually", Transfer.ConsNo))
                    End If
                Next
            End If

            ' This app get GL from app.config
            If System.Configuration.ConfigurationManager.AppSettings("AccountGL") Is Nothing OrElse System.Configuration.ConfigurationManager.AppSettings("AccountGL") = String.Empty Then
                ' This check sits outside the null guard, so a missing or unknown AccountGL fails
                ' even a file with no transfers.
                Throw New InformationException("Please create the GL account for Journal Entry.  Setting of [AccountGL] is empty within app.config.")
            End If

            ' Check Existed
            If Not QuickBooksAPI.Accounts.Existed(System.Configuration.ConfigurationManager.AppSettings("AccountGL")) Then
                Throw New InformationException(String.Format("No GL Account found for [{0}].  Please create this GL Account or change the account setting within app.config.", System.Configuration.ConfigurationManager.AppSettings("AccountGL")))
            End If


            ' Class Reference
            If Not TransferData Is Nothing AndAlso Not TransferData.TransferCollection Is Nothing Then
                For Each Transfer In TransferData.TransferCollection


                    ' Both ends of a transfer are collected as classes, deduplicated in the local
                    ' list before QuickBooks is asked.
                    If Not Transfer.FromLocation = String.Empty Then
                        If Not ClassListCollection.Contains(Transfer.FromLocation) Then
                            If Not QuickBooksAPI.ClassList.Existed(Transfer.FromLocation) Then
                                ClassListCollection.Add(Transfer.FromLocation)
                            End If
                        End If
                    End If
                    If Not Transfer.ToLocation = String.Empty Then
                        If Not ClassListCollection.Contains(Transfer.ToLocation) Then
                            If Not QuickBooksAPI.ClassList.Existed(Transfer.ToLocation) Then
                                ClassListCollection.Add(Transfer.ToLocation)
                            End If
                        End If
                    End If
                Next
            End If

            ' Check to Add ClassList
            If ClassListCollection.Count > 0 Then
                For Each className As String In ClassListCollection
                    Dim rsClassListAdd = QuickBooksAPI.ClassList.Insert(className)
                    If rsClassListAdd.StatusCode <> 0 Then
                        Throw New QuickBooksAPI.QuickBooksException("Error occurred during insert class. " & vbCrLf & String.Format("[{0}] {1}", rsClassListAdd.StatusCode, rsClassListAdd.StatusMessage))
                    End If
                Next
            End If

            ' Generate Journal Entry
            Dim requestMsgSet As Interop.QBFC8.IMsgSetRequest = QuickBooksAPI.Utility.CreateEmptyMsgSet()
            If Not TransferData Is Nothing AndAlso Not TransferData.TransferCollection Is Nothing Then
                For Each Transfer In TransferData.TransferCollection
                    ' One journal entry request per transfer, sent together in the single
                    ' DoRequests call below.
                    QuickBooksAPI.JournalEntry.BuildJournalEntryAddRq(requestMsgSet, Transfer)
                Next
            End If

            Dim errString As String = String.Empty
            Dim rsResponse As Interop.QBFC8.IResponseList = QuickBooksAPI.Utility.DoRequests(requestMsgSet)
            If Not rsResponse Is Nothing AndAlso rsResponse.Count > 0 Then
                For i As Integer = 0 To rsResponse.Count - 1
                    If rsResponse.GetAt(i).StatusCode <> 0 Then
                        isError = True
                        ' Failures here record only the status code and message, not which
                        ' transfer caused them.
                        errString &= String.Format("[{0}]{1}", rsResponse.GetAt(i).StatusCode, rsResponse.GetAt(i).StatusMessage) & vbCrLf
                    End If
                Next
            End If

            If isError Then
                ' Only successful JournalEntryRet results are deleted, and no progress is shown
                ' during this rollback.
                For i As Integer = 0 To rsResponse.Count - 1
                    If rsResponse.GetAt(i).StatusCode = 0 Then
                        Dim txndelId As String = String.Empty
                        Dim txnretType As String = rsResponse.GetAt(i).Detail.Type.GetAsString()
                        If txnretType = "JournalEntryRet" Then
                            txndelId = CType(rsResponse.GetAt(i).Detail, Interop.QBFC8.IJournalEntryRet).TxnID.GetValue()
                            QuickBooksAPI.TxnDel.Deleted(txndelId, Interop.QBFC8.ENTxnDelType.tdtJournalEntry)
                        End If
                    End If
                Next
                Log(errString)
                UpdateStatusMessage(errString)
                Throw New InformationException("Error occurred during create a journal entry. " & vbCrLf & errString)
            End If


            If Not isError Then
                MoveFile(FileName)
            End If
        Catch ex As Exception
            ' Any rows already in the credit table, such as those added by a payment import, are
            ' discarded here too, even though this step adds no rows.
            dtCustomerCRPayments = New CustomerCreditPayment
            UpdateStatusMessage(ex.ToString)

            Throw New Exception("Error Occurred during processing of file " & FileName, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Runs showReport on the form's own thread through the ShowReportCallBack delegate, so the
    ''' import steps can trigger the report from another thread.
    ''' </summary>
    Public Sub InvokeShowReport()
        Dim d As New ShowReportCallBack(AddressOf showReport)
        Me.Invoke(d)
    End Sub

    Public Sub showReport()
        ' Nothing is written or shown when no payments were reported during the run.
        If dtCustomerCRPayments.Rows.Count > 0 Then
            Dim strFile As String = DateTime.Now.ToString("dd-MM-yyyy")
            strFile = strFile.Replace("\", "-")

            dtCustomerCRPayments.TableName = "CustomerCredits"
            ' The XML name carries only the day, so a second run on the same day overwrites it;
            ' LocalFiles must end with a path separator, because it is joined by plain
            ' concatenation.
            dtCustomerCRPayments.WriteXml(System.Configuration.ConfigurationManager.AppSettings("LocalFiles").ToString() & "CustomerCredits" & strFile & ".cpx")
            ' The PDF name is stamped to the second, so each report gets its own file.
            Form1.ShowReport(dtCustomerCRPayments, System.Configuration.ConfigurationManager.AppSettings("LocalFiles").ToString() & "CustomerCredits_" & String.Format("{0:yyyyMMddHHmmss}", DateTime.Now) & ".pdf")
        End If
    End Sub
End Class
