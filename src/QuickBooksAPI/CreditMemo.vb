' Builds QuickBooks credit memo requests from either a sales invoice or a payment and appends them
' to a request set the caller supplies; nothing here sends that set. The invoice overload derives
' a customer full name from the customer record and copies the header fields. It then writes one
' line per invoice amount, followed by the optional commission, rebate, bonus and AddDedAmts lines
' in that order. The payment overload writes a single line whose item comes from the paramBTCStock
' setting. Both overloads drop the sign of every amount, writing quantity 1 with the absolute
' value as rate, and both take the receivables account from the AccountsReceivable setting.
Imports Interop.QBFC8
Imports WindowsApplication1.ValsaVex.Data
Imports System.Data.SqlClient
Imports System.Configuration


Namespace QuickBooksAPI
    Public Class CreditMemo
        ''' <summary>
        ''' The customer name built below is used as a full-name reference, so it has to match the
        ''' customer's full name in QuickBooks exactly.
        ''' </summary>
        Public Shared Sub BuildCreditMemoAddRq(ByVal requestMsgSet As IMsgSetRequest, ByVal _invoice As ValsaVex.Data.Invoice)
            Dim CreditMemoAddRq As ICreditMemoAdd = requestMsgSet.AppendCreditMemoAddRq

            Dim CustomerName As String = String.Empty
            ' Customer code "0" uses the company name unchanged, with no code suffix.
            If _invoice.Customer.CustomerCode = "0" Then
                CustomerName = _invoice.Customer.CoName 'float
            Else
                ' The company name is preferred. Names shorter than 25 characters are kept whole
                ' and longer ones are cut to 25, then " (code)" is appended. For example, CoName
                ' "Acme" with code 123 gives "Acme (123)", and a 30-character name keeps its first
                ' 25 characters plus " (123)".
                If _invoice.Customer.CoName.Length > 0 Then
                    If _invoice.Customer.CoName.Length < 25 Then
                        CustomerName = _invoice.Customer.CoName & String.Format(" ({0})", _invoice.Customer.CustomerCode)
                    Else
                        CustomerName = _invoice.Customer.CoName.Substring(0, 25) & String.Format(" ({0})", _invoice.Customer.CustomerCode)
                    End If
                Else
                    ' With no company name, first name and surname are joined and trimmed, so a
                    ' missing part leaves no stray space. Name "Jo" with an empty surname and code
                    ' 7 gives "Jo (7)", and the same 25-character cut applies.
                    CustomerName = String.Format("{0} {1}", _invoice.Customer.Name, _invoice.Customer.Surname).Trim()
                    If CustomerName.Length < 25 Then
                        CustomerName += String.Format(" ({0})", _invoice.Customer.CustomerCode)
                    Else
                        CustomerName = CustomerName.Substring(0, 25) & String.Format(" ({0})", _invoice.Customer.CustomerCode)
                    End If
                End If
            End If
            CreditMemoAddRq.CustomerRef.FullName.SetValue(CustomerName)
            ' The header class is the sale location, and every line below repeats it.
            CreditMemoAddRq.ClassRef.FullName.SetValue(_invoice.SaleLocation)

            ' The receivables account is written only when the AccountsReceivable setting exists
            ' and is non-empty.
            If Not ConfigurationManager.AppSettings("AccountsReceivable") Is Nothing AndAlso Not ConfigurationManager.AppSettings("AccountsReceivable") = String.Empty Then
                CreditMemoAddRq.ARAccountRef.FullName.SetValue(ConfigurationManager.AppSettings("AccountsReceivable"))
            End If

            CreditMemoAddRq.TxnDate.SetValue(_invoice.SaleDate)
            CreditMemoAddRq.RefNumber.SetValue(_invoice.Invoiceno)
            ' The memo is recorded as final rather than pending. It is also not queued for
            ' printing further down.
            CreditMemoAddRq.IsPending.SetValue(False)
            ' The order number goes into the PO number field.
            CreditMemoAddRq.PONumber.SetValue(_invoice.OrderNo)
            ' Terms come from the paramDefaultTerms_QB setting only when it is present and
            ' non-empty. The due date below equals the sale date.
            If Not ConfigurationManager.AppSettings("paramDefaultTerms_QB") Is Nothing AndAlso Not ConfigurationManager.AppSettings("paramDefaultTerms_QB") = String.Empty Then
                CreditMemoAddRq.TermsRef.FullName.SetValue(ConfigurationManager.AppSettings("paramDefaultTerms_QB"))
            End If
            CreditMemoAddRq.DueDate.SetValue(_invoice.SaleDate)
            ' The sales rep is referenced by ListID rather than by name, so SalesRepID must hold a
            ' QuickBooks list ID. An empty or Nothing value leaves the field unset.
            If Not _invoice.SalesRepID = String.Empty Then
                CreditMemoAddRq.SalesRepRef.ListID.SetValue(_invoice.SalesRepID)
            End If
            CreditMemoAddRq.IsToBePrinted.SetValue(False)
            ' The collection is checked for Nothing and for zero length before looping, so an
            ' invoice with no amounts gets only the optional lines below.
            If Not _invoice.InvoiceAmtsCollection Is Nothing AndAlso _invoice.InvoiceAmtsCollection.Length > 0 Then
                For Each item As InvoiceAmts In _invoice.InvoiceAmtsCollection
                    Dim OrderDetailLine As IORCreditMemoLineAdd = CreditMemoAddRq.ORCreditMemoLineAddList.Append
                    OrderDetailLine.CreditMemoLineAdd.ItemRef.FullName.SetValue(item.ItemCode)
                    OrderDetailLine.CreditMemoLineAdd.Desc.SetValue(item.ItemDescription)
                    ' Both branches write quantity 1 with the absolute subtotal as rate, so -40
                    ' and 40 produce the same line. The sign is never carried into the memo.
                    If item.SalesSubtotal < 0 Then
                        OrderDetailLine.CreditMemoLineAdd.Quantity.SetValue(1)
                        OrderDetailLine.CreditMemoLineAdd.ORRatePriceLevel.Rate.SetValue(CDbl(item.SalesSubtotal * -1))
                    Else
                        OrderDetailLine.CreditMemoLineAdd.Quantity.SetValue(1)
                        OrderDetailLine.CreditMemoLineAdd.ORRatePriceLevel.Rate.SetValue(CDbl(item.SalesSubtotal))
                    End If
                    OrderDetailLine.CreditMemoLineAdd.ClassRef.FullName.SetValue(_invoice.SaleLocation)
                    ' Nothing compares equal to an empty string in VB, so an item without a tax
                    ' code leaves that field unset.
                    If Not item.TaxCode = String.Empty Then
                        OrderDetailLine.CreditMemoLineAdd.SalesTaxCodeRef.FullName.SetValue(item.TaxCode)
                    End If
                Next
            End If
            ' The optional lines follow the item lines in a fixed order: commission, rebate,
            ' bonus, then AddDedAmts. Each is written only when its object is not Nothing and
            ' follows the same absolute-value rule.
            If Not _invoice.CommissionAmts Is Nothing Then
                Dim OrderDetailLine As IORCreditMemoLineAdd = CreditMemoAddRq.ORCreditMemoLineAddList.Append
                OrderDetailLine.CreditMemoLineAdd.ItemRef.FullName.SetValue(_invoice.CommissionAmts.ItemCode)
                OrderDetailLine.CreditMemoLineAdd.ClassRef.FullName.SetValue(_invoice.SaleLocation)
                OrderDetailLine.CreditMemoLineAdd.Desc.SetValue(_invoice.CommissionAmts.ItemDescription)
                If _invoice.CommissionAmts.SalesSubtotal < 0 Then
                    OrderDetailLine.CreditMemoLineAdd.Quantity.SetValue(1)
                    OrderDetailLine.CreditMemoLineAdd.ORRatePriceLevel.Rate.SetValue(CDbl(_invoice.CommissionAmts.SalesSubtotal * -1))
                Else
                    OrderDetailLine.CreditMemoLineAdd.Quantity.SetValue(1)
                    OrderDetailLine.CreditMemoLineAdd.ORRatePriceLevel.Rate.SetValue(CDbl(_invoice.CommissionAmts.SalesSubtotal))
                End If
                OrderDetailLine.CreditMemoLineAdd.ClassRef.FullName.SetValue(_invoice.SaleLocation)
                If Not _invoice.CommissionAmts.TaxCode = String.Empty Then
                    OrderDetailLine.CreditMemoLineAdd.SalesTaxCodeRef.FullName.SetValue(_invoice.CommissionAmts.TaxCode)
                End If
            End If
            If Not _invoice.RebateAmts Is Nothing Then
                Dim OrderDetailLine As IORCreditMemoLineAdd = CreditMemoAddRq.ORCreditMemoLineAddList.Append
                OrderDetailLine.CreditMemoLineAdd.ItemRef.FullName.SetValue(_invoice.RebateAmts.ItemCode)
                OrderDetailLine.CreditMemoLineAdd.Desc.SetValue(_invoice.RebateAmts.ItemDescription)
                If _invoice.RebateAmts.SalesSubtotal < 0 Then
                    OrderDetailLine.CreditMemoLineAdd.Quantity.SetValue(1)
                    OrderDetailLine.CreditMemoLineAdd.ORRatePriceLevel.Rate.SetValue(CDbl(_invoice.RebateAmts.SalesSubtotal * -1))
                Else
                    OrderDetailLine.CreditMemoLineAdd.Quantity.SetValue(1)
                    OrderDetailLine.CreditMemoLineAdd.ORRatePriceLevel.Rate.SetValue(CDbl(_invoice.RebateAmts.SalesSubtotal))
                End If
                OrderDetailLine.CreditMemoLineAdd.ClassRef.FullName.SetValue(_invoice.SaleLocation)
                If Not _invoice.RebateAmts.TaxCode = String.Empty Then
                    OrderDetailLine.CreditMemoLineAdd.SalesTaxCodeRef.FullName.SetValue(_invoice.RebateAmts.TaxCode)
                End If
            End If
            If Not _invoice.BonusAmts Is Nothing Then
                Dim OrderDetailLine As IORCreditMemoLineAdd = CreditMemoAddRq.ORCreditMemoLineAddList.Append
                OrderDetailLine.CreditMemoLineAdd.ItemRef.FullName.SetValue(_invoice.BonusAmts.ItemCode)
                OrderDetailLine.CreditMemoLineAdd.Desc.SetValue(_invoice.BonusAmts.ItemDescription)
                If _invoice.BonusAmts.SalesSubtotal < 0 Then
                    OrderDetailLine.CreditMemoLineAdd.Quantity.SetValue(1)
                    OrderDetailLine.CreditMemoLineAdd.ORRatePriceLevel.Rate.SetValue(CDbl(_invoice.BonusAmts.SalesSubtotal * -1))
                Else
                    OrderDetailLine.CreditMemoLineAdd.Quantity.SetValue(1)
                    OrderDetailLine.CreditMemoLineAdd.ORRatePriceLevel.Rate.SetValue(CDbl(_invoice.BonusAmts.SalesSubtotal))
                End If
                OrderDetailLine.CreditMemoLineAdd.ClassRef.FullName.SetValue(_invoice.SaleLocation)
                If Not _invoice.BonusAmts.TaxCode = String.Empty Then
                    OrderDetailLine.CreditMemoLineAdd.SalesTaxCodeRef.FullName.SetValue(_invoice.BonusAmts.TaxCode)
                End If
            End If
            ' AddDedAmts is the last optional line and has the same layout as the three above it.
            If Not _invoice.AddDedAmts Is Nothing Then
                Dim OrderDetailLine As IORCreditMemoLineAdd = CreditMemoAddRq.ORCreditMemoLineAddList.Append
                OrderDetailLine.CreditMemoLineAdd.ItemRef.FullName.SetValue(_invoice.AddDedAmts.ItemCode)
                OrderDetailLine.CreditMemoLineAdd.Desc.SetValue(_invoice.AddDedAmts.ItemDescription)
                If _invoice.AddDedAmts.SalesSubtotal < 0 Then
                    OrderDetailLine.CreditMemoLineAdd.Quantity.SetValue(1)
                    OrderDetailLine.CreditMemoLineAdd.ORRatePriceLevel.Rate.SetValue(CDbl(_invoice.AddDedAmts.SalesSubtotal * -1))
                Else
                    OrderDetailLine.CreditMemoLineAdd.Quantity.SetValue(1)
                    OrderDetailLine.CreditMemoLineAdd.ORRatePriceLevel.Rate.SetValue(CDbl(_invoice.AddDedAmts.SalesSubtotal))
                End If
                OrderDetailLine.CreditMemoLineAdd.ClassRef.FullName.SetValue(_invoice.SaleLocation)
                If Not _invoice.AddDedAmts.TaxCode = String.Empty Then
                    OrderDetailLine.CreditMemoLineAdd.SalesTaxCodeRef.FullName.SetValue(_invoice.AddDedAmts.TaxCode)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Writes a single-line memo for a payment. Customer and class come straight from the
        ''' payment, with no name building.
        ''' </summary>
        Public Shared Sub BuildCreditMemoAddRq(ByVal requestMsgSet As IMsgSetRequest, ByVal _Payment As Payment)
            Dim CreditMemoAddRq As ICreditMemoAdd = requestMsgSet.AppendCreditMemoAddRq

            CreditMemoAddRq.CustomerRef.FullName.SetValue(_Payment.CustomerName)
            CreditMemoAddRq.ClassRef.FullName.SetValue(_Payment.Location)

            If Not ConfigurationManager.AppSettings("AccountsReceivable") Is Nothing AndAlso Not ConfigurationManager.AppSettings("AccountsReceivable") = String.Empty Then
                CreditMemoAddRq.ARAccountRef.FullName.SetValue(ConfigurationManager.AppSettings("AccountsReceivable"))
            End If
            CreditMemoAddRq.TxnDate.SetValue(_Payment.Date)
            CreditMemoAddRq.RefNumber.SetValue(_Payment.Invoiceno)
            CreditMemoAddRq.IsPending.SetValue(False)
            CreditMemoAddRq.IsToBePrinted.SetValue(False)
            Dim OrderDetailLine As IORCreditMemoLineAdd = CreditMemoAddRq.ORCreditMemoLineAddList.Append
            ' The line's item is the paramBTCStock setting. If that setting is missing or empty,
            ' the line has no item reference.
            If Not ConfigurationManager.AppSettings("paramBTCStock") Is Nothing AndAlso Not ConfigurationManager.AppSettings("paramBTCStock") = String.Empty Then
                OrderDetailLine.CreditMemoLineAdd.ItemRef.FullName.SetValue(ConfigurationManager.AppSettings("paramBTCStock"))
            End If
            OrderDetailLine.CreditMemoLineAdd.Desc.SetValue(_Payment.Type)
            ' The absolute value is used again: a subtotal of -12.5 becomes rate 12.5 with
            ' quantity 1.
            If _Payment.Subtotal < 0 Then
                OrderDetailLine.CreditMemoLineAdd.Quantity.SetValue(1)
                OrderDetailLine.CreditMemoLineAdd.ORRatePriceLevel.Rate.SetValue(CDbl(_Payment.Subtotal * -1))
            Else
                OrderDetailLine.CreditMemoLineAdd.Quantity.SetValue(1)
                OrderDetailLine.CreditMemoLineAdd.ORRatePriceLevel.Rate.SetValue(CDbl(_Payment.Subtotal))
            End If

            OrderDetailLine.CreditMemoLineAdd.ClassRef.FullName.SetValue(_Payment.Location)
            ' The tax code is written unconditionally here, whereas the invoice lines skip empty
            ' codes.
            OrderDetailLine.CreditMemoLineAdd.SalesTaxCodeRef.FullName.SetValue(_Payment.TaxCode)

        End Sub


    End Class
End Namespace
