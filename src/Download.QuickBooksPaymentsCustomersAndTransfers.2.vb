' Imports payment, customer and transfer files into QuickBooks through the QuickBooksAPI wrappers,
' and marshals the form's status, progress and button updates onto the UI thread. Each import step
' loads its file, checks settings and the company closing date, and creates any missing customers,
' payment methods or classes. It then batches the transactions into one message set and sends them
' with DoRequests. If any response fails, the transactions that succeeded are deleted and an
' InformationException is raised; only a run with no exception moves the file into an Audit
' subfolder. Payments that cannot be matched to an open invoice are added to dtCustomerCRPayments,
' which showReport saves and reports on, and any exception in a step resets that table.
Option Strict Off
Option Explicit On
Imports System.Configuration
Imports LumenWorks.Framework.IO.Csv
Imports System.IO
Imports System.Security.Cryptography
Imports Interop.QBFC8
Imports WindowsApplication1.QuickBooksAPI
Imports WindowsApplication1.ValsaVex.Data
Imports Microsoft.Reporting.WinForms
Imports System.Data.SqlClient

Partial Public Class Download
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs in two passes. The first pass drops payments with a zero Subtotal or type "nil pay" and
    ''' works out for each kept payment which invoice it applies to and how much. The second pass
    ''' validates, creates list entries and sends one ReceivePayment, CreditMemo or Check request
    ''' per payment. A failed batch is rolled back.
    ''' </summary>
    Public Sub QuickBooksImport_Step3_Payments(ByVal FileName As String)
        Dim isIntegrationError As Boolean = False

        Dim objPayments As Payments = Nothing
        Dim NewPaymentCollection As List(Of ValsaVex.Data.Payment) = Nothing
        ' Keyed by CustomerCode, so a customer who appears in several payments of the same file is
        ' inserted only once.
        Dim missingCustomers As New Dictionary(Of String, ValsaVex.Data.Customer)
        ' Holds only payment method names that QuickBooks lacks; the Contains check before the
        ' QuickBooks lookup also keeps repeated names to a single query.
        Dim paymentMethods As New List(Of String)()
        Dim classes As New List(Of String)()

        Dim hasExcessPayment As Boolean = False
        Dim hasBitcoin As Boolean = False
        Try
            objPayments = CType(ValsaVex.Data.Controllers.GetValsaVexDataObject(FileName, GetType(Payments)), Payments)

            If objPayments IsNot Nothing AndAlso objPayments.PaymentCollection IsNot Nothing Then
                NewPaymentCollection = New List(Of ValsaVex.Data.Payment)

                For Each payment As ValsaVex.Data.Payment In objPayments.PaymentCollection
                    Dim isPayment As Boolean = True
                    Dim invoiceFound As Boolean = False, invoiceIsPaid As Boolean = False
                    Dim invoiceTxnId As String = String.Empty
                    Dim invoiceAmount As Decimal = 0D, amountPaid As Decimal = 0D
                    Dim autoApply As Boolean = True

                    ' A positive Subtotal is kept as it is. A negative one is kept but raises
                    ' hasExcessPayment, which later requires the BankAccount setting. A zero
                    ' Subtotal drops the payment, so Subtotal -20 is imported and 0 is not.
                    If payment.Subtotal > 0 Then
                        ' do nothing
                    ElseIf payment.Subtotal < 0 Then
                        hasExcessPayment = True
                    Else
                        isPayment = False
                    End If

                    ' The type is lowered but not trimmed, so "Nil Pay" is dropped while " nil
                    ' pay" with a leading space is kept.
                    If payment.Type.ToLower() = "nil pay" Then
                        isPayment = False
                    End If

                    ' Set even for payments that were just dropped. The BTC setting check still
                    ' runs only when at least one payment survives the filter.
                    If payment.Type.ToLower() = "btc" Then
                        hasBitcoin = True
                    End If

                    If isPayment Then
                        ' For a positive Total, the amount applied is the smaller of the invoice's
                        ' remaining balance and the payment. With a balance of 80 and a Total of
                        ' 100, 80 is applied; with a balance of 150, 100 is applied.
                        If payment.Total > 0 Then
                            Dim invoiceRet As IInvoiceRet = QuickBooksAPI.Invoice.Load(payment.Invoiceno)

                            If invoiceRet IsNot Nothing Then
                                invoiceFound = True
                                invoiceTxnId = invoiceRet.TxnID.GetValue()
                                invoiceIsPaid = invoiceRet.IsPaid.GetValue()

                                invoiceAmount = CDec(invoiceRet.BalanceRemaining.GetValue())

                                If invoiceAmount < payment.Total Then
                                    amountPaid = invoiceAmount
                                Else
                                    amountPaid = payment.Total
                                End If
                            End If
                        ElseIf payment.Total < 0 Then
                            ' A negative Total that is not a credit note is marked as found, which
                            ' only keeps it out of the warning rows. invoiceAmount stays 0, so
                            ' autoApply still ends up False.
                            If payment.Type.ToLower.Trim() <> "credit note" Then
                                invoiceFound = True
                            End If
                        End If

                        ' Auto-apply is turned off when no invoice was found, the invoice is
                        ' flagged paid, or nothing is left to pay. Every payment with a negative
                        ' or zero Total therefore gets False here.
                        If invoiceFound = False Or invoiceIsPaid = True Or invoiceAmount <= 0 Then
                            autoApply = False
                        End If

                        ' When no invoice matched, the payment carries an empty TxnID and an
                        ' amount of 0.
                        payment.AppliedToTxnTxnID = invoiceTxnId
                        payment.AppliedToTxnPaymentAmount = amountPaid
                        payment.IsAutoApply = autoApply
                    End If

                    ' Only positive-Total payments can raise a warning row. The rows cover two
                    ' cases: no invoice was found, or an invoice was found with a balance of zero
                    ' or less.
                    If isPayment AndAlso payment.Total > 0 Then
                        If invoiceFound = False Then
                            Dim message As String = String.Format(
                                    "Invoice #{0} not found in Quickbooks.  This payment will be imported but you need allocate to the invoice when it is entered.",
                                    payment.Invoiceno)
                            Log(message)

                            ' Rows added to dtCustomerCRPayments are what showReport later writes
                            ' out. They survive only if this step ends without an exception.
                            dtCustomerCRPayments.AddNewRow(payment.Invoiceno, payment.CustomerCode, payment.CustomerName, payment.Date.Date.ToString(), payment.Subtotal.ToString(), payment.GST.ToString(), payment.Total.ToString(), payment.Type, payment.Location, payment.LocationCode, message)
                        ElseIf invoiceFound = True And invoiceAmount <= 0 Then
                            Dim message As String = String.Format(
                                    "Invoice #{0} is already paid.  This payment will be imported but you need allocate to the invoice or delete it.",
                                    payment.Invoiceno)
                            Log(message)

                            dtCustomerCRPayments.AddNewRow(payment.Invoiceno, payment.CustomerCode, payment.CustomerName, payment.Date.Date.ToString(), payment.Subtotal.ToString(), payment.GST.ToString(), payment.Total.ToString(), payment.Type, payment.Location, payment.LocationCode, message)
                        End If
                    End If

                    If isPayment Then
                        NewPaymentCollection.Add(payment)
                    End If

                Next

                ' The collection is replaced by the kept payments, or by Nothing when none are
                ' left. With Nothing, every step below is skipped and the file is simply moved.
                objPayments.PaymentCollection = Nothing

                If NewPaymentCollection.Count > 0 Then
                    objPayments.PaymentCollection = NewPaymentCollection.ToArray()
                End If
            End If

            If objPayments IsNot Nothing AndAlso objPayments.PaymentCollection IsNot Nothing Then
                If hasExcessPayment Then
                    ' The BankAccount and paramBTCStock settings are checked before anything is
                    ' written to QuickBooks, so a bad setting stops the file with no changes made.
                    If ConfigurationManager.AppSettings("BankAccount") Is Nothing OrElse ConfigurationManager.AppSettings("BankAccount") = String.Empty Then
                        Throw New InformationException("Please select the correct GL account for Bank.  Setting of [BankAccount] is empty.")
                    ElseIf Not QuickBooksAPI.Accounts.Existed(ConfigurationManager.AppSettings("BankAccount")) Then
                        Throw New InformationException(String.Format("Please select the correct GL account for Bank.  Account [{0}] does not exist.", ConfigurationManager.AppSettings("BankAccount")))
                    End If
                End If

                If hasBitcoin Then
                    If ConfigurationManager.AppSettings("paramBTCStock") Is Nothing OrElse ConfigurationManager.AppSettings("paramBTCStock") = String.Empty Then
                        Throw New InformationException("Setting of [paramBTCStock] is empty (for BTC Points).")
                    ElseIf Not QuickBooksAPI.Items.Existed(ConfigurationManager.AppSettings("paramBTCStock")) Then
                        Throw New InformationException(String.Format("[{0}] stock item is missing from Quickbooks (for BTC Points).  Please create it within Quickbooks or change this setting to the correct code'", ConfigurationManager.AppSettings("paramBTCStock")))
                    End If
                End If

                'validate (refund) payment date against to closing date [pref]
                Dim closingDate As DateTime = QuickBooksAPI.Preferences.GetAccountingPrefsClosingDate()
                ' The closing date is fetched once and tested against every payment before the
                ' second pass starts.
                For Each payment As ValsaVex.Data.Payment In objPayments.PaymentCollection
                    ' CompareTo >= 0 means a set closing date is on or after the payment's day. The
                    ' first such payment fails the whole file before any customer, list entry or
                    ' transaction is written.
                    If closingDate > Date.MinValue AndAlso closingDate.CompareTo(payment.Date.Date) >= 0 Then
                        Throw New InformationException(String.Format("Payment for invoice #{0} has a date that is on or before the closing date of the company data file. This invoice will NOT be imported and should be processed manually", payment.Invoiceno))
                    End If
                Next

                ' Second pass. It rewrites each payment's CustomerName in place to the QuickBooks
                ' display name, so the request builders below receive the converted name. It also
                ' queues customers, payment methods and classes that do not yet exist.
                For Each payment As ValsaVex.Data.Payment In objPayments.PaymentCollection
                    If payment.CustomerName <> String.Empty Then
                        'Try to create customer with QB format [Customer Name] ([Customer Code])
                        'Payment.CustomerName is the same as Customer's Company name
                        Dim custName As String = String.Empty

                        ' Customer code "0" maps to the cash-sale customer. VB's string comparison
                        ' treats a missing paramCashSale (Nothing) as equal to an empty string, so
                        ' an absent setting also falls back to "Cash Sales".
                        If payment.CustomerCode = "0" Then
                            If ConfigurationManager.AppSettings("paramCashSale") <> String.Empty Then
                                custName = ConfigurationManager.AppSettings("paramCashSale")
                            Else
                                custName = "Cash Sales"
                            End If
                        Else
                            ' Names are cut to 25 characters before the code is appended. A
                            ' 30-character name with code 1234 becomes its first 25 characters
                            ' followed by " (1234)".
                            If payment.CustomerName.Length < 25 Then
                                custName = payment.CustomerName & String.Format(" ({0})", payment.CustomerCode)
                            Else
                                custName = payment.CustomerName.Substring(0, 25) & String.Format(" ({0})", payment.CustomerCode)
                            End If
                        End If

                        ' The queued customer carries the payment's code and original company
                        ' name, not the converted display name.
                        If Not QuickBooksAPI.Customer.Existed(custName) Then
                            If Not missingCustomers.ContainsKey(payment.CustomerCode) Then
                                Dim custopay As New ValsaVex.Data.Customer
                                custopay.CustomerCode = payment.CustomerCode
                                custopay.CoName = payment.CustomerName
                                missingCustomers.Add(payment.CustomerCode, custopay)
                            End If
                        End If

                        'needed to be replaced customer name and customer code as QB format
                        payment.CustomerName = custName
                    End If

                    ' The Contains check is case-sensitive, so "Cash" and "cash" are looked up
                    ' separately.
                    If payment.Type <> String.Empty AndAlso Not paymentMethods.Contains(payment.Type) Then
                        If Not QuickBooksAPI.PaymentMethodList.Existed(payment.Type) Then
                            paymentMethods.Add(payment.Type)
                        End If
                    End If

                    If payment.Location <> String.Empty AndAlso Not classes.Contains(payment.Location) Then
                        If Not QuickBooksAPI.ClassList.Existed(payment.Location) Then
                            classes.Add(payment.Location)
                        End If
                    End If
                Next

                ' Customers are inserted first, then payment methods, then classes. The first
                ' failed insert throws, and nothing in this method removes the list entries
                ' already added.
                If missingCustomers.Count > 0 Then
                    For Each code_key As String In missingCustomers.Keys
                        Dim response As IResponse = QuickBooksAPI.Customer.Insert(missingCustomers(code_key))

                        If response.StatusCode <> 0 Then
                            Throw New QuickBooksException("Error occurred during insert customer. " & vbNewLine & _
                                                          String.Format("[{0}] {1}", response.StatusCode, response.StatusMessage))
                        End If

                    Next
                End If

                If paymentMethods.Count > 0 Then
                    For Each payMeth As String In paymentMethods
                        Dim response As IResponse = QuickBooksAPI.PaymentMethodList.Insert(payMeth)

                        If response.StatusCode <> 0 Then
                            Throw New QuickBooksException("Error occurred during insert payment method. " & vbNewLine & _
                                                          String.Format("[{0}] {1}", response.StatusCode, response.StatusMessage))
                        End If

                    Next
                End If

                If classes.Count > 0 Then
                    For Each paymentClass As String In classes
                        Dim response As IResponse = QuickBooksAPI.ClassList.Insert(paymentClass)

                        If response.StatusCode <> 0 Then
                            Throw New QuickBooksException("Error occurred during insert class. " & vbNewLine & _
                                                          String.Format("[{0}] {1}", response.StatusCode, response.StatusMessage))
                        End If

                    Next
                End If

                'Create message request and append ReceivePaymentAdd objects to message set
                Dim msgRequest As IMsgSetRequest = QuickBooksAPI.Utility.CreateEmptyMsgSet()

                ' Requests are routed by type and sign. "btc" always becomes a credit memo
                ' whatever its Total. Any other positive Total becomes a received payment, and a
                ' negative Total becomes a check unless it is a credit note. Credit notes and zero
                ' Totals send nothing.
                For Each pmnt As ValsaVex.Data.Payment In objPayments.PaymentCollection
                    If pmnt.Type.ToLower() = "btc" Then
                        'create credit memo to look for the customer add their points.
                        QuickBooksAPI.CreditMemo.BuildCreditMemoAddRq(msgRequest, pmnt)
                    ElseIf pmnt.Total > 0 Then
                        QuickBooksAPI.ReceivePayments.BuildReceivePaymentAddRq(msgRequest, pmnt)
                    ElseIf pmnt.Total < 0 AndAlso pmnt.Type.ToLower.Trim() <> "credit note" Then
                        QuickBooksAPI.CheckAdd.BuildCheckAddRq(msgRequest, pmnt)
                    End If
                Next

                Dim exceptionMsgCollector As String = String.Empty

                ' All requests go in one message set, and each response is matched back to its
                ' request through RequestID.
                Dim responseList = QuickBooksAPI.Utility.DoRequests(msgRequest)

                If responseList IsNot Nothing AndAlso responseList.Count > 0 Then
                    For i As Integer = 0 To responseList.Count - 1
                        If responseList.GetAt(i).StatusCode <> 0 Then
                            isIntegrationError = True

                            ' For each failed response, the request's type decides which RefNumber
                            ' goes into the message. The status code and status text are always
                            ' added after it.
                            If msgRequest.RequestList.GetAt(CInt(responseList.GetAt(i).RequestID)).Detail IsNot Nothing Then
                                Select Case msgRequest.RequestList.GetAt(CInt(responseList.GetAt(i).RequestID)).Detail.Type.GetAsString()
                                    Case "CreditMemoAdd"
                                        exceptionMsgCollector &= "Invoice #" & (CType(msgRequest.RequestList.GetAt(i).Detail, Interop.QBFC8.ICreditMemoAdd).RefNumber.GetValue()) & vbNewLine

                                    Case "ReceivePaymentAdd"
                                        exceptionMsgCollector &= "Invoice #" & (CType(msgRequest.RequestList.GetAt(i).Detail, Interop.QBFC8.IReceivePaymentAdd).RefNumber.GetValue()) & vbNewLine

                                    Case "CheckAdd"
                                        exceptionMsgCollector &= "Invoice #" & (CType(msgRequest.RequestList.GetAt(i).Detail, Interop.QBFC8.ICheckAdd).RefNumber.GetValue()) & vbNewLine

                                    Case Else

                                End Select
                            End If

                            exceptionMsgCollector &= String.Format("[{0}]{1}", responseList.GetAt(i).StatusCode, responseList.GetAt(i).StatusMessage) & vbNewLine
                        End If
                    Next
                End If

                ' Rollback deletes each transaction that succeeded, by its TxnID and the deletion
                ' type that matches its return type. The progress bar counts down as it goes: with
                ' 5 responses, i = 1 shows (1 - 1/4) * 100 = 75.
                If isIntegrationError Then
                    'Rollbackd Integration
                    UpdateStatusMessage("Error occurred during create a payments. Data will be rolled back." & vbNewLine)

                    For i As Integer = 0 To responseList.Count - 1
                        If responseList.GetAt(i).StatusCode = 0 Then
                            Dim txnId As String = String.Empty
                            Select Case responseList.GetAt(i).Detail.Type.GetAsString()
                                Case "CreditMemoRet"
                                    txnId = CType(responseList.GetAt(i).Detail, ICreditMemoRet).TxnID.GetValue()
                                    QuickBooksAPI.TxnDel.Deleted(txnId, ENTxnDelType.tdtCreditMemo)
                                Case "ReceivePaymentRet"
                                    txnId = CType(responseList.GetAt(i).Detail, IReceivePaymentRet).TxnID.GetValue()
                                    QuickBooksAPI.TxnDel.Deleted(txnId, ENTxnDelType.tdtReceivePayment)
                                Case "CheckRet"
                                    txnId = CType(responseList.GetAt(i).Detail, ICheckRet).TxnID.GetValue()
                                    QuickBooksAPI.TxnDel.Deleted(txnId, ENTxnDelType.tdtCheck)
                                Case Else

                            End Select

                            UpdateProgressBar(CInt((1 - (i / (responseList.Count - 1))) * 100))
                        End If
                    Next

                End If

                ' Throwing here sends control to the Catch below, so the file is not moved and the
                ' collected warning rows are discarded.
                If isIntegrationError = True Then
                    Log(exceptionMsgCollector)
                    UpdateStatusMessage(exceptionMsgCollector)
                    Throw New InformationException("Error occurred during create a payments. " & vbNewLine & exceptionMsgCollector)
                End If

            End If

            ' Reached only when no exception was thrown; the file is then moved into the Audit
            ' folder beside it.
            If Not isIntegrationError Then
                MoveFile(FileName)
            End If
        Catch ex As Exception
            ' A fresh table replaces dtCustomerCRPayments, so every warning row collected so far
            ' is lost and showReport has nothing to write. The exception is then rethrown, wrapped
            ' with the file name.
            dtCustomerCRPayments = New CustomerCreditPayment
            UpdateStatusMessage(ex.ToString)
            Throw New Exception("Error Occurred during processing of file " & FileName, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Get customer code to create QB customer if not existed.
    ''' Objective: verify if company data file is up-to-date. 
    ''' </summary>
    ''' <param name="FileName"></param>
    ''' <remarks></remarks>
    Public Sub QuickBooksImport_Step4_Customers(ByVal FileName As String)
        Dim isIntegrationError As Boolean = False

        Dim objCustomers As List(Of ValsaVex.Data.Customer) = Nothing

        Try
            ' For each customer in the file, an existing QuickBooks customer with the same display
            ' name is updated; otherwise a new one is inserted.
            objCustomers = ValsaVex.Data.Customer.GetObjects(FileName)

            If objCustomers IsNot Nothing Then

                For Each cust As ValsaVex.Data.Customer In objCustomers
                    'Try to create customer with QB format [Customer Name] ([Customer Code])
                    Dim custName As String = String.Empty

                    ' The company name is used when present; otherwise "Name Surname" is trimmed
                    ' and used. Name "Ann", Surname "Lee" and code 42 give "Ann Lee (42)". If all
                    ' three names are empty, the display name becomes " (42)".
                    If cust.CoName.Length > 0 Then
                        If cust.CoName.Length < 25 Then
                            custName = cust.CoName & String.Format(" ({0})", cust.CustomerCode)
                        Else
                            custName = cust.CoName.Substring(0, 25) & String.Format(" ({0})", cust.CustomerCode)
                        End If
                    Else
                        custName = String.Format("{0} {1}", cust.Name, cust.Surname).Trim()

                        If custName.Length < 25 Then
                            custName &= String.Format(" ({0})", cust.CustomerCode)
                        Else
                            custName = custName.Substring(0, 25) & String.Format(" ({0})", cust.CustomerCode)
                        End If
                    End If

                    Dim response As IResponse = Nothing

                    ' An update needs the current ListID and EditSequence, both looked up by
                    ' display name just before the call.
                    If QuickBooksAPI.Customer.Existed(custName) Then
                        Dim listID As String = QuickBooksAPI.Customer.GetListID(custName)
                        Dim editSequence = QuickBooksAPI.Customer.GetEditSequence(custName)

                        response = QuickBooksAPI.Customer.Update(listID, editSequence, cust)
                    Else
                        response = QuickBooksAPI.Customer.Insert(cust)
                    End If

                    ' The null-conditional operators let the message be built even when no
                    ' response came back. The first failure stops the loop, and customers already
                    ' written stay in QuickBooks.
                    If response Is Nothing OrElse response.StatusCode <> 0 Then
                        Throw New QuickBooksException("Error occurred during insert customer. " & vbNewLine _
                              & String.Format("[{0}] {1}", response?.StatusCode, response?.StatusMessage))
                    End If

                Next

            End If

            If Not isIntegrationError Then
                MoveFile(FileName)
            End If
        Catch ex As Exception
            dtCustomerCRPayments = New CustomerCreditPayment
            UpdateStatusMessage(ex.ToString)
            Throw New Exception("Error Occurred during processing of file " & FileName, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Checks the closing date, then the AccountGL setting, then creates missing classes. It then
    ''' sends one journal entry request per transfer in a single batch and deletes the successful
    ''' entries if any fail.
    ''' </summary>
    Public Sub QuickBooksImport_Step5_Transfers(ByVal FileName As String)
        Dim isIntegrationError As Boolean = False

        Dim objTransfers As Transfers = Nothing
        Dim classes As New List(Of String)()

        Try
            objTransfers = CType(ValsaVex.Data.Controllers.GetValsaVexDataObject(FileName, GetType(Transfers)), Transfers)

            'validate transfer date against to closing date [pref]
            Dim closingDate As DateTime = QuickBooksAPI.Preferences.GetAccountingPrefsClosingDate()
            ' Every transfer is checked before anything else is done. The first one dated on or
            ' before a set closing date fails the whole file.
            If objTransfers IsNot Nothing AndAlso objTransfers.TransferCollection IsNot Nothing Then
                For Each trans As ValsaVex.Data.Transfer In objTransfers.TransferCollection
                    If closingDate > Date.MinValue AndAlso closingDate.CompareTo(trans.Date.Date) >= 0 Then
                        Throw New InformationException(String.Format("The Transfer #{0} has a date that is on or before the closing date of the company data file. This transfer will NOT be imported and should be processed manually", trans.ConsNo))
                    End If
                Next
            End If

            ' Checked even when the file held no transfers. In that case an empty message set is
            ' still built and sent.
            If ConfigurationManager.AppSettings("AccountGL") Is Nothing OrElse ConfigurationManager.AppSettings("AccountGL") = String.Empty Then
                Throw New InformationException("Please create the GL account for Journal Entry.  Setting of [AccountGL] is empty within app.config.")
            ElseIf Not QuickBooksAPI.Accounts.Existed(ConfigurationManager.AppSettings("AccountGL")) Then
                Throw New InformationException(String.Format("No GL Account found for [{0}].  Please create this GL Account or change the account setting within app.config.", ConfigurationManager.AppSettings("AccountGL")))
            End If

            If objTransfers IsNot Nothing AndAlso objTransfers.TransferCollection IsNot Nothing Then
                For Each trans As ValsaVex.Data.Transfer In objTransfers.TransferCollection
                    ' Both the source and destination locations must exist as classes. Each
                    ' missing name is queued once.
                    If trans.FromLocation <> String.Empty AndAlso Not classes.Contains(trans.FromLocation) Then
                        If Not QuickBooksAPI.ClassList.Existed(trans.FromLocation) Then
                            classes.Add(trans.FromLocation)
                        End If
                    End If
                    If trans.ToLocation <> String.Empty AndAlso Not classes.Contains(trans.ToLocation) Then
                        If Not QuickBooksAPI.ClassList.Existed(trans.ToLocation) Then
                            classes.Add(trans.ToLocation)
                        End If
                    End If
                Next
            End If

            If classes.Count > 0 Then
                For Each paymentClass As String In classes
                    Dim response As IResponse = QuickBooksAPI.ClassList.Insert(paymentClass)

                    If response.StatusCode <> 0 Then
                        Throw New QuickBooksException("Error occurred during insert class. " & vbNewLine & _
                                                      String.Format("[{0}] {1}", response.StatusCode, response.StatusMessage))
                    End If

                Next
            End If

            'Create message request and append JournalEntryAdd objects to message set
            Dim msgRequest As IMsgSetRequest = QuickBooksAPI.Utility.CreateEmptyMsgSet()

            If objTransfers IsNot Nothing AndAlso objTransfers.TransferCollection IsNot Nothing Then
                For Each trans As ValsaVex.Data.Transfer In objTransfers.TransferCollection
                    ' Transfers map one-to-one to JournalEntryAdd requests in file order.
                    QuickBooksAPI.JournalEntry.BuildJournalEntryAddRq(msgRequest, trans)
                Next
            End If

            Dim exceptionMsgCollector As String = String.Empty

            Dim responseList = QuickBooksAPI.Utility.DoRequests(msgRequest)

            If responseList IsNot Nothing AndAlso responseList.Count > 0 Then
                For i As Integer = 0 To responseList.Count - 1
                    If responseList.GetAt(i).StatusCode <> 0 Then
                        isIntegrationError = True
                        exceptionMsgCollector &= String.Format("[{0}]{1}", responseList.GetAt(i).StatusCode, responseList.GetAt(i).StatusMessage) & vbNewLine
                    End If
                Next
            End If

            ' Only journal entries that succeeded are deleted. Unlike the payment step, no
            ' progress is reported during this rollback.
            If isIntegrationError Then
                'Rollbackd Integration
                For i As Integer = 0 To responseList.Count - 1
                    If responseList.GetAt(i).StatusCode = 0 Then
                        Dim txnId As String = String.Empty
                        Select Case responseList.GetAt(i).Detail.Type.GetAsString()
                            Case "JournalEntryRet"
                                txnId = CType(responseList.GetAt(i).Detail, IJournalEntryRet).TxnID.GetValue()
                                QuickBooksAPI.TxnDel.Deleted(txnId, ENTxnDelType.tdtJournalEntry)
                            Case Else

                        End Select
                    End If
                Next
            End If

            If isIntegrationError = True Then
                Log(exceptionMsgCollector)
                UpdateStatusMessage(exceptionMsgCollector)
                Throw New InformationException("Error occurred during create a journal entry. " & vbNewLine & exceptionMsgCollector)
            End If

            If Not isIntegrationError Then
                MoveFile(FileName)
            End If
        Catch ex As Exception
            dtCustomerCRPayments = New CustomerCreditPayment
            UpdateStatusMessage(ex.ToString)
            Throw New Exception("Error Occurred during processing of file " & FileName, ex)
        End Try

    End Sub

    Public Sub InvokeShowReport()
        ' Me.Invoke runs showReport on the form's UI thread and blocks the caller until it
        ' finishes.
        Dim d As New ShowReportCallBack(AddressOf showReport)
        Me.Invoke(d)

    End Sub

    Public Sub showReport()
        'Creating Custom Credits Report
        If dtCustomerCRPayments.Rows.Count > 0 Then
            Dim dateString As String = DateTime.Now.ToString("dd-MM-yyyy")
            dateString = dateString.Replace("\", "-")

            dtCustomerCRPayments.TableName = "CustomerCredits"
            dtCustomerCRPayments.WriteXml(Configuration.ConfigurationManager.AppSettings("LocalFiles").ToString & "CustomerCredits" & dateString & ".cpx")

            ' The PDF name carries a timestamp down to the second, while the XML file above
            ' carries only the day. Several runs on one day therefore write to the same XML name.
            Form1.ShowReport(dtCustomerCRPayments, Configuration.ConfigurationManager.AppSettings("LocalFiles").ToString & "CustomerCredits_" & String.Format("{0:yyyyMMddHHmmss}", DateTime.Now) & ".pdf")
        End If
    End Sub


    Public Sub ShowErrorOptions(ByVal exMessage As String)

        ' An empty strHelpSite leads to the email prompt. A set one shows the help box on the UI
        ' thread instead.
        If strHelpSite = "" Then
            Dim result As System.Windows.Forms.DialogResult = MessageBox.Show("Integration Failed. Do you want to send Error Report to ValsaVex? ", "Error ", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)

            If result = Windows.Forms.DialogResult.Yes Then
                ' The report is sent when either address setting is filled, always to AdminEmail.
                ' Its body holds the exception text, the last SQL recorded and the whole status
                ' box.
                If Configuration.ConfigurationManager.AppSettings("AdminEmail") <> String.Empty OrElse Configuration.ConfigurationManager.AppSettings("ValsaVexEmail") <> String.Empty Then
                    Me.SendEmail(Configuration.ConfigurationManager.AppSettings("AdminEmail"), "Financial Integration Error: " & Configuration.ConfigurationManager.AppSettings("UserName").ToString, "Integration Error" + ControlChars.CrLf + exMessage + ControlChars.CrLf + strLastErrorSql + ControlChars.CrLf + txtStatusBox.Text, Configuration.ConfigurationManager.AppSettings("EmailCC"), Configuration.ConfigurationManager.AppSettings("EmailBCC"), Configuration.ConfigurationManager.AppSettings("FromEmail"), False)
                End If
            End If
        Else
            Dim d As New ShowErrorCallBack(AddressOf ShowError)
            Me.Invoke(d)
        End If
    End Sub

    Private Sub ShowError()
        Dim err As New ErrorMessageBox()
        err.Show(strHelpSite, strHelpDescription)
        ' Clearing strHelpSite sends the next error back to the email prompt unless something sets
        ' it again.
        strHelpSite = ""
    End Sub

    Public Sub EnableIntegrateButtonInvoke(ByVal status As Boolean)
        ' The Exit menu item and the Integrate button are always enabled or disabled together; the
        ' call is marshalled when made off the UI thread.
        If btnIntegrate.InvokeRequired Then
            Dim d As New EnableDisableIntegrationBtn(AddressOf EnableIntegrateButton)
            Me.Invoke(d, New Object() {status})
        Else
            ExitToolStripMenuItem.Enabled = status
            btnIntegrate.Enabled = status
        End If
    End Sub

    Public Sub EnableIntegrateButton(ByVal status As Boolean)
        ExitToolStripMenuItem.Enabled = status
        btnIntegrate.Enabled = status
    End Sub

    Public Sub MoveFile(ByVal file As String)
        Dim fi As New FileInfo(file)
        ' The target is an "Audit" folder under the file's own directory; the move itself is left
        ' to fileUtility.
        fileUtility.MoveFile(fi.Name, fi.DirectoryName, (fi.DirectoryName + "\Audit"))
    End Sub

    Public Sub UpdateProgressBar(ByVal value As Integer)
        ' The status box's thread stands in for the form's thread. The off-thread path sets the
        ' value without a Refresh. Values outside the bar's Minimum to Maximum range throw an
        ' ArgumentOutOfRangeException.
        If txtStatusBox.InvokeRequired Then
            Dim d As New SetProgressCallback(AddressOf SetProgress)
            Me.Invoke(d, New Object() {value})
        Else
            ProgressBar1.Value = value
            ProgressBar1.Refresh()
        End If
    End Sub

    Private Sub SetProgress(ByVal value As Integer)
        ProgressBar1.Value = value
    End Sub

    Public Sub UpdateStatusMessage(ByVal msg As String)
        ' Each message gets a CRLF appended. Only the marshalled path through SetTxt scrolls to
        ' the end; the direct path refreshes the box but leaves the scroll position.
        If txtStatusBox.InvokeRequired Then
            Dim d As New SetTextCallback(AddressOf SetTxt)
            Me.Invoke(d, New Object() {msg})
        Else
            txtStatusBox.Text &= msg + Chr(13) + Chr(10)
            txtStatusBox.Refresh()
        End If
    End Sub

    Private Sub SetTxt(ByVal msg As String)
        txtStatusBox.Text &= msg + Chr(13) + Chr(10)
        ' Moving the caret to the end before ScrollToCaret keeps the newest message in view.
        txtStatusBox.SelectionStart = txtStatusBox.TextLength
        txtStatusBox.ScrollToCaret()
    End Sub
End Class
