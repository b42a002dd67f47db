' Builds and sends QuickBooks vendor credits that reverse purchase lines from the application's
' purchase data, using the shared session in Utility. The two Insert overloads each create a
' one-request set, fill it through the matching BuildVendorCreditAddRq overload, and return the
' first response without checking its status. The builders share one header pattern: vendor, an
' optional accounts payable account from app settings, the date and an optional reference number.
' They differ in which purchase lines become item lines, and every line has quantity 1 and a cost
' equal to the negated subtotal.
Imports System
Imports Interop.QBFC8
Imports WindowsApplication1.ValsaVex

Namespace QuickBooksAPI
    Public Class VendorCreditAdd
        ''' <summary>
        ''' Credits the whole purchase to purchase.SupplierCode; callers must inspect StatusCode,
        ''' and Nothing means no response arrived.
        ''' </summary>
        Public Shared Function Insert(ByVal _purchase As ValsaVex.Data.Purchase) As IResponse
            Dim msgResponse As IResponse = Nothing


            Try
                Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)

                requestMsgSet.Attributes.OnError = ENRqOnError.roeStop

                BuildVendorCreditAddRq(requestMsgSet, _purchase)

                Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)
                If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then

                    msgResponse = responseMsgSet.ResponseList.GetAt(0)

                End If

            Catch exc As Exception
                Throw New QuickBooksException("Error occurred during create a vendor credit. " & vbCrLf & exc.Message, exc)
            End Try

            Return msgResponse
        End Function

        ''' <summary>
        ''' Lines come from every PurchaseAmts entry regardless of each entry's own SupplierCode,
        ''' and a Nothing collection yields a credit with no item lines.
        ''' </summary>
        Public Shared Sub BuildVendorCreditAddRq(ByVal requestMsgSet As IMsgSetRequest, ByVal _purchase As ValsaVex.Data.Purchase)
            Dim VendorCreditAdd As IVendorCreditAdd = requestMsgSet.AppendVendorCreditAddRq()

            VendorCreditAdd.VendorRef.FullName.SetValue(_purchase.SupplierCode)

            ' The accounts payable account is set only when the AccountsPayable setting is present
            ' and non-empty; otherwise no AP account reference is sent.
            If System.Configuration.ConfigurationManager.AppSettings("AccountsPayable") IsNot Nothing AndAlso System.Configuration.ConfigurationManager.AppSettings("AccountsPayable") <> String.Empty Then
                VendorCreditAdd.APAccountRef.FullName.SetValue(System.Configuration.ConfigurationManager.AppSettings("AccountsPayable"))
            End If

            VendorCreditAdd.TxnDate.SetValue(_purchase.[Date])
            ' An empty Invoiceno leaves RefNumber unset.
            If _purchase.Invoiceno <> String.Empty Then
                VendorCreditAdd.RefNumber.SetValue(_purchase.Invoiceno)
            End If
            If _purchase.PurchaseAmtsCollection IsNot Nothing Then

                For Each _purchaseAmt As ValsaVex.Data.PurchaseAmts In _purchase.PurchaseAmtsCollection
                    Dim _VendorItemLineAdd As IORItemLineAdd = VendorCreditAdd.ORItemLineAddList.Append()

                    _VendorItemLineAdd.ItemLineAdd.ItemRef.FullName.SetValue(_purchaseAmt.ItemCode)
                    _VendorItemLineAdd.ItemLineAdd.Desc.SetValue(_purchaseAmt.ItemDescription)
                    _VendorItemLineAdd.ItemLineAdd.Quantity.SetValue(1)
                    ' Negating reverses the purchase amount: a Subtotal of 25.50 becomes a cost of
                    ' -25.50, and -10 becomes 10. The result is converted to Double for Cost.
                    _VendorItemLineAdd.ItemLineAdd.Cost.SetValue(Convert.ToDouble(_purchaseAmt.Subtotal * -1))
                    ' The Location value is sent as the class name for the line.
                    _VendorItemLineAdd.ItemLineAdd.ClassRef.FullName.SetValue(_purchaseAmt.Location)

                    ' TaxCode is optional, and an empty value leaves the line without a sales tax
                    ' code reference.
                    If _purchaseAmt.TaxCode <> String.Empty Then
                        _VendorItemLineAdd.ItemLineAdd.SalesTaxCodeRef.FullName.SetValue(_purchaseAmt.TaxCode)

                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Credits a single purchase line; the vendor comes from that line's SupplierCode instead
        ''' of the purchase's, and the response is returned unchecked.
        ''' </summary>
        Public Shared Function Insert(ByVal _purchase As ValsaVex.Data.Purchase, ByVal _purchaseAmt As ValsaVex.Data.PurchaseAmts) As IResponse
            Dim msgResponse As IResponse = Nothing


            Try
                Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)

                requestMsgSet.Attributes.OnError = ENRqOnError.roeStop

                BuildVendorCreditAddRq(requestMsgSet, _purchase, _purchaseAmt)

                Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)
                If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then

                    msgResponse = responseMsgSet.ResponseList.GetAt(0)

                End If

            Catch exc As Exception
                Throw New QuickBooksException("Error occurred during create a vendor credit. " & vbCrLf & exc.Message, exc)
            End Try

            Return msgResponse
        End Function
        ''' <summary>
        ''' Same header as the whole-purchase builder, but with exactly one item line built from
        ''' _purchaseAmt.
        ''' </summary>
        Public Shared Sub BuildVendorCreditAddRq(ByVal requestMsgSet As IMsgSetRequest, ByVal _purchase As ValsaVex.Data.Purchase, ByVal _purchaseAmt As ValsaVex.Data.PurchaseAmts)
            Dim VendorCreditAdd As IVendorCreditAdd = requestMsgSet.AppendVendorCreditAddRq()

            VendorCreditAdd.VendorRef.FullName.SetValue(_purchaseAmt.SupplierCode)

            If System.Configuration.ConfigurationManager.AppSettings("AccountsPayable") IsNot Nothing AndAlso System.Configuration.ConfigurationManager.AppSettings("AccountsPayable") <> String.Empty Then
                VendorCreditAdd.APAccountRef.FullName.SetValue(System.Configuration.ConfigurationManager.AppSettings("AccountsPayable"))
            End If

            VendorCreditAdd.TxnDate.SetValue(_purchase.[Date])
            If _purchase.Invoiceno <> String.Empty Then
                VendorCreditAdd.RefNumber.SetValue(_purchase.Invoiceno)
            End If

            Dim _VendorItemLineAdd As IORItemLineAdd = VendorCreditAdd.ORItemLineAddList.Append()

            _VendorItemLineAdd.ItemLineAdd.ItemRef.FullName.SetValue(_purchaseAmt.ItemCode)
            _VendorItemLineAdd.ItemLineAdd.Desc.SetValue(_purchaseAmt.ItemDescription)
            _VendorItemLineAdd.ItemLineAdd.Quantity.SetValue(1)
            _VendorItemLineAdd.ItemLineAdd.Cost.SetValue(Convert.ToDouble(_purchaseAmt.Subtotal * -1))
            _VendorItemLineAdd.ItemLineAdd.ClassRef.FullName.SetValue(_purchaseAmt.Location)

            If _purchaseAmt.TaxCode <> String.Empty Then
                _VendorItemLineAdd.ItemLineAdd.SalesTaxCodeRef.FullName.SetValue(_purchaseAmt.TaxCode)

            End If

        End Sub

        ''' <summary>
        ''' Builds a credit for one supplier: only entries whose SupplierCode equals _suppliercode
        ''' become lines, so entries for codes A, B and A with _suppliercode A give two lines. A
        ''' purchase split across suppliers needs one call per supplier code.
        ''' </summary>
        Public Shared Sub BuildVendorCreditAddRq(ByVal requestMsgSet As IMsgSetRequest, ByVal _purchase As ValsaVex.Data.Purchase, ByVal _suppliercode As String)
            Dim VendorCreditAdd As IVendorCreditAdd = requestMsgSet.AppendVendorCreditAddRq()

            VendorCreditAdd.VendorRef.FullName.SetValue(_suppliercode)

            If System.Configuration.ConfigurationManager.AppSettings("AccountsPayable") IsNot Nothing AndAlso System.Configuration.ConfigurationManager.AppSettings("AccountsPayable") <> String.Empty Then
                VendorCreditAdd.APAccountRef.FullName.SetValue(System.Configuration.ConfigurationManager.AppSettings("AccountsPayable"))
            End If

            VendorCreditAdd.TxnDate.SetValue(_purchase.[Date])
            If _purchase.Invoiceno <> String.Empty Then
                VendorCreditAdd.RefNumber.SetValue(_purchase.Invoiceno)
            End If
            If _purchase.PurchaseAmtsCollection IsNot Nothing Then
                For Each _purchaseAmt As ValsaVex.Data.PurchaseAmts In _purchase.PurchaseAmtsCollection
                    ' If no entry matches the supplier code, the credit is sent with no item
                    ' lines.
                    If _purchaseAmt.SupplierCode = _suppliercode Then
                        Dim _VendorItemLineAdd As IORItemLineAdd = VendorCreditAdd.ORItemLineAddList.Append()

                        _VendorItemLineAdd.ItemLineAdd.ItemRef.FullName.SetValue(_purchaseAmt.ItemCode)
                        _VendorItemLineAdd.ItemLineAdd.Desc.SetValue(_purchaseAmt.ItemDescription)
                        _VendorItemLineAdd.ItemLineAdd.Quantity.SetValue(1)
                        'Reverse the value
                        _VendorItemLineAdd.ItemLineAdd.Cost.SetValue(Convert.ToDouble(_purchaseAmt.Subtotal * -1))
                        _VendorItemLineAdd.ItemLineAdd.ClassRef.FullName.SetValue(_purchaseAmt.Location)

                        If _purchaseAmt.TaxCode <> String.Empty Then
                            _VendorItemLineAdd.ItemLineAdd.SalesTaxCodeRef.FullName.SetValue(_purchaseAmt.TaxCode)

                        End If
                    End If
                Next
            End If
        End Sub
    End Class
End Namespace
