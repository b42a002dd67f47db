' Creates QuickBooks bills from purchase records through the QBFC request and response objects.
' Each Insert overload opens a new request set, has the matching BuildBillAddRq overload append
' one BillAdd request, sends the set through sessionManager and returns the first response without
' looking at its status. The BuildBillAddRq overloads only fill in the request. The first writes
' every purchase line, the second writes one given line, and the third writes only the non-zero
' lines of one supplier. All three read the payables account from the AccountsPayable app setting
' and use the purchase date as both transaction date and due date.
Imports Interop.QBFC8
Imports WindowsApplication1.ValsaVex.Data
Imports System.Data.SqlClient
Imports System.Configuration
Namespace QuickBooksAPI
    Public Class BillAdd
        ''' <summary>
        ''' Returns Nothing when the response set is missing or empty. The response status is not
        ''' checked here, so the caller must inspect it to know whether the bill was accepted.
        ''' </summary>
        Public Shared Function Insert(ByVal _purchase As Purchase) As IResponse
            Dim _response As IResponse = Nothing

            Try
                ' Create the message set request object to the hosting application file
                Dim requestMsgSet As IMsgSetRequest = sessionManager.CreateMsgSetRequest("AU", 6, 1)
                ' roeStop makes QuickBooks stop at the first failing request in the set. Only one
                ' request is appended here, so it matters only if more requests are added to this
                ' set.
                requestMsgSet.Attributes.OnError = ENRqOnError.roeStop

                ' Build the message set request
                BuildBillAddRq(requestMsgSet, _purchase)
                'Send the request and get the response from QuickBooks 
                Dim responseMsgSet As IMsgSetResponse
                responseMsgSet = sessionManager.DoRequests(requestMsgSet)
                If Not responseMsgSet Is Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                    ' Only one request was appended, so index 0 holds the bill's response.
                    _response = responseMsgSet.ResponseList.GetAt(0)
                End If
            Catch ex As Exception
                ' Any failure while building or sending is rethrown as QuickBooksException. The
                ' original message is appended on a new line and the original exception is kept as
                ' the inner exception.
                Throw New QuickBooksException("Error occurred during create a bill. " & vbCrLf & ex.Message, ex)
            End Try

            Return _response
        End Function

        ''' <summary>
        ''' Writes one bill with one item line per entry of PurchaseAmtsCollection, and takes the
        ''' vendor from the purchase's SupplierCode. A Nothing collection leaves the bill with no
        ''' item lines.
        ''' </summary>
        Public Shared Sub BuildBillAddRq(ByVal requestMsgSet As IMsgSetRequest, ByVal _purchase As Purchase)
            Dim BillAddRq As IBillAdd = requestMsgSet.AppendBillAddRq
            BillAddRq.VendorRef.FullName.SetValue(_purchase.SupplierCode)
            ' The payables account is written only when the AccountsPayable setting exists and is
            ' non-empty; otherwise the field is left unset.
            If Not ConfigurationManager.AppSettings("AccountsPayable") Is Nothing AndAlso Not ConfigurationManager.AppSettings("AccountsPayable") = String.Empty Then
                BillAddRq.APAccountRef.FullName.SetValue(ConfigurationManager.AppSettings("AccountsPayable"))
            End If
            BillAddRq.TxnDate.SetValue(_purchase.Date)
            ' The due date is the same as the transaction date.
            BillAddRq.DueDate.SetValue(_purchase.Date)
            BillAddRq.RefNumber.SetValue(_purchase.Invoiceno)
            If Not _purchase.PurchaseAmtsCollection Is Nothing Then
                For Each item As PurchaseAmts In _purchase.PurchaseAmtsCollection
                    Dim OrderDetailLine As IORItemLineAdd = BillAddRq.ORItemLineAddList.Append
                    OrderDetailLine.ItemLineAdd.ItemRef.FullName.SetValue(item.ItemCode)
                    OrderDetailLine.ItemLineAdd.Desc.SetValue(item.ItemDescription)
                    ' The sign is carried in the quantity and the cost stays positive. A subtotal
                    ' of 80 gives quantity 1 and cost 80, while -25.5 gives quantity -1 and cost
                    ' 25.5, so the line still totals -25.5. A zero subtotal falls into the Else
                    ' branch and becomes quantity -1 with cost 0.
                    If item.Subtotal > 0 Then
                        OrderDetailLine.ItemLineAdd.Quantity.SetValue(1)
                        OrderDetailLine.ItemLineAdd.Cost.SetValue(CDbl(item.Subtotal))
                    Else
                        OrderDetailLine.ItemLineAdd.Quantity.SetValue(-1)
                        OrderDetailLine.ItemLineAdd.Cost.SetValue(CDbl(item.Subtotal * -1))
                    End If
                    ' The line's Location is written as its class.
                    OrderDetailLine.ItemLineAdd.ClassRef.FullName.SetValue(item.Location)
                    ' The VB = operator treats Nothing as equal to an empty string, so a missing
                    ' tax code also leaves the line's tax code unset.
                    If Not item.TaxCode = String.Empty Then
                        OrderDetailLine.ItemLineAdd.SalesTaxCodeRef.FullName.SetValue(item.TaxCode)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Follows the same flow as the single-argument Insert. Passing a PurchaseAmts makes
        ''' overload resolution pick the BuildBillAddRq that writes just that one line.
        ''' </summary>
        Public Shared Function Insert(ByVal _purchase As Purchase, ByVal _purchaseAmt As PurchaseAmts) As IResponse
            Dim _response As IResponse = Nothing

            Try
                ' Create the message set request object to the hosting application file
                Dim requestMsgSet As IMsgSetRequest = sessionManager.CreateMsgSetRequest("AU", 6, 1)
                requestMsgSet.Attributes.OnError = ENRqOnError.roeStop

                ' Build the message set request
                BuildBillAddRq(requestMsgSet, _purchase, _purchaseAmt)
                'Send the request and get the response from QuickBooks 
                Dim responseMsgSet As IMsgSetResponse
                responseMsgSet = sessionManager.DoRequests(requestMsgSet)
                If Not responseMsgSet Is Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                    _response = responseMsgSet.ResponseList.GetAt(0)
                End If
            Catch ex As Exception
                Throw New QuickBooksException("Error occurred during create a bill. " & vbCrLf & ex.Message, ex)
            End Try

            Return _response
        End Function

        Public Shared Sub BuildBillAddRq(ByVal requestMsgSet As IMsgSetRequest, ByVal _purchase As Purchase, ByVal _purchaseAmt As PurchaseAmts)
            Dim BillAddRq As IBillAdd = requestMsgSet.AppendBillAddRq
            ' The vendor comes from the line's SupplierCode, not the purchase's. A purchase can
            ' therefore be billed per supplier by calling this once for each line.
            BillAddRq.VendorRef.FullName.SetValue(_purchaseAmt.SupplierCode)
            If Not ConfigurationManager.AppSettings("AccountsPayable") Is Nothing AndAlso Not ConfigurationManager.AppSettings("AccountsPayable") = String.Empty Then
                BillAddRq.APAccountRef.FullName.SetValue(ConfigurationManager.AppSettings("AccountsPayable"))
            End If
            BillAddRq.TxnDate.SetValue(_purchase.Date)
            BillAddRq.DueDate.SetValue(_purchase.Date)
            ' Unlike the collection overload, an empty or Nothing invoice number leaves RefNumber
            ' unset instead of writing it.
            If Not _purchase.Invoiceno = String.Empty Then
                BillAddRq.RefNumber.SetValue(_purchase.Invoiceno)
            End If
            Dim OrderDetailLine As IORItemLineAdd = BillAddRq.ORItemLineAddList.Append
            OrderDetailLine.ItemLineAdd.ItemRef.FullName.SetValue(_purchaseAmt.ItemCode)
            OrderDetailLine.ItemLineAdd.Desc.SetValue(_purchaseAmt.ItemDescription)
            ' Uses the same sign rule as the collection overload: a positive subtotal gives
            ' quantity 1, and anything else gives quantity -1 with the negated subtotal as cost.
            If _purchaseAmt.Subtotal > 0 Then
                OrderDetailLine.ItemLineAdd.Quantity.SetValue(1)
                OrderDetailLine.ItemLineAdd.Cost.SetValue(CDbl(_purchaseAmt.Subtotal))
            Else
                OrderDetailLine.ItemLineAdd.Quantity.SetValue(-1)
                OrderDetailLine.ItemLineAdd.Cost.SetValue(CDbl(_purchaseAmt.Subtotal * -1))
            End If
            OrderDetailLine.ItemLineAdd.ClassRef.FullName.SetValue(_purchaseAmt.Location)
            If Not _purchaseAmt.TaxCode = String.Empty Then
                OrderDetailLine.ItemLineAdd.SalesTaxCodeRef.FullName.SetValue(_purchaseAmt.TaxCode)
            End If

        End Sub

        ''' <summary>
        ''' Builds a bill for a single supplier from a purchase whose lines may belong to several
        ''' suppliers. The vendor is the given code, and only lines carrying that code are written.
        ''' </summary>
        Public Shared Sub BuildBillAddRq(ByVal requestMsgSet As IMsgSetRequest, ByVal _purchase As Purchase, ByVal _suppliercode As String)
            Dim BillAddRq As IBillAdd = requestMsgSet.AppendBillAddRq
            BillAddRq.VendorRef.FullName.SetValue(_suppliercode)
            If Not ConfigurationManager.AppSettings("AccountsPayable") Is Nothing AndAlso Not ConfigurationManager.AppSettings("AccountsPayable") = String.Empty Then
                BillAddRq.APAccountRef.FullName.SetValue(ConfigurationManager.AppSettings("AccountsPayable"))
            End If
            BillAddRq.TxnDate.SetValue(_purchase.Date)
            BillAddRq.DueDate.SetValue(_purchase.Date)
            BillAddRq.RefNumber.SetValue(_purchase.Invoiceno)
            If Not _purchase.PurchaseAmtsCollection Is Nothing Then
                For Each item As PurchaseAmts In _purchase.PurchaseAmtsCollection
                    ' Lines of other suppliers and lines with a zero subtotal are skipped. For
                    ' items A:100, B:50 and A:0 with code "A", the bill gets one line costing 100.
                    ' If nothing matches, the bill is still appended but has no item lines.
                    If item.SupplierCode = _suppliercode AndAlso Not item.Subtotal = 0 Then
                        Dim OrderDetailLine As IORItemLineAdd = BillAddRq.ORItemLineAddList.Append
                        OrderDetailLine.ItemLineAdd.ItemRef.FullName.SetValue(item.ItemCode)
                        OrderDetailLine.ItemLineAdd.Desc.SetValue(item.ItemDescription)
                        ' Zero was filtered out above, so exactly one of these branches runs. A
                        ' negative subtotal becomes quantity -1 with a positive cost.
                        If item.Subtotal > 0 Then
                            OrderDetailLine.ItemLineAdd.Quantity.SetValue(1)
                            OrderDetailLine.ItemLineAdd.Cost.SetValue(CDbl(item.Subtotal))
                        ElseIf item.Subtotal < 0 Then
                            OrderDetailLine.ItemLineAdd.Quantity.SetValue(-1)
                            OrderDetailLine.ItemLineAdd.Cost.SetValue(CDbl(item.Subtotal * -1))
                        End If
                        OrderDetailLine.ItemLineAdd.ClassRef.FullName.SetValue(item.Location)
                        If Not item.TaxCode = String.Empty Then
                            OrderDetailLine.ItemLineAdd.SalesTaxCodeRef.FullName.SetValue(item.TaxCode)
                        End If

                    End If

                Next
            End If
        End Sub

    End Class
End Namespace
