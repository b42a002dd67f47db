' Imports one sales file into QuickBooks as invoices and credit memos, working in place on a Sales
' object loaded from the file. Invoice lines are trimmed and filtered first, then checked against
' the closing date. Missing items are gathered and passed to CheckException, then tax codes and
' totals are set. Missing customers, classes and sales reps are created before every invoice goes
' out in one request batch. customerDict, classList, salesrepList and ItemList are local and fill
' up before anything is inserted. If any invoice or credit memo in the batch fails, the ones that
' succeeded are deleted and the file stays where it is.
Imports System.IO
Imports System.Configuration
Imports WindowsApplication1.QuickBooksAPI
Imports Microsoft.Reporting.WinForms
Imports WindowsApplication1.ValsaVex.Data
Imports WindowsApplication1.ValsaVex.Data.Common

Partial Public Class Download
    Inherits System.Windows.Forms.Form

#Region "Class Variables"

#End Region

#Region "Quickbooks Integration"

    ''' <summary>
    ''' Runs as a strict pipeline over salesData, and each stage depends on the fields set by the
    ''' one before it. The file is moved only when the whole run succeeds. Any exception, raised
    ''' here or deeper, comes out wrapped in one that names the file.
    ''' </summary>
    Public Sub QuickBooksImport_Step2_CustomerInvoice(ByVal FileName As String)
        Dim ImportError As Boolean = False
        Dim concatenate As String
        Dim returnMessage As String = String.Empty
        Dim ItemList As New ArrayList()
        Dim classList As New List(Of String)
        Dim salesrepList As New List(Of String)
        Dim salesData As Sales = Nothing
        ' Keyed by CustomerCode, so a customer used on many invoices is inserted once.
        Dim customerDict As New Dictionary(Of String, ValsaVex.Data.Customer)

        Try
            ' Deserializes the file into a Sales object. Every later block checks for Nothing, so
            ' a file that yields no object just reaches the move step.
            salesData = ValsaVex.Data.Controllers.GetValsaVexDataObject(FileName, GetType(Sales))

            If Not (salesData Is Nothing) Then
                If salesData.InvoiceCollection IsNot Nothing Then
                    ' Only carrier files keep their commission, bonus, add/ded and rebate amounts.
                    ' In every other file these four are cleared, so only the
                    ' InvoiceAmtsCollection lines are left.
                    If FileName.ToUpper.Contains("SALES_CARRIER") Then
                        ' dont remove all the co
                    Else
                        For Each iv As Invoice In salesData.InvoiceCollection
                            iv.CommissionAmts = Nothing
                            iv.BonusAmts = Nothing
                            iv.AddDedAmts = Nothing
                            iv.RebateAmts = Nothing
                        Next
                    End If

                End If

            End If

            If Not (salesData Is Nothing) Then
                If salesData.InvoiceCollection IsNot Nothing Then
                    Dim IVlist As New List(Of Invoice)
                    For Each iv As Invoice In salesData.InvoiceCollection
                        ' An invoice is kept when it has at least one of the five amount groups.
                        ' In a non-carrier file the other four were just cleared, so an invoice
                        ' with no InvoiceAmtsCollection is dropped.
                        If iv.InvoiceAmtsCollection Is Nothing AndAlso iv.RebateAmts Is Nothing AndAlso iv.AddDedAmts Is Nothing AndAlso iv.BonusAmts Is Nothing AndAlso iv.CommissionAmts Is Nothing Then
                        Else
                            IVlist.Add(iv)

                        End If
                    Next

                    ' When no invoice survives, the collection becomes Nothing rather than an
                    ' empty array, and the IsNot Nothing guards below skip every later stage.
                    salesData.InvoiceCollection = Nothing
                    If IVlist.Count > 0 Then
                        salesData.InvoiceCollection = IVlist.ToArray
                    End If
                End If
            End If

            If Not (salesData Is Nothing) Then
                If salesData.InvoiceCollection IsNot Nothing Then
                    ' A result of Date.MinValue is treated as no closing date set, so the check
                    ' below is skipped for it.
                    Dim closingdate As Date = QuickBooksAPI.Preferences.GetAccountingPrefsClosingDate
                    For Each iv As Invoice In salesData.InvoiceCollection
                        ' CompareTo compares the closing date with the sale's day, so this fires
                        ' when the sale is dated on or before a set closing date. One early invoice
                        ' aborts the whole file before any customer, class or rep is created.
                        If closingdate > Date.MinValue AndAlso closingdate.CompareTo(iv.SaleDate.Date) >= 0 Then
                            Throw New InformationException(String.Format("Invoice #{0} has a date that is on or before the closing date of the company data file. This invoice will NOT be imported and should be processed manually", iv.Invoiceno))
                        End If
                    Next
                End If
            End If
            
            If Not (salesData Is Nothing) Then
                If salesData.InvoiceCollection IsNot Nothing Then
                    For Each iv As Invoice In salesData.InvoiceCollection

                        If Not (iv.InvoiceAmtsCollection Is Nothing) Then
                            For Each ia As InvoiceAmts In iv.InvoiceAmtsCollection
                                ' Each line starts from the default misc stock code. A blank
                                ' ItemCode is overwritten with the default, so the tax lookup and
                                ' the request building later see the same code. For example, if
                                ' ItemCode is blank and paramMiscStock is "X", ItemCode becomes
                                ' "X" and "X" is checked.
                                concatenate = paramMiscStock
                                If ia.ItemCode <> String.Empty Then
                                    concatenate = ia.ItemCode
                                Else
                                    ia.ItemCode = concatenate
                                End If
                                ' When both the line's code and the default are empty, there is
                                ' nothing to look up, and the line passes unchecked.
                                If concatenate <> String.Empty Then
                                    ' ItemList holds each missing code once. This also avoids
                                    ' repeating the Existed lookup for a code already found
                                    ' missing.
                                    If Not ItemList.Contains(concatenate) Then
                                        If Not QuickBooksAPI.Items.Existed(concatenate) Then
                                            ItemList.Add(concatenate)
                                        End If
                                    End If
                                End If
                            Next
                            
                        End If

                        ' Same rule for the single rebate line, defaulting to paramRebateItem. Its
                        ' blank ItemCode is filled in the same way.
                        If Not (iv.RebateAmts Is Nothing) Then
                            concatenate = paramRebateItem
                            If iv.RebateAmts.ItemCode <> String.Empty Then
                                concatenate = iv.RebateAmts.ItemCode
                            Else
                                iv.RebateAmts.ItemCode = concatenate
                            End If
                            If concatenate <> String.Empty Then
                                If Not ItemList.Contains(concatenate) Then
                                    If Not QuickBooksAPI.Items.Existed(concatenate) Then
                                        ItemList.Add(concatenate)
                                    End If
                                End If
                            End If
                        End If


                        ' Same rule for the commission line, defaulting to paramCommissionItem.
                        If Not (iv.CommissionAmts Is Nothing) Then
                            concatenate = paramCommissionItem
                            If iv.CommissionAmts.ItemCode <> String.Empty Then
                                concatenate = iv.CommissionAmts.ItemCode
                            Else
                                iv.CommissionAmts.ItemCode = concatenate
                            End If
                            If concatenate <> String.Empty Then
                                If Not ItemList.Contains(concatenate) Then
                                    If Not QuickBooksAPI.Items.Existed(concatenate) Then
                                        ItemList.Add(concatenate)
                                    End If
                                End If
                            End If
                        End If

                        ' Same rule for the add/deduct line, defaulting to paramAddDeDItem.
                        If Not (iv.AddDedAmts Is Nothing) Then
                            concatenate = paramAddDeDItem
                            If iv.AddDedAmts.ItemCode <> String.Empty Then
                                concatenate = iv.AddDedAmts.ItemCode
                            Else
                                iv.AddDedAmts.ItemCode = concatenate
                            End If
                            If concatenate <> String.Empty Then
                                If Not ItemList.Contains(concatenate) Then
                                    If Not QuickBooksAPI.Items.Existed(concatenate) Then
                                        ItemList.Add(concatenate)
                                    End If
                                End If
                            End If
                        End If

                        ' Same rule for the bonus line, defaulting to paramBonusItem.
                        If Not (iv.BonusAmts Is Nothing) Then
                            concatenate = paramBonusItem
                            If iv.BonusAmts.ItemCode <> String.Empty Then
                                concatenate = iv.BonusAmts.ItemCode
                            Else
                                iv.BonusAmts.ItemCode = concatenate
                            End If
                            If concatenate <> String.Empty Then
                                If Not ItemList.Contains(concatenate) Then
                                    If Not QuickBooksAPI.Items.Existed(concatenate) Then
                                        ItemList.Add(concatenate)
                                    End If
                                End If
                            End If
                        End If

                    Next

                    ' Called once, after every invoice has been scanned, with all missing codes
                    ' together. It comes before any tax lookup or customer, class or rep is
                    ' created.
                    CheckException(ItemList)
                End If

            End If


            If Not (salesData Is Nothing) Then
                If salesData.InvoiceCollection IsNot Nothing Then
                    For Each iv As Invoice In salesData.InvoiceCollection
                        ' Sums SalesSubtotal over every line the invoice still has. The sign of
                        ' the sum later picks invoice or credit memo. For example, lines of 100
                        ' and -30 with a rebate of -80 give -10, so the invoice goes out as a
                        ' credit memo.
                        Dim totalSale As Decimal = CDec(0.0)
                        If iv.InvoiceAmtsCollection IsNot Nothing Then
                            For Each ia As InvoiceAmts In iv.InvoiceAmtsCollection
                                ' The GST-based tax code is only a fallback. Whenever a code is
                                ' known, it is replaced by the item's own tax code. Blank codes
                                ' were filled with the defaults earlier, so the fallback survives
                                ' only when both the code and the default are empty.
                                If ia.SalesGST <> CDec(0.0) Then
                                    ia.TaxCode = paramDefaultTax
                                Else
                                    ia.TaxCode = paramDefaultTaxFree
                                End If
                                concatenate = paramMiscStock
                                If ia.ItemCode <> String.Empty Then
                                    concatenate = ia.ItemCode
                                End If
                                If concatenate <> String.Empty Then
                                    ia.TaxCode = QuickBooksAPI.Items.GetItemsTaxCode(concatenate)
                                End If
                                totalSale += ia.SalesSubtotal
                            Next
                        End If

                        ' Rebate, commission, add/deduct and bonus lines follow the same tax rule
                        ' and add their subtotals to the same total.
                        If iv.RebateAmts IsNot Nothing Then
                            If iv.RebateAmts.SalesGST <> CDec(0.0) Then
                                iv.RebateAmts.TaxCode = paramDefaultTax
                            Else
                                iv.RebateAmts.TaxCode = paramDefaultTaxFree
                            End If
                            concatenate = paramRebateItem
                            If iv.RebateAmts.ItemCode <> String.Empty Then
                                concatenate = iv.RebateAmts.ItemCode
                            End If
                            If concatenate <> String.Empty Then
                                iv.RebateAmts.TaxCode = QuickBooksAPI.Items.GetItemsTaxCode(concatenate)
                            End If
                            totalSale += iv.RebateAmts.SalesSubtotal
                        End If
                        If iv.CommissionAmts IsNot Nothing Then
                            If iv.CommissionAmts.SalesGST <> CDec(0.0) Then
                                iv.CommissionAmts.TaxCode = paramDefaultTax
                            Else
                                iv.CommissionAmts.TaxCode = paramDefaultTaxFree
                            End If
                            concatenate = paramCommissionItem
                            If iv.CommissionAmts.ItemCode <> String.Empty Then
                                concatenate = iv.CommissionAmts.ItemCode
                            End If
                            If concatenate <> String.Empty Then
                                iv.CommissionAmts.TaxCode = QuickBooksAPI.Items.GetItemsTaxCode(concatenate)
                            End If
                            totalSale += iv.CommissionAmts.SalesSubtotal
                        End If
                        If iv.AddDedAmts IsNot Nothing Then
                            If iv.AddDedAmts.SalesGST <> CDec(0.0) Then
                                iv.AddDedAmts.TaxCode = paramDefaultTax
                            Else
                                iv.AddDedAmts.TaxCode = paramDefaultTaxFree
                            End If
                            concatenate = paramAddDeDItem
                            If iv.AddDedAmts.ItemCode <> String.Empty Then
                                concatenate = iv.AddDedAmts.ItemCode
                            End If
                            If concatenate <> String.Empty Then
                                iv.AddDedAmts.TaxCode = QuickBooksAPI.Items.GetItemsTaxCode(concatenate)
                            End If
                            totalSale += iv.AddDedAmts.SalesSubtotal
                        End If
                        If iv.BonusAmts IsNot Nothing Then
                            If iv.BonusAmts.SalesGST <> CDec(0.0) Then
                                iv.BonusAmts.TaxCode = paramDefaultTax
                            Else
                                iv.BonusAmts.TaxCode = paramDefaultTaxFree
                            End If
                            concatenate = paramBonusItem
                            If iv.BonusAmts.ItemCode <> String.Empty Then
                                concatenate = iv.BonusAmts.ItemCode
                            End If
                            If concatenate <> String.Empty Then
                                iv.BonusAmts.TaxCode = QuickBooksAPI.Items.GetItemsTaxCode(concatenate)
                            End If
                            totalSale += iv.BonusAmts.SalesSubtotal
                        End If

                        ' Stored on the invoice because the request-building loop reads it to
                        ' choose between invoice and credit memo.
                        iv.TotalSale = totalSale
                    Next


                    For Each iv As Invoice In salesData.InvoiceCollection
                        If iv.Customer IsNot Nothing Then
                            ' For cash sales, the CoName is replaced by the configured
                            ' paramCashSale name, or by "Cash Sales" when that setting is empty.
                            ' That name is the one checked for existence.
                            If iv.Customer.CustomerCode = "0" Then ' this client, cash sales are store in name file.
                                If ConfigurationManager.AppSettings("paramCashSale") <> String.Empty Then
                                    iv.Customer.CoName = ConfigurationManager.AppSettings("paramCashSale")
                                    If Not QuickBooksAPI.Customer.Existed(ConfigurationManager.AppSettings("paramCashSale")) Then
                                        ' The ContainsKey guard stops Dictionary.Add from throwing
                                        ' when several cash-sale invoices share code "0".
                                        If Not customerDict.ContainsKey(iv.Customer.CustomerCode) Then
                                            customerDict.Add(iv.Customer.CustomerCode, iv.Customer)
                                        End If
                                    End If
                                Else
                                    iv.Customer.CoName = "Cash Sales"
                                    If Not QuickBooksAPI.Customer.Existed("Cash Sales") Then
                                        If Not customerDict.ContainsKey(iv.Customer.CustomerCode) Then
                                            customerDict.Add(iv.Customer.CustomerCode, iv.Customer)
                                        End If
                                    End If
                                End If
                            Else
                                ' Builds the lookup name from CoName, or from "Name Surname" when
                                ' CoName is empty, cut to 25 characters with " (code)" appended.
                                ' For example, a 30-character CoName with code 123 becomes its
                                ' first 25 characters plus " (123)". The name is only used for the
                                ' existence check, and the Customer object itself is what gets
                                ' inserted.
                                concatenate = String.Empty
                                If iv.Customer.CoName.Length > 0 Then
                                    If iv.Customer.CoName.Length < 25 Then
                                        concatenate = iv.Customer.CoName & String.Format(" ({0})", iv.Customer.CustomerCode)
                                    Else
                                        concatenate = iv.Customer.CoName.Substring(0, 25) & String.Format(" ({0})", iv.Customer.CustomerCode)
                                    End If
                                Else
                                    concatenate = String.Format("{0} {1}", iv.Customer.Name, iv.Customer.Surname).Trim
                                    If concatenate.Length < 25 Then
                                        concatenate = concatenate & String.Format(" ({0})", iv.Customer.CustomerCode)
                                    Else
                                        concatenate = concatenate.Substring(0, 25) & String.Format(" ({0})", iv.Customer.CustomerCode)
                                    End If
                                End If
                                If Not QuickBooksAPI.Customer.Existed(concatenate) Then
                                    If Not customerDict.ContainsKey(iv.Customer.CustomerCode) Then
                                        customerDict.Add(iv.Customer.CustomerCode, iv.Customer)
                                    End If
                                End If
                            End If
                        End If
                       
                        ' Each distinct SaleLocation missing from the QuickBooks class list is
                        ' collected once for insertion.
                        If iv.SaleLocation <> String.Empty Then
                            If Not QuickBooksAPI.ClassList.Existed(iv.SaleLocation) Then
                                If Not classList.Contains(iv.SaleLocation) Then
                                    classList.Add(iv.SaleLocation)
                                End If
                            End If
                        End If

                        ' A rep that already exists gets its SalesRepID right away. A missing rep
                        ' is collected here and gets its ID after it is inserted below.
                        If iv.SalesRep <> String.Empty Then
                            If Not QuickBooksAPI.SalesRep.Existed(iv.SalesRep) Then
                                If Not salesrepList.Contains(iv.SalesRep) Then
                                    salesrepList.Add(iv.SalesRep)
                                End If
                            Else
                                iv.SalesRepID = QuickBooksAPI.SalesRep.GetListID(iv.SalesRep)
                            End If
                        End If
                    Next
                End If
            End If

            ' The first customer insert with a nonzero status throws. That stops the run before
            ' classes, reps or invoices are sent, and customers already inserted are kept.
            If customerDict.Count > 0 Then
                For Each key As String In customerDict.Keys
                    Dim respx As Interop.QBFC8.IResponse
                    respx = QuickBooksAPI.Customer.Insert(customerDict(key))
                    If respx.StatusCode <> 0 Then
                        Throw New QuickBooksException("Error occurred during insert customer. " & vbNewLine & _
                                            String.Format("[{0}] {1}", respx.StatusCode, respx.StatusMessage))
                    End If
                Next
            End If

            ' Class inserts follow the same rule: the first failure throws before reps and
            ' invoices are handled.
            If classList.Count > 0 Then
                For Each prefClass As String In classList
                    Dim resp As Interop.QBFC8.IResponse
                    resp = QuickBooksAPI.ClassList.Insert(prefClass)
                    If resp.StatusCode <> 0 Then
                        Throw New QuickBooksException("Error occurred during insert class. " & vbNewLine & _
                                            String.Format("[{0}] {1}", resp.StatusCode, resp.StatusMessage))
                    End If
                Next

            End If

           
            ' Maps each missing rep name to an employee ListID, creating the employee when none is
            ' found. If that employee can be neither found nor created, the rep is left out of
            ' srepDict and no sales rep is inserted for it. salesrepList holds distinct names, so
            ' Add never sees a duplicate key.
            Dim srepDict As New Dictionary(Of String, String)
            Dim listId As String
            If salesrepList.Count > 0 Then
                listId = String.Empty
                For Each allrep As String In salesrepList
                    listId = QuickBooksAPI.Employee.GetListID(allrep)
                    If listId = String.Empty Then
                        Dim respemployee As Interop.QBFC8.IResponse = QuickBooksAPI.Employee.Insert(allrep)
                        If respemployee.StatusCode = 0 Then
                            listId = DirectCast(respemployee.Detail, Interop.QBFC8.IEmployeeRet).ListID.GetValue
                        End If
                    End If

                    If listId <> String.Empty Then
                        srepDict.Add(allrep, listId)
                    End If
                Next

                ' Each sales rep is inserted against its employee ListID. On success, every
                ' invoice with that rep name gets the new ListID. A failed insert is not raised,
                ' and those invoices get no SalesRepID here.
                For Each sr As String In srepDict.Keys
                    Dim respsrep As Interop.QBFC8.IResponse = QuickBooksAPI.SalesRep.Insert(srepDict(sr), sr)
                    If respsrep.StatusCode = 0 Then
                        For Each iv In salesData.InvoiceCollection
                            If iv.SalesRep = sr Then
                                iv.SalesRepID = DirectCast(respsrep.Detail, Interop.QBFC8.ISalesRepRet).ListID.GetValue
                            End If
                        Next
                    End If
                Next
            End If
            ' All invoices go into one message set and are sent with a single DoRequests call.
            ' This lets every response be checked together afterwards.
            Dim Msgset As Interop.QBFC8.IMsgSetRequest
            If Not (salesData Is Nothing) Then
                If (salesData.InvoiceCollection IsNot Nothing) AndAlso (salesData.InvoiceCollection.Length > 0) Then
                    Msgset = QuickBooksAPI.Utility.CreateEmptyMsgSet
                    For Each iv As Invoice In salesData.InvoiceCollection
                        ' An invoice whose total is exactly zero matches neither branch and is
                        ' left out of the batch with no message.
                        If iv.TotalSale > 0 Then
                            QuickBooksAPI.Invoice.BuildInvoiceAddRq(Msgset, iv)
                        ElseIf iv.TotalSale < 0 Then
                            QuickBooksAPI.CreditMemo.BuildCreditMemoAddRq(Msgset, iv)
                        End If
                    Next
                    returnMessage = String.Empty
                    ' Collects every nonzero status with its message into returnMessage and marks
                    ' the import as failed. Successful responses are left for the rollback below.
                    Dim responseList As Interop.QBFC8.IResponseList = QuickBooksAPI.Utility.DoRequests(Msgset)
                    If responseList IsNot Nothing AndAlso responseList.Count > 0 Then
                        For x As Integer = 0 To responseList.Count - 1
                            If responseList.GetAt(x).StatusCode <> 0 Then
                                ImportError = True
                                returnMessage &= String.Format("[{0}]{1}", responseList.GetAt(x).StatusCode, responseList.GetAt(x).StatusMessage) & vbNewLine
                            End If
                        Next
                    End If

                    ' Undoes a partial import. Each response that succeeded is deleted by its
                    ' TxnID, as an invoice or a credit memo according to its Detail type. The
                    ' combined error text is then logged, shown and thrown.
                    If ImportError Then
                        For i As Integer = 0 To responseList.Count - 1
                            If responseList.GetAt(i).StatusCode = 0 Then
                                Dim transactionId As String = String.Empty
                                Select Case responseList.GetAt(i).Detail.Type.GetAsString
                                    Case "InvoiceRet"
                                        transactionId = DirectCast(responseList.GetAt(i).Detail, Interop.QBFC8.IInvoiceRet).TxnID.GetValue
                                        QuickBooksAPI.TxnDel.Deleted(transactionId, Interop.QBFC8.ENTxnDelType.tdtInvoice)
                                    Case "CreditMemoRet"
                                        transactionId = DirectCast(responseList.GetAt(i).Detail, Interop.QBFC8.ICreditMemoRet).TxnID.GetValue
                                        QuickBooksAPI.TxnDel.Deleted(transactionId, Interop.QBFC8.ENTxnDelType.tdtCreditMemo)
                                End Select
                            End If
                        Next
                        Log(returnMessage)
                        UpdateStatusMessage(returnMessage)
                        Throw New InformationException("Error occurred during create a invoice. " & vbNewLine & returnMessage)
                    End If
                End If
            End If

            ' Reached only when the batch raised no error, so a file whose import failed stays in
            ' place.
            If ImportError = False Then
                MoveFile(FileName)
            End If

        Catch ex As Exception
            ' Every exception, including the InformationException and QuickBooksException raised
            ' above, is shown in full. It is then rethrown wrapped with the file name, and the
            ' original is kept as the inner exception.
            UpdateStatusMessage(ex.ToString)
            Throw New Exception("Error Occurred during processing of file " & FileName, ex)
        End Try
    End Sub

#End Region

End Class
