' Builds and sends QBFC bill-add requests that record a purchase in QuickBooks as a vendor bill. A
' bill can carry one item line per purchase amount, a single given amount, or only the amounts
' that belong to one supplier. Each Insert creates a request set and appends one bill through the
' matching BuildBillAddRq overload. It then sends the set through sessionManager and returns the
' first response, so the caller must read that response's status. The BuildBillAddRq overloads
' only append to a request set they are given, which lets a caller put several bills into one set
' before sending. All three overloads read the AccountsPayable app setting and use the purchase
' date as both transaction date and due date.
Imports System.Configuration

Namespace QuickBooksAPI
Public Class BillAdd
    ''' <summary>
    ''' Returns the response for the single appended bill. It returns Nothing when the session gives
    ''' back no response set or an empty list. Any exception, including one raised while the request
    ''' is built, is rethrown as a QuickBooksException that carries the original message and the
    ''' original exception as its inner exception.
    ''' </summary>
    Public Shared Function Insert(_purchase As ValsaVex.Data.Purchase) As Interop.QBFC8.IResponse
        Dim ret As Interop.QBFC8.IResponse = Nothing
        Try
            Dim requestMsgSet As Interop.QBFC8.IMsgSetRequest = sessionManager.CreateMsgSetRequest("AU", 6, 1)
            ' With roeContinue, QuickBooks keeps processing the remaining requests after one fails
            ' and reports the error in that request's status instead of stopping the whole set.
            requestMsgSet.Attributes.OnError = Interop.QBFC8.ENRqOnError.roeContinue
            BuildBillAddRq(requestMsgSet, _purchase)

            Dim responseMsgSet As Interop.QBFC8.IMsgSetResponse = sessionManager.DoRequests(requestMsgSet)
            If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                ' Only one request was appended, so index 0 is the bill's response.
                ret = responseMsgSet.ResponseList.GetAt(0)
            End If
        Catch ex As System.Exception
            Throw New QuickBooksException("Error occurred during create a bill. " & vbCrLf & ex.Message, ex)
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Appends one bill for the purchase's SupplierCode, with one item line per entry in
    ''' PurchaseAmtsCollection; a Nothing collection yields a bill with no item lines.
    ''' </summary>
    Public Shared Sub BuildBillAddRq(requestMsgSet As Interop.QBFC8.IMsgSetRequest, _purchase As ValsaVex.Data.Purchase)
        Dim billAdd As Interop.QBFC8.IBillAdd = requestMsgSet.AppendBillAddRq()
        billAdd.VendorRef.FullName.SetValue(_purchase.SupplierCode)

        ' The AP account is set only when the setting exists and is non-empty; otherwise the field
        ' is left out of the request.
        If ConfigurationManager.AppSettings("AccountsPayable") IsNot Nothing AndAlso ConfigurationManager.AppSettings("AccountsPayable") <> String.Empty Then
            billAdd.APAccountRef.FullName.SetValue(ConfigurationManager.AppSettings("AccountsPayable"))
        End If

        billAdd.TxnDate.SetValue(_purchase.Date)
        billAdd.DueDate.SetValue(_purchase.Date)
        ' RefNumber is set even when Invoiceno is empty, whereas the single-amount overload skips
        ' an empty one.
        billAdd.RefNumber.SetValue(_purchase.Invoiceno)

        If _purchase.PurchaseAmtsCollection IsNot Nothing Then
            Dim itemLineAdd As Interop.QBFC8.IORItemLineAdd
            For Each _purchaseamt As ValsaVex.Data.PurchaseAmts In _purchase.PurchaseAmtsCollection
                itemLineAdd = billAdd.ORItemLineAddList.Append()
                itemLineAdd.ItemLineAdd.ItemRef.FullName.SetValue(_purchaseamt.ItemCode)
                itemLineAdd.ItemLineAdd.Desc.SetValue(_purchaseamt.ItemDescription)
                ' A signed subtotal becomes a quantity times a positive cost: 25.50 gives quantity
                ' 1 and cost 25.50, and -25.50 gives quantity -1 and cost 25.50. A zero subtotal
                ' falls into the else branch and gives quantity -1 with cost 0.
                If _purchaseamt.Subtotal > 0 Then
                    itemLineAdd.ItemLineAdd.Quantity.SetValue(1)
                    itemLineAdd.ItemLineAdd.Cost.SetValue(Convert.ToDouble(_purchaseamt.Subtotal))
                Else
                    itemLineAdd.ItemLineAdd.Quantity.SetValue(-1)
                    itemLineAdd.ItemLineAdd.Cost.SetValue(Convert.ToDouble(_purchaseamt.Subtotal * -1))
                End If
                ' Location is used as the line's class, and the tax code is added only when it is
                ' non-empty.
                itemLineAdd.ItemLineAdd.ClassRef.FullName.SetValue(_purchaseamt.Location)
                If _purchaseamt.TaxCode <> String.Empty Then itemLineAdd.ItemLineAdd.SalesTaxCodeRef.FullName.SetValue(_purchaseamt.TaxCode)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the single-argument Insert, but the bill holds only the one given amount line.
    ''' </summary>
    Public Shared Function Insert(_purchase As ValsaVex.Data.Purchase, _purchaseAmt As ValsaVex.Data.PurchaseAmts) As Interop.QBFC8.IResponse
        Dim ret As Interop.QBFC8.IResponse = Nothing
        Try
            Dim requestMsgSet As Interop.QBFC8.IMsgSetRequest = sessionManager.CreateMsgSetRequest("AU", 6, 1)
            requestMsgSet.Attributes.OnError = Interop.QBFC8.ENRqOnError.roeContinue
            BuildBillAddRq(requestMsgSet, _purchase, _purchaseAmt)

            Dim responseMsgSet As Interop.QBFC8.IMsgSetResponse = sessionManager.DoRequests(requestMsgSet)
            If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                ret = responseMsgSet.ResponseList.GetAt(0)
            End If
        Catch ex As System.Exception
            Throw New QuickBooksException("Error occurred during create a bill. " & vbCrLf & ex.Message, ex)
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' The vendor comes from the amount's SupplierCode rather than the purchase's, and the bill
    ''' gets exactly one item line.
    ''' </summary>
    Public Shared Sub BuildBillAddRq(requestMsgSet As Interop.QBFC8.IMsgSetRequest, _purchase As ValsaVex.Data.Purchase, _purchaseAmt As ValsaVex.Data.PurchaseAmts)
        Dim billAdd As Interop.QBFC8.IBillAdd = requestMsgSet.AppendBillAddRq()
        billAdd.VendorRef.FullName.SetValue(_purchaseAmt.SupplierCode)

        If ConfigurationManager.AppSettings("AccountsPayable") IsNot Nothing AndAlso ConfigurationManager.AppSettings("AccountsPayable") <> String.Empty Then
            billAdd.APAccountRef.FullName.SetValue(ConfigurationManager.AppSettings("AccountsPayable"))
        End If

        billAdd.TxnDate.SetValue(_purchase.Date)
        billAdd.DueDate.SetValue(_purchase.Date)
        ' An empty invoice number leaves RefNumber unset in this overload.
        If _purchase.Invoiceno <> String.Empty Then billAdd.RefNumber.SetValue(_purchase.Invoiceno)

        Dim itemLineAdd As Interop.QBFC8.IORItemLineAdd
        itemLineAdd = billAdd.ORItemLineAddList.Append()
        itemLineAdd.ItemLineAdd.ItemRef.FullName.SetValue(_purchaseAmt.ItemCode)
        itemLineAdd.ItemLineAdd.Desc.SetValue(_purchaseAmt.ItemDescription)
        ' Same sign handling as the collection overload: a negative or zero subtotal becomes
        ' quantity -1 with the negated subtotal as cost.
        If _purchaseAmt.Subtotal > 0 Then
            itemLineAdd.ItemLineAdd.Quantity.SetValue(1)
            itemLineAdd.ItemLineAdd.Cost.SetValue(Convert.ToDouble(_purchaseAmt.Subtotal))
        Else
            itemLineAdd.ItemLineAdd.Quantity.SetValue(-1)
            itemLineAdd.ItemLineAdd.Cost.SetValue(Convert.ToDouble(_purchaseAmt.Subtotal * -1))
        End If
        itemLineAdd.ItemLineAdd.ClassRef.FullName.SetValue(_purchaseAmt.Location)
        If _purchaseAmt.TaxCode <> String.Empty Then itemLineAdd.ItemLineAdd.SalesTaxCodeRef.FullName.SetValue(_purchaseAmt.TaxCode)

    End Sub

    ''' <summary>
    ''' Appends one bill for the given supplier code and keeps only the purchase lines whose
    ''' SupplierCode equals that code. Calling it once per distinct supplier can therefore split a
    ''' mixed purchase into one bill per supplier inside the same request set.
    ''' </summary>
    Public Shared Sub BuildBillAddRq(requestMsgSet As Interop.QBFC8.IMsgSetRequest, _purchase As ValsaVex.Data.Purchase, _suppliercode As String)
        Dim billAdd As Interop.QBFC8.IBillAdd = requestMsgSet.AppendBillAddRq()
        billAdd.VendorRef.FullName.SetValue(_suppliercode)

        If ConfigurationManager.AppSettings("AccountsPayable") IsNot Nothing AndAlso ConfigurationManager.AppSettings("AccountsPayable") <> String.Empty Then
            billAdd.APAccountRef.FullName.SetValue(ConfigurationManager.AppSettings("AccountsPayable"))
        End If
        billAdd.TxnDate.SetValue(_purchase.Date)
        billAdd.DueDate.SetValue(_purchase.Date)
        billAdd.RefNumber.SetValue(_purchase.Invoiceno)

        If _purchase.PurchaseAmtsCollection IsNot Nothing Then

            Dim itemLineAdd As Interop.QBFC8.IORItemLineAdd

            For Each _purchaseAmt As ValsaVex.Data.PurchaseAmts In _purchase.PurchaseAmtsCollection
                If _purchaseAmt.SupplierCode = _suppliercode Then
                    ' Zero subtotals are skipped, so no line is appended for them. Of the two
                    ' inner branches exactly one runs; for example, -8 gives quantity -1 and cost
                    ' 8.
                    If _purchaseAmt.Subtotal <> 0 Then
                        itemLineAdd = billAdd.ORItemLineAddList.Append()
                        itemLineAdd.ItemLineAdd.ItemRef.FullName.SetValue(_purchaseAmt.ItemCode)
                        itemLineAdd.ItemLineAdd.Desc.SetValue(_purchaseAmt.ItemDescription)
                        If _purchaseAmt.Subtotal > 0 Then
                            itemLineAdd.ItemLineAdd.Quantity.SetValue(1)
                            itemLineAdd.ItemLineAdd.Cost.SetValue(Convert.ToDouble(_purchaseAmt.Subtotal))
                        ElseIf _purchaseAmt.Subtotal < 0 Then
                            itemLineAdd.ItemLineAdd.Quantity.SetValue(-1)
                            itemLineAdd.ItemLineAdd.Cost.SetValue(Convert.ToDouble(_purchaseAmt.Subtotal * -1))
                        End If
                        itemLineAdd.ItemLineAdd.ClassRef.FullName.SetValue(_purchaseAmt.Location)
                        If _purchaseAmt.TaxCode <> String.Empty Then itemLineAdd.ItemLineAdd.SalesTaxCodeRef.FullName.SetValue(_purchaseAmt.TaxCode)
                    End If
                End If
            Next
        End If

    End Sub

End Class
End Namespace
