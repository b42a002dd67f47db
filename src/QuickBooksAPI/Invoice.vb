' Turns the application's invoice record into a QuickBooks invoice-add request, and looks up an
' existing QuickBooks invoice by its reference number. BuildInvoiceAddRq only appends to a request
' set that the caller owns, and nothing is sent until the caller passes that set on. Load builds
' its own single-request set through the shared sessionManager, sends it, and returns the first
' matching invoice or Nothing. Any failure inside Load reaches the caller as a QuickBooksException
' that wraps the original exception.
Imports System.Configuration
Imports Interop.QBFC8

Namespace QuickBooksAPI
Public Class Invoice
    ''' <summary>
    ''' Fills a new invoice-add request with the header fields first. It then adds one line per
    ''' InvoiceAmtsCollection entry, then at most one line each for the commission, rebate, bonus
    ''' and add/deduct amounts, in that order. Customer, class, terms and accounts are all sent by
    ''' full name, so QuickBooks must already hold entries with exactly those names.
    ''' </summary>
    Public Shared Sub BuildInvoiceAddRq(ByVal requestMsgSet As IMsgSetRequest, ByVal _invoice As ValsaVex.Data.Invoice)

        Dim invoiceAdd As IInvoiceAdd = requestMsgSet.AppendInvoiceAddRq()


        ' The customer name is the company name or, when that is empty, the person's name. It is
        ' cut to 25 characters and followed by the code in brackets. A code of "0" uses the
        ' company name alone, with no cut and no suffix.
        Dim CustomerName As String = String.Empty

        If _invoice.Customer.CustomerCode = "0" Then
            CustomerName = _invoice.Customer.CoName
        Else
            If _invoice.Customer.CoName.Length > 0 Then
                ' Example: CoName "Acme Ltd" with code 17 gives "Acme Ltd (17)". A 30-character
                ' name keeps its first 25 characters before " (17)". A name of exactly 25
                ' characters takes the Substring branch, which returns it whole.
                If _invoice.Customer.CoName.Length < 25 Then
                    CustomerName = _invoice.Customer.CoName + String.Format(" ({0})", _invoice.Customer.CustomerCode)
                Else
                    CustomerName = _invoice.Customer.CoName.Substring(0, 25) + String.Format(" ({0})", _invoice.Customer.CustomerCode)
                End If
            Else
                ' Used when the company name is empty. Trim removes the gap when either part is
                ' blank. If both parts are blank, code 17 gives only " (17)".
                CustomerName = String.Format("{0} {1}", _invoice.Customer.Name, _invoice.Customer.Surname).Trim()
                If CustomerName.Length < 25 Then
                    CustomerName = CustomerName + String.Format(" ({0})", _invoice.Customer.CustomerCode)
                Else
                    CustomerName = CustomerName.Substring(0, 25) + String.Format(" ({0})", _invoice.Customer.CustomerCode)
                End If
            End If
        End If

        invoiceAdd.CustomerRef.FullName.SetValue(CustomerName)
        invoiceAdd.ClassRef.FullName.SetValue(_invoice.SaleLocation)
        ' The receivable account is set only when the setting exists and is non-empty; otherwise
        ' the element is left out of the request.
        If ConfigurationManager.AppSettings("AccountsReceivable") IsNot Nothing AndAlso ConfigurationManager.AppSettings("AccountsReceivable") <> String.Empty Then
            invoiceAdd.ARAccountRef.FullName.SetValue(ConfigurationManager.AppSettings("AccountsReceivable"))
        End If
        invoiceAdd.TxnDate.SetValue(_invoice.SaleDate)
        invoiceAdd.RefNumber.SetValue(_invoice.Invoiceno)
        invoiceAdd.IsPending.SetValue(False)
        invoiceAdd.PONumber.SetValue(_invoice.OrderNo)
        If ConfigurationManager.AppSettings("paramDefaultTerms_QB") IsNot Nothing AndAlso ConfigurationManager.AppSettings("paramDefaultTerms_QB") <> String.Empty Then
            invoiceAdd.TermsRef.FullName.SetValue(ConfigurationManager.AppSettings("paramDefaultTerms_QB"))
        End If
        ' Due date and ship date are both set to the sale date.
        invoiceAdd.DueDate.SetValue(_invoice.SaleDate)
        ' In Visual Basic a Nothing string compares equal to String.Empty, so a missing ID also
        ' skips the sales rep. The rep is matched by ListID, not by name.
        If _invoice.SalesRepID <> String.Empty Then
            invoiceAdd.SalesRepRef.ListID.SetValue(_invoice.SalesRepID)
        End If
        invoiceAdd.ShipDate.SetValue(_invoice.SaleDate)
        invoiceAdd.IsToBePrinted.SetValue(False)

        ' Each amount becomes one line with quantity 1 or -1 and a non-negative rate, so quantity
        ' times rate equals the subtotal. Example: a subtotal of -40 gives quantity -1 at rate 40,
        ' a line of -40. A subtotal of 0 takes the negative branch and gives quantity -1 at rate
        ' 0.
        If (Not _invoice.InvoiceAmtsCollection Is Nothing AndAlso _invoice.InvoiceAmtsCollection.Length > 0) Then
            For Each amt As ValsaVex.Data.InvoiceAmts In _invoice.InvoiceAmtsCollection
                Dim lineAdd As IORInvoiceLineAdd = invoiceAdd.ORInvoiceLineAddList.Append()

                lineAdd.InvoiceLineAdd.ItemRef.FullName.SetValue(amt.ItemCode)
                lineAdd.InvoiceLineAdd.Desc.SetValue(amt.ItemDescription)
                If amt.SalesSubtotal > 0 Then
                    lineAdd.InvoiceLineAdd.Quantity.SetValue(1)
                    lineAdd.InvoiceLineAdd.ORRatePriceLevel.Rate.SetValue(amt.SalesSubtotal)
                Else
                    lineAdd.InvoiceLineAdd.Quantity.SetValue(-1)
                    lineAdd.InvoiceLineAdd.ORRatePriceLevel.Rate.SetValue(amt.SalesSubtotal * (-1))
                End If

                ' Every line repeats the invoice's class, so line amounts fall under the same sale
                ' location as the header.
                lineAdd.InvoiceLineAdd.ClassRef.FullName.SetValue(_invoice.SaleLocation)
                ' A blank or Nothing tax code leaves the line's tax code element out of the
                ' request.
                If amt.TaxCode <> String.Empty Then
                    lineAdd.InvoiceLineAdd.SalesTaxCodeRef.FullName.SetValue(amt.TaxCode)
                End If
            Next
        End If

        ' Commission, rebate, bonus and add/deduct amounts each add at most one extra line. These
        ' use the same sign rule, class and tax-code handling as the lines above, and a Nothing
        ' value adds no line.
        If (Not _invoice.CommissionAmts Is Nothing) Then

            Dim lineAdd As IORInvoiceLineAdd = invoiceAdd.ORInvoiceLineAddList.Append()

            lineAdd.InvoiceLineAdd.ItemRef.FullName.SetValue(_invoice.CommissionAmts.ItemCode)
            lineAdd.InvoiceLineAdd.Desc.SetValue(_invoice.CommissionAmts.ItemDescription)
            If _invoice.CommissionAmts.SalesSubtotal > 0 Then
                lineAdd.InvoiceLineAdd.Quantity.SetValue(1)
                lineAdd.InvoiceLineAdd.ORRatePriceLevel.Rate.SetValue(_invoice.CommissionAmts.SalesSubtotal)
            Else
                lineAdd.InvoiceLineAdd.Quantity.SetValue(-1)
                lineAdd.InvoiceLineAdd.ORRatePriceLevel.Rate.SetValue(_invoice.CommissionAmts.SalesSubtotal * (-1))
            End If
            lineAdd.InvoiceLineAdd.ClassRef.FullName.SetValue(_invoice.SaleLocation)
            If _invoice.CommissionAmts.TaxCode <> String.Empty Then
                lineAdd.InvoiceLineAdd.SalesTaxCodeRef.FullName.SetValue(_invoice.CommissionAmts.TaxCode)
            End If

        End If
        If (Not _invoice.RebateAmts Is Nothing) Then

            Dim lineAdd As IORInvoiceLineAdd = invoiceAdd.ORInvoiceLineAddList.Append()

            lineAdd.InvoiceLineAdd.ItemRef.FullName.SetValue(_invoice.RebateAmts.ItemCode)
            lineAdd.InvoiceLineAdd.Desc.SetValue(_invoice.RebateAmts.ItemDescription)
            If _invoice.RebateAmts.SalesSubtotal > 0 Then
                lineAdd.InvoiceLineAdd.Quantity.SetValue(1)
                lineAdd.InvoiceLineAdd.ORRatePriceLevel.Rate.SetValue(_invoice.RebateAmts.SalesSubtotal)
            Else
                lineAdd.InvoiceLineAdd.Quantity.SetValue(-1)
                lineAdd.InvoiceLineAdd.ORRatePriceLevel.Rate.SetValue(_invoice.RebateAmts.SalesSubtotal * (-1))
            End If
            lineAdd.InvoiceLineAdd.ClassRef.FullName.SetValue(_invoice.SaleLocation)
            If _invoice.RebateAmts.TaxCode <> String.Empty Then
                lineAdd.InvoiceLineAdd.SalesTaxCodeRef.FullName.SetValue(_invoice.RebateAmts.TaxCode)
            End If

        End If
        If (Not _invoice.BonusAmts Is Nothing) Then

            Dim lineAdd As IORInvoiceLineAdd = invoiceAdd.ORInvoiceLineAddList.Append()

            lineAdd.InvoiceLineAdd.ItemRef.FullName.SetValue(_invoice.BonusAmts.ItemCode)
            lineAdd.InvoiceLineAdd.Desc.SetValue(_invoice.BonusAmts.ItemDescription)
            If _invoice.BonusAmts.SalesSubtotal > 0 Then
                lineAdd.InvoiceLineAdd.Quantity.SetValue(1)
                lineAdd.InvoiceLineAdd.ORRatePriceLevel.Rate.SetValue(_invoice.BonusAmts.SalesSubtotal)
            Else
                lineAdd.InvoiceLineAdd.Quantity.SetValue(-1)
                lineAdd.InvoiceLineAdd.ORRatePriceLevel.Rate.SetValue(_invoice.BonusAmts.SalesSubtotal * (-1))
            End If
            lineAdd.InvoiceLineAdd.ClassRef.FullName.SetValue(_invoice.SaleLocation)
            If _invoice.BonusAmts.TaxCode <> String.Empty Then
                lineAdd.InvoiceLineAdd.SalesTaxCodeRef.FullName.SetValue(_invoice.BonusAmts.TaxCode)
            End If

        End If
        If (Not _invoice.AddDedAmts Is Nothing) Then

            Dim lineAdd As IORInvoiceLineAdd = invoiceAdd.ORInvoiceLineAddList.Append()

            lineAdd.InvoiceLineAdd.ItemRef.FullName.SetValue(_invoice.AddDedAmts.ItemCode)
            lineAdd.InvoiceLineAdd.Desc.SetValue(_invoice.AddDedAmts.ItemDescription)
            If _invoice.AddDedAmts.SalesSubtotal > 0 Then
                lineAdd.InvoiceLineAdd.Quantity.SetValue(1)
                lineAdd.InvoiceLineAdd.ORRatePriceLevel.Rate.SetValue(_invoice.AddDedAmts.SalesSubtotal)
            Else
                lineAdd.InvoiceLineAdd.Quantity.SetValue(-1)
                lineAdd.InvoiceLineAdd.ORRatePriceLevel.Rate.SetValue(_invoice.AddDedAmts.SalesSubtotal * (-1))
            End If
            lineAdd.InvoiceLineAdd.ClassRef.FullName.SetValue(_invoice.SaleLocation)
            If _invoice.AddDedAmts.TaxCode <> String.Empty Then
                lineAdd.InvoiceLineAdd.SalesTaxCodeRef.FullName.SetValue(_invoice.AddDedAmts.TaxCode)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Queries QuickBooks for invoices with the given reference number. Only the first response and
    ''' its first invoice are read, so if several invoices share the number the rest are ignored.
    ''' Nothing is returned when the reply carries no detail.
    ''' </summary>
    Public Shared Function Load(ByVal RefNumber As String) As IInvoiceRet
        Dim result As IInvoiceRet = Nothing

        Try
            Dim requestMsgSet As IMsgSetRequest = sessionManager.CreateMsgSetRequest("AU", 6, 1)
            requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue

            BuildInvoiceQueryRq(requestMsgSet, RefNumber)

            Dim responseMsgSet As IMsgSetResponse = sessionManager.DoRequests(requestMsgSet)

            If Not responseMsgSet Is Nothing AndAlso responseMsgSet.ResponseList.Count > 0 AndAlso _
               Not responseMsgSet.ResponseList.GetAt(0).Detail Is Nothing Then
                result = CType(responseMsgSet.ResponseList.GetAt(0).Detail, IInvoiceRetList).GetAt(0)
            End If
        Catch e As Exception
            ' The original message is appended to the new text, and the original exception is kept
            ' as the inner exception.
            Throw New QuickBooksException("Error occurred during loading invoice. " + vbCrLf + e.Message, e)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Builds a query filtered on a single reference number; only Load uses it.
    ''' </summary>
    Private Shared Sub BuildInvoiceQueryRq(ByVal requestMsgSet As IMsgSetRequest, ByVal RefNumber As String)
        Dim invoiceQuery As IInvoiceQuery = requestMsgSet.AppendInvoiceQueryRq()

        invoiceQuery.ORInvoiceQuery.RefNumberList.Add(RefNumber)
    End Sub

End Class
End Namespace
