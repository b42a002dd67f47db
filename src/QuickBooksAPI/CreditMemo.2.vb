' Appends QBFC credit-memo-add requests, one built from an invoice and one from a payment; neither
' sends anything, because the caller supplies and submits the request set. The invoice form
' derives the customer's QuickBooks name from the company or personal name plus the customer code.
' It then adds one line per invoice amount, followed by optional commission, rebate, bonus and
' add/deduct lines. The payment form writes a single line whose item comes from the paramBTCStock
' setting. Both forms read the AccountsReceivable setting, set pending and to-be-printed to False,
' and store each line amount as a non-negative rate with quantity 1.
Imports WindowsApplication1.ValsaVex.Data
Imports System.Configuration

Namespace QuickBooksAPI
Public Class CreditMemo
    ''' <summary>
    ''' The customer is referenced by full name, so the string built below has to equal an existing
    ''' QuickBooks customer name.
    ''' </summary>
    Public Shared Sub BuildCreditMemoAddRq(requestMsgSet As Interop.QBFC8.IMsgSetRequest, ByVal _invoice As Invoice)
        Dim creditMemoAdd As Interop.QBFC8.ICreditMemoAdd = requestMsgSet.AppendCreditMemoAddRq()
        Dim CustomerName As String = String.Empty
        ' Code "0" uses the company name unchanged, with no code suffix.
        If _invoice.Customer.CustomerCode = "0" Then
            CustomerName = _invoice.Customer.CoName
        Else

            If _invoice.Customer.CoName.Length > 0 Then
                ' Names shorter than 25 characters are kept whole and longer ones are cut to their
                ' first 25, then " (code)" is appended. For example, Acme with code 42 gives "Acme
                ' (42)", and a 30-character name with code 42 gives its first 25 characters plus "
                ' (42)", 30 characters in all.
                If _invoice.Customer.CoName.Length < 25 Then
                    CustomerName = _invoice.Customer.CoName + String.Format(" ({0})", _invoice.Customer.CustomerCode)
                Else
                    CustomerName = _invoice.Customer.CoName.Substring(0, 25) + String.Format(" ({0})", _invoice.Customer.CustomerCode)
                End If
            Else
                ' Without a company name, the first name and surname are joined and trimmed, so a
                ' missing first name leaves no leading space. When both are empty, the result is
                ' just " (code)", for example " (42)".
                CustomerName = String.Format("{0} {1}", _invoice.Customer.Name, _invoice.Customer.Surname).Trim
                If CustomerName.Length < 25 Then
                    CustomerName += String.Format(" ({0})", _invoice.Customer.CustomerCode)
                Else
                    CustomerName = CustomerName.Substring(0, 25) + String.Format(" ({0})", _invoice.Customer.CustomerCode)
                End If

            End If
        End If
        creditMemoAdd.CustomerRef.FullName.SetValue(CustomerName)
        creditMemoAdd.ClassRef.FullName.SetValue(_invoice.SaleLocation)
        If ConfigurationManager.AppSettings("AccountsReceivable") IsNot Nothing AndAlso ConfigurationManager.AppSettings("AccountsReceivable") <> String.Empty Then
            creditMemoAdd.ARAccountRef.FullName.SetValue(ConfigurationManager.AppSettings("AccountsReceivable"))
        End If

        creditMemoAdd.TxnDate.SetValue(_invoice.SaleDate)
        creditMemoAdd.RefNumber.SetValue(_invoice.Invoiceno)
        creditMemoAdd.IsPending.SetValue(False)
        creditMemoAdd.PONumber.SetValue(_invoice.OrderNo)
        ' Terms come from paramDefaultTerms_QB only when that setting is non-empty, and the due
        ' date always equals the sale date.
        If ConfigurationManager.AppSettings("paramDefaultTerms_QB") IsNot Nothing AndAlso ConfigurationManager.AppSettings("paramDefaultTerms_QB") <> String.Empty Then
            creditMemoAdd.TermsRef.FullName.SetValue(ConfigurationManager.AppSettings("paramDefaultTerms_QB"))
        End If
        creditMemoAdd.DueDate.SetValue(_invoice.SaleDate)
        ' The sales rep is referenced by ListID, not by name, and only when an ID is given.
        If _invoice.SalesRepID <> String.Empty Then creditMemoAdd.SalesRepRef.ListID.SetValue(_invoice.SalesRepID)
        creditMemoAdd.IsToBePrinted.SetValue(False)

        Dim invoiceLineAdd As Interop.QBFC8.IORCreditMemoLineAdd
        ' A Nothing or empty amounts array adds no per-item lines, but the optional extra lines
        ' below are still added.
        If _invoice.InvoiceAmtsCollection IsNot Nothing AndAlso _invoice.InvoiceAmtsCollection.Length > 0 Then
            For Each invoiceAmts As InvoiceAmts In _invoice.InvoiceAmtsCollection
                invoiceLineAdd = creditMemoAdd.ORCreditMemoLineAddList.Append()
                invoiceLineAdd.CreditMemoLineAdd.ItemRef.FullName.SetValue(invoiceAmts.ItemCode)
                invoiceLineAdd.CreditMemoLineAdd.Desc.SetValue(invoiceAmts.ItemDescription)
                ' Both branches use quantity 1 and differ only in the sign flip: -40 and 40 both
                ' give rate 40, so every line here carries a non-negative rate.
                If invoiceAmts.SalesSubtotal < 0 Then
                    invoiceLineAdd.CreditMemoLineAdd.Quantity.SetValue(1)
                    invoiceLineAdd.CreditMemoLineAdd.ORRatePriceLevel.Rate.SetValue(Convert.ToDouble(invoiceAmts.SalesSubtotal * -1))
                Else
                    invoiceLineAdd.CreditMemoLineAdd.Quantity.SetValue(1)
                    invoiceLineAdd.CreditMemoLineAdd.ORRatePriceLevel.Rate.SetValue(Convert.ToDouble(invoiceAmts.SalesSubtotal))
                End If

                invoiceLineAdd.CreditMemoLineAdd.ClassRef.FullName.SetValue(_invoice.SaleLocation)
                If invoiceAmts.TaxCode <> String.Empty Then invoiceLineAdd.CreditMemoLineAdd.SalesTaxCodeRef.FullName.SetValue(invoiceAmts.TaxCode)

            Next
        End If

        ' Commission, rebate, bonus and add/deduct each add at most one line, in that order and
        ' only when present. Each uses the same sign handling and the invoice's sale location as
        ' its class.
        If _invoice.CommissionAmts IsNot Nothing Then
            invoiceLineAdd = creditMemoAdd.ORCreditMemoLineAddList.Append()
            invoiceLineAdd.CreditMemoLineAdd.ItemRef.FullName.SetValue(_invoice.CommissionAmts.ItemCode)
            invoiceLineAdd.CreditMemoLineAdd.ClassRef.FullName.SetValue(_invoice.SaleLocation)
            invoiceLineAdd.CreditMemoLineAdd.Desc.SetValue(_invoice.CommissionAmts.ItemDescription)
            If _invoice.CommissionAmts.SalesSubtotal < 0 Then
                invoiceLineAdd.CreditMemoLineAdd.Quantity.SetValue(1)
                invoiceLineAdd.CreditMemoLineAdd.ORRatePriceLevel.Rate.SetValue(Convert.ToDouble(_invoice.CommissionAmts.SalesSubtotal * -1))
            Else
                invoiceLineAdd.CreditMemoLineAdd.Quantity.SetValue(1)
                invoiceLineAdd.CreditMemoLineAdd.ORRatePriceLevel.Rate.SetValue(Convert.ToDouble(_invoice.CommissionAmts.SalesSubtotal))
            End If
            ' ClassRef is written a second time with the same sale location, so the line's class
            ' stays the same.
            invoiceLineAdd.CreditMemoLineAdd.ClassRef.FullName.SetValue(_invoice.SaleLocation)
            If _invoice.CommissionAmts.TaxCode <> String.Empty Then invoiceLineAdd.CreditMemoLineAdd.SalesTaxCodeRef.FullName.SetValue(_invoice.CommissionAmts.TaxCode)
        End If

        If _invoice.RebateAmts IsNot Nothing Then
            invoiceLineAdd = creditMemoAdd.ORCreditMemoLineAddList.Append()
            invoiceLineAdd.CreditMemoLineAdd.ItemRef.FullName.SetValue(_invoice.RebateAmts.ItemCode)
            invoiceLineAdd.CreditMemoLineAdd.Desc.SetValue(_invoice.RebateAmts.ItemDescription)
            If _invoice.RebateAmts.SalesSubtotal < 0 Then
                invoiceLineAdd.CreditMemoLineAdd.Quantity.SetValue(1)
                invoiceLineAdd.CreditMemoLineAdd.ORRatePriceLevel.Rate.SetValue(Convert.ToDouble(_invoice.RebateAmts.SalesSubtotal * -1))
            Else
                invoiceLineAdd.CreditMemoLineAdd.Quantity.SetValue(1)
                invoiceLineAdd.CreditMemoLineAdd.ORRatePriceLevel.Rate.SetValue(Convert.ToDouble(_invoice.RebateAmts.SalesSubtotal))
            End If
            invoiceLineAdd.CreditMemoLineAdd.ClassRef.FullName.SetValue(_invoice.SaleLocation)
            If _invoice.RebateAmts.TaxCode <> String.Empty Then invoiceLineAdd.CreditMemoLineAdd.SalesTaxCodeRef.FullName.SetValue(_invoice.RebateAmts.TaxCode)
        End If

        If _invoice.BonusAmts IsNot Nothing Then
            invoiceLineAdd = creditMemoAdd.ORCreditMemoLineAddList.Append()
            invoiceLineAdd.CreditMemoLineAdd.ItemRef.FullName.SetValue(_invoice.BonusAmts.ItemCode)
            invoiceLineAdd.CreditMemoLineAdd.Desc.SetValue(_invoice.BonusAmts.ItemDescription)
            If _invoice.BonusAmts.SalesSubtotal < 0 Then
                invoiceLineAdd.CreditMemoLineAdd.Quantity.SetValue(1)
                invoiceLineAdd.CreditMemoLineAdd.ORRatePriceLevel.Rate.SetValue(Convert.ToDouble(_invoice.BonusAmts.SalesSubtotal * -1))
            Else
                invoiceLineAdd.CreditMemoLineAdd.Quantity.SetValue(1)
                invoiceLineAdd.CreditMemoLineAdd.ORRatePriceLevel.Rate.SetValue(Convert.ToDouble(_invoice.BonusAmts.SalesSubtotal))
            End If
            invoiceLineAdd.CreditMemoLineAdd.ClassRef.FullName.SetValue(_invoice.SaleLocation)
            If _invoice.BonusAmts.TaxCode <> String.Empty Then invoiceLineAdd.CreditMemoLineAdd.SalesTaxCodeRef.FullName.SetValue(_invoice.BonusAmts.TaxCode)
        End If

        ' The add/deduct line is the last line on the memo; like the others, its tax code is set
        ' only when non-empty.
        If _invoice.AddDedAmts IsNot Nothing Then
            invoiceLineAdd = creditMemoAdd.ORCreditMemoLineAddList.Append()
            invoiceLineAdd.CreditMemoLineAdd.ItemRef.FullName.SetValue(_invoice.AddDedAmts.ItemCode)
            invoiceLineAdd.CreditMemoLineAdd.Desc.SetValue(_invoice.AddDedAmts.ItemDescription)
            If _invoice.AddDedAmts.SalesSubtotal < 0 Then
                invoiceLineAdd.CreditMemoLineAdd.Quantity.SetValue(1)
                invoiceLineAdd.CreditMemoLineAdd.ORRatePriceLevel.Rate.SetValue(Convert.ToDouble(_invoice.AddDedAmts.SalesSubtotal * -1))
            Else
                invoiceLineAdd.CreditMemoLineAdd.Quantity.SetValue(1)
                invoiceLineAdd.CreditMemoLineAdd.ORRatePriceLevel.Rate.SetValue(Convert.ToDouble(_invoice.AddDedAmts.SalesSubtotal))
            End If
            invoiceLineAdd.CreditMemoLineAdd.ClassRef.FullName.SetValue(_invoice.SaleLocation)
            If _invoice.AddDedAmts.TaxCode <> String.Empty Then invoiceLineAdd.CreditMemoLineAdd.SalesTaxCodeRef.FullName.SetValue(_invoice.AddDedAmts.TaxCode)
        End If

    End Sub

    ''' <summary>
    ''' Builds a one-line credit memo for a payment, with the customer referenced by name, the class
    ''' taken from the payment location and the reference taken from its invoice number.
    ''' </summary>
    Public Shared Sub BuildCreditMemoAddRq(requestMsgSet As Interop.QBFC8.IMsgSetRequest, ByVal _Payment As ValsaVex.Data.Payment)
        Dim creditMemoAdd As Interop.QBFC8.ICreditMemoAdd = requestMsgSet.AppendCreditMemoAddRq()
        creditMemoAdd.CustomerRef.FullName.SetValue(_Payment.CustomerName)
        creditMemoAdd.ClassRef.FullName.SetValue(_Payment.Location)
        If ConfigurationManager.AppSettings("AccountsReceivable") IsNot Nothing AndAlso ConfigurationManager.AppSettings("AccountsReceivable") <> String.Empty Then
            creditMemoAdd.ARAccountRef.FullName.SetValue(ConfigurationManager.AppSettings("AccountsReceivable"))
        End If
        creditMemoAdd.TxnDate.SetValue(_Payment.Date)
        creditMemoAdd.RefNumber.SetValue(_Payment.Invoiceno)
        creditMemoAdd.IsPending.SetValue(False)
        creditMemoAdd.IsToBePrinted.SetValue(False)
        Dim invoiceLineAdd As Interop.QBFC8.IORCreditMemoLineAdd
        invoiceLineAdd = creditMemoAdd.ORCreditMemoLineAddList.Append()
        ' The item comes from paramBTCStock; when that setting is missing or empty, the line has
        ' no item reference.
        If ConfigurationManager.AppSettings("paramBTCStock") IsNot Nothing AndAlso ConfigurationManager.AppSettings("paramBTCStock") <> String.Empty Then
            invoiceLineAdd.CreditMemoLineAdd.ItemRef.FullName.SetValue(ConfigurationManager.AppSettings("paramBTCStock"))
        End If
        invoiceLineAdd.CreditMemoLineAdd.Desc.SetValue(_Payment.Type)
        ' The subtotal's sign is dropped as in the invoice lines, so -15 becomes rate 15 with
        ' quantity 1.
        If _Payment.Subtotal < 0 Then
            invoiceLineAdd.CreditMemoLineAdd.Quantity.SetValue(1)
            invoiceLineAdd.CreditMemoLineAdd.ORRatePriceLevel.Rate.SetValue(Convert.ToDouble(_Payment.Subtotal * -1))
        Else
            invoiceLineAdd.CreditMemoLineAdd.Quantity.SetValue(1)
            invoiceLineAdd.CreditMemoLineAdd.ORRatePriceLevel.Rate.SetValue(Convert.ToDouble(_Payment.Subtotal))
        End If
        invoiceLineAdd.CreditMemoLineAdd.ClassRef.FullName.SetValue(_Payment.Location)
        ' The tax code is set without an empty check, so an empty TaxCode is passed to QuickBooks
        ' as it is.
        invoiceLineAdd.CreditMemoLineAdd.SalesTaxCodeRef.FullName.SetValue(_Payment.TaxCode)
    End Sub

End Class
End Namespace
