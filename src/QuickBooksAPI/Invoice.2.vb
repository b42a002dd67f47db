' Turns an application invoice into a QuickBooks invoice-add request, and looks up an existing
' QuickBooks invoice by its reference number. BuildInvoiceAddRq only appends to a message set that
' the caller supplies and sends. Load creates its own message set through Utility.sessionManager,
' runs it and returns the first match. Every line item is built the same way, whether it comes
' from the amounts collection or from one of the four optional single amounts: item name,
' description, a signed quantity with a non-negative rate, the sale location as class, and an
' optional tax code.
Imports WindowsApplication1.ValsaVex.Data
Imports Interop.QBFC8
Imports System.Configuration

Namespace QuickBooksAPI
    Public Class Invoice
        ''' <summary>
        ''' Fills the header first: customer, class, AR account, dates, reference, PO, terms and
        ''' sales rep. It then appends one line per InvoiceAmts entry, followed by commission,
        ''' rebate, bonus and add/deduct lines in that fixed order.
        ''' </summary>
        Public Shared Sub BuildInvoiceAddRq(ByVal requestMsgSet As IMsgSetRequest, ByVal _invoice As ValsaVex.Data.Invoice)
            Dim invoiceAddRq As IInvoiceAdd = requestMsgSet.AppendInvoiceAddRq()
            Dim CustomerName As String = String.Empty

            ' Customer code "0" uses the company name unchanged. Otherwise the name is the company
            ' name, or the person's trimmed first and last name when the company name is empty.
            ' That name is cut to at most 25 characters and given the code in brackets, so company
            ' "Acme Pty Ltd" with code 123 becomes "Acme Pty Ltd (123)". The result is set as a
            ' full-name reference, so it must match an existing customer's full name.
            If _invoice.Customer.CustomerCode = "0" Then
                CustomerName = _invoice.Customer.CoName
            Else
                If _invoice.Customer.CoName.Length > 0 Then
                    If _invoice.Customer.CoName.Length < 25 Then
                        CustomerName = _invoice.Customer.CoName & String.Format(" ({0})", _invoice.Customer.CustomerCode)
                    Else
                        ' A name of 25 or more characters keeps only its first 25 before the code
                        ' suffix, so a name of exactly 25 is kept whole.
                        CustomerName = _invoice.Customer.CoName.Substring(0, 25) & String.Format(" ({0})", _invoice.Customer.CustomerCode)
                    End If
                Else
                    ' Trim removes the stray space left when either the first name or the last
                    ' name is empty.
                    CustomerName = String.Format("{0} {1}", _invoice.Customer.Name, _invoice.Customer.Surname).Trim()

                    If CustomerName.Length < 25 Then
                        CustomerName += String.Format(" ({0})", _invoice.Customer.CustomerCode)
                    Else
                        CustomerName = CustomerName.Substring(0, 25) + String.Format(" ({0})", _invoice.Customer.CustomerCode)
                    End If
                End If
            End If
            invoiceAddRq.CustomerRef.FullName.SetValue(CustomerName)

            invoiceAddRq.ClassRef.FullName.SetValue(_invoice.SaleLocation)
            ' The AR account is sent only when the AccountsReceivable setting exists and is
            ' non-empty; otherwise the field is left out and QuickBooks chooses.
            If ConfigurationManager.AppSettings("AccountsReceivable") IsNot Nothing _
                AndAlso ConfigurationManager.AppSettings("AccountsReceivable") <> String.Empty Then
                invoiceAddRq.ARAccountRef.FullName.SetValue(ConfigurationManager.AppSettings("AccountsReceivable"))
            End If
            invoiceAddRq.TxnDate.SetValue(_invoice.SaleDate)
            invoiceAddRq.RefNumber.SetValue(_invoice.Invoiceno)
            invoiceAddRq.IsPending.SetValue(False)
            invoiceAddRq.PONumber.SetValue(_invoice.OrderNo)
            ' Default terms follow the same optional-setting pattern, using paramDefaultTerms_QB.
            If ConfigurationManager.AppSettings("paramDefaultTerms_QB") IsNot Nothing _
                AndAlso ConfigurationManager.AppSettings("paramDefaultTerms_QB") <> String.Empty Then
                invoiceAddRq.TermsRef.FullName.SetValue(ConfigurationManager.AppSettings("paramDefaultTerms_QB"))
            End If
            ' Due date and ship date are both set to the sale date.
            invoiceAddRq.DueDate.SetValue(_invoice.SaleDate)
            ' The sales rep is referenced by ListID rather than by name, and is left off when the
            ' ID is empty.
            If _invoice.SalesRepID <> String.Empty Then
                invoiceAddRq.SalesRepRef.ListID.SetValue(_invoice.SalesRepID)
            End If
            invoiceAddRq.ShipDate.SetValue(_invoice.SaleDate)
            invoiceAddRq.IsToBePrinted.SetValue(False)

            Dim invoiceLineAdd As IORInvoiceLineAdd
            ' A collection that is Nothing or empty produces no item lines, and the optional
            ' amounts below are still added.
            If _invoice.InvoiceAmtsCollection IsNot Nothing AndAlso _invoice.InvoiceAmtsCollection.Length > 0 Then
                For Each _invoiceAmts As ValsaVex.Data.InvoiceAmts In _invoice.InvoiceAmtsCollection
                    invoiceLineAdd = invoiceAddRq.ORInvoiceLineAddList.Append()
                    invoiceLineAdd.InvoiceLineAdd.ItemRef.FullName.SetValue(_invoiceAmts.ItemCode)
                    invoiceLineAdd.InvoiceLineAdd.Desc.SetValue(_invoiceAmts.ItemDescription)
                    ' The sign goes on the quantity so the rate never goes negative. A subtotal of
                    ' 150 gives quantity 1 at rate 150, while -40 gives quantity -1 at rate 40, a
                    ' line total of -40. A zero subtotal falls into the else branch and gives
                    ' quantity -1 at rate 0.
                    If _invoiceAmts.SalesSubtotal > 0 Then
                        invoiceLineAdd.InvoiceLineAdd.Quantity.SetValue(1)
                        invoiceLineAdd.InvoiceLineAdd.ORRatePriceLevel.Rate.SetValue(_invoiceAmts.SalesSubtotal)
                    Else
                        invoiceLineAdd.InvoiceLineAdd.Quantity.SetValue(-1)
                        invoiceLineAdd.InvoiceLineAdd.ORRatePriceLevel.Rate.SetValue(_invoiceAmts.SalesSubtotal * -1)
                    End If

                    invoiceLineAdd.InvoiceLineAdd.ClassRef.FullName.SetValue(_invoice.SaleLocation)
                    If _invoiceAmts.TaxCode <> String.Empty Then
                        invoiceLineAdd.InvoiceLineAdd.SalesTaxCodeRef.FullName.SetValue(_invoiceAmts.TaxCode)
                    End If
                Next
            End If
            ' Commission, rebate, bonus and add/deduct each repeat the per-line logic above for
            ' one optional amount, and each is skipped when Nothing. Any change to how lines are
            ' built must be made in all five places.
            If Not _invoice.CommissionAmts Is Nothing Then
                invoiceLineAdd = invoiceAddRq.ORInvoiceLineAddList.Append()
                invoiceLineAdd.InvoiceLineAdd.ItemRef.FullName.SetValue(_invoice.CommissionAmts.ItemCode)
                invoiceLineAdd.InvoiceLineAdd.Desc.SetValue(_invoice.CommissionAmts.ItemDescription)
                If _invoice.CommissionAmts.SalesSubtotal > 0 Then
                    invoiceLineAdd.InvoiceLineAdd.Quantity.SetValue(1)
                    invoiceLineAdd.InvoiceLineAdd.ORRatePriceLevel.Rate.SetValue(_invoice.CommissionAmts.SalesSubtotal)
                Else
                    invoiceLineAdd.InvoiceLineAdd.Quantity.SetValue(-1)
                    invoiceLineAdd.InvoiceLineAdd.ORRatePriceLevel.Rate.SetValue(_invoice.CommissionAmts.SalesSubtotal * -1)
                End If
                invoiceLineAdd.InvoiceLineAdd.ClassRef.FullName.SetValue(_invoice.SaleLocation)
                If _invoice.CommissionAmts.TaxCode <> String.Empty Then
                    invoiceLineAdd.InvoiceLineAdd.SalesTaxCodeRef.FullName.SetValue(_invoice.CommissionAmts.TaxCode)
                End If
            End If

            If Not _invoice.RebateAmts Is Nothing Then
                invoiceLineAdd = invoiceAddRq.ORInvoiceLineAddList.Append()
                invoiceLineAdd.InvoiceLineAdd.ItemRef.FullName.SetValue(_invoice.RebateAmts.ItemCode)
                invoiceLineAdd.InvoiceLineAdd.Desc.SetValue(_invoice.RebateAmts.ItemDescription)
                If _invoice.RebateAmts.SalesSubtotal > 0 Then
                    invoiceLineAdd.InvoiceLineAdd.Quantity.SetValue(1)
                    invoiceLineAdd.InvoiceLineAdd.ORRatePriceLevel.Rate.SetValue(_invoice.RebateAmts.SalesSubtotal)
                Else
                    invoiceLineAdd.InvoiceLineAdd.Quantity.SetValue(-1)
                    invoiceLineAdd.InvoiceLineAdd.ORRatePriceLevel.Rate.SetValue(_invoice.RebateAmts.SalesSubtotal * -1)
                End If
                invoiceLineAdd.InvoiceLineAdd.ClassRef.FullName.SetValue(_invoice.SaleLocation)
                If _invoice.RebateAmts.TaxCode <> String.Empty Then
                    invoiceLineAdd.InvoiceLineAdd.SalesTaxCodeRef.FullName.SetValue(_invoice.RebateAmts.TaxCode)
                End If
            End If
            If Not _invoice.BonusAmts Is Nothing Then
                invoiceLineAdd = invoiceAddRq.ORInvoiceLineAddList.Append()
                invoiceLineAdd.InvoiceLineAdd.ItemRef.FullName.SetValue(_invoice.BonusAmts.ItemCode)
                invoiceLineAdd.InvoiceLineAdd.Desc.SetValue(_invoice.BonusAmts.ItemDescription)
                If _invoice.BonusAmts.SalesSubtotal > 0 Then
                    invoiceLineAdd.InvoiceLineAdd.Quantity.SetValue(1)
                    invoiceLineAdd.InvoiceLineAdd.ORRatePriceLevel.Rate.SetValue(_invoice.BonusAmts.SalesSubtotal)
                Else
                    invoiceLineAdd.InvoiceLineAdd.Quantity.SetValue(-1)
                    invoiceLineAdd.InvoiceLineAdd.ORRatePriceLevel.Rate.SetValue(_invoice.BonusAmts.SalesSubtotal * -1)
                End If
                invoiceLineAdd.InvoiceLineAdd.ClassRef.FullName.SetValue(_invoice.SaleLocation)
                If _invoice.BonusAmts.TaxCode <> String.Empty Then
                    invoiceLineAdd.InvoiceLineAdd.SalesTaxCodeRef.FullName.SetValue(_invoice.BonusAmts.TaxCode)
                End If
            End If

            If Not _invoice.AddDedAmts Is Nothing Then
                invoiceLineAdd = invoiceAddRq.ORInvoiceLineAddList.Append()
                invoiceLineAdd.InvoiceLineAdd.ItemRef.FullName.SetValue(_invoice.AddDedAmts.ItemCode)
                invoiceLineAdd.InvoiceLineAdd.Desc.SetValue(_invoice.AddDedAmts.ItemDescription)
                If _invoice.AddDedAmts.SalesSubtotal > 0 Then
                    invoiceLineAdd.InvoiceLineAdd.Quantity.SetValue(1)
                    invoiceLineAdd.InvoiceLineAdd.ORRatePriceLevel.Rate.SetValue(_invoice.AddDedAmts.SalesSubtotal)
                Else
                    invoiceLineAdd.InvoiceLineAdd.Quantity.SetValue(-1)
                    invoiceLineAdd.InvoiceLineAdd.ORRatePriceLevel.Rate.SetValue(_invoice.AddDedAmts.SalesSubtotal * -1)
                End If
                invoiceLineAdd.InvoiceLineAdd.ClassRef.FullName.SetValue(_invoice.SaleLocation)
                If _invoice.AddDedAmts.TaxCode <> String.Empty Then
                    invoiceLineAdd.InvoiceLineAdd.SalesTaxCodeRef.FullName.SetValue(_invoice.AddDedAmts.TaxCode)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns the first invoice whose RefNumber matches, or Nothing when the first response
        ''' carries no detail. Any exception raised while building or sending the request is wrapped
        ''' in a QuickBooksException that keeps the original as its inner exception.
        ''' </summary>
        Public Shared Function Load(ByVal RefNumber As String) As IInvoiceRet
            Dim result As IInvoiceRet = Nothing
            Try
                ' Targets the Australian edition at qbXML 6.1. roeContinue lets QuickBooks keep
                ' processing the set after a failed request instead of stopping.
                Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
                requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue
                BuildInvoiceQueryRq(requestMsgSet, RefNumber)
                Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)
                If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 AndAlso responseMsgSet.ResponseList.GetAt(0).Detail IsNot Nothing Then
                    ' A query's detail is a list; only its first entry is returned, even if
                    ' several invoices share the reference number.
                    result = DirectCast(responseMsgSet.ResponseList.GetAt(0).Detail, IInvoiceRetList).GetAt(0)
                End If
            Catch qbEx As Exception
                Throw New QuickBooksException("Error occurred during loading invoice. " + vbCrLf + qbEx.Message, qbEx)
            End Try
            Return result
        End Function

        Private Shared Sub BuildInvoiceQueryRq(ByVal requestMsgSet As IMsgSetRequest, ByVal RefNumber As String)
            Dim invoiceQuery As IInvoiceQuery = requestMsgSet.AppendInvoiceQueryRq()
            ' Filters by reference number alone, with no date or status filter.
            invoiceQuery.ORInvoiceQuery.RefNumberList.Add(RefNumber)
        End Sub
    End Class
End Namespace
