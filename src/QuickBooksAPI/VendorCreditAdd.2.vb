' Builds and sends QuickBooks vendor credits from a purchase record. Each builder appends one
' VendorCreditAdd, taking the date and reference number from the purchase and the accounts payable
' account from the AccountsPayable app setting, and turns purchase amount lines into item lines
' with quantity 1 and a sign-flipped cost. The overloads differ in which lines go on the credit
' and which vendor it is charged to: all lines under the purchase supplier, one given line under
' its own supplier, or only the lines of one supplier code. The Insert methods send the set on
' Utility.sessionManager and return the first response without checking its status.
Imports System.Configuration
Imports WindowsApplication1.ValsaVex.Data
Imports Interop.QBFC8

Namespace QuickBooksAPI
    Public Class VendorCreditAdd
        ''' <summary>
        ''' Sends one credit holding every amount line of the purchase and returns the first
        ''' response or Nothing; callers must check StatusCode themselves.
        ''' </summary>
        Public Shared Function Insert(ByVal _purchase As WindowsApplication1.ValsaVex.Data.Purchase) As IResponse
            Dim res As IResponse = Nothing
            Try
                Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
                requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue
                BuildVendorCreditAddRq(requestMsgSet, _purchase)
                Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)
                If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                    res = responseMsgSet.ResponseList.GetAt(0)
                End If
            Catch ex As Exception
                Throw New QuickBooksException("Error occurred during create a vendor credit. " & Environment.NewLine & ex.Message, ex)
            End Try
            Return res
        End Function

        Public Shared Sub BuildVendorCreditAddRq(ByVal requestMsgSet As IMsgSetRequest, ByVal _purchase As WindowsApplication1.ValsaVex.Data.Purchase)
            Dim VendorCreditAdd As IVendorCreditAdd = requestMsgSet.AppendVendorCreditAddRq
            VendorCreditAdd.VendorRef.FullName.SetValue(_purchase.SupplierCode)
            ' The AP account is set only when the setting is present and non-empty; otherwise the
            ' field is left out of the request.
            If ConfigurationManager.AppSettings("AccountsPayable") IsNot Nothing AndAlso ConfigurationManager.AppSettings("AccountsPayable") <> String.Empty Then
                VendorCreditAdd.APAccountRef.FullName.SetValue(ConfigurationManager.AppSettings("AccountsPayable"))
            End If
            VendorCreditAdd.TxnDate.SetValue(_purchase.Date)
            ' An empty or Nothing invoice number (VB string comparison treats them as equal)
            ' leaves RefNumber unset.
            If _purchase.Invoiceno <> String.Empty Then
                VendorCreditAdd.RefNumber.SetValue(_purchase.Invoiceno)
            End If
            ' A purchase with no amount collection still produces a credit header with no lines.
            If _purchase.PurchaseAmtsCollection IsNot Nothing Then
                For Each _purchaseAmt As PurchaseAmts In _purchase.PurchaseAmtsCollection
                    Dim itemLine As IORItemLineAdd = VendorCreditAdd.ORItemLineAddList.Append
                    itemLine.ItemLineAdd.ItemRef.FullName.SetValue(_purchaseAmt.ItemCode)
                    itemLine.ItemLineAdd.Desc.SetValue(_purchaseAmt.ItemDescription)
                    ' Quantity is fixed at 1 so the cost carries the whole line amount, negated: a
                    ' subtotal of -25.00 becomes a cost of 25.00, and 40.00 becomes -40.00.
                    itemLine.ItemLineAdd.Quantity.SetValue(1)
                    itemLine.ItemLineAdd.Cost.SetValue(_purchaseAmt.Subtotal * (-1))
                    ' Location is sent as the class on every line, whatever its value.
                    itemLine.ItemLineAdd.ClassRef.FullName.SetValue(_purchaseAmt.Location)
                    ' A tax code is set only when non-empty; otherwise the line has no sales tax
                    ' code reference.
                    If _purchaseAmt.TaxCode <> String.Empty Then
                        itemLine.ItemLineAdd.SalesTaxCodeRef.FullName.SetValue(_purchaseAmt.TaxCode)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Sends a credit with exactly one line, charged to that line's own supplier rather than
        ''' the purchase's; as with the other Insert, the status is left to the caller.
        ''' </summary>
        Public Shared Function Insert(ByVal _purchase As WindowsApplication1.ValsaVex.Data.Purchase, ByVal _purchaseAmt As WindowsApplication1.ValsaVex.Data.PurchaseAmts) As IResponse
            Dim res As IResponse = Nothing
            Try
                Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
                requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue
                BuildVendorCreditAddRq(requestMsgSet, _purchase, _purchaseAmt)
                Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)
                If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                    res = responseMsgSet.ResponseList.GetAt(0)
                End If
            Catch ex As Exception
                Throw New QuickBooksException("Error occurred during create a vendor credit. " & Environment.NewLine & ex.Message, ex)
            End Try
            Return res
        End Function

        Public Shared Sub BuildVendorCreditAddRq(ByVal requestMsgSet As IMsgSetRequest, ByVal _purchase As WindowsApplication1.ValsaVex.Data.Purchase, ByVal _purchaseAmt As WindowsApplication1.ValsaVex.Data.PurchaseAmts)
            Dim VendorCreditAdd As IVendorCreditAdd = requestMsgSet.AppendVendorCreditAddRq
            ' The vendor comes from the amount line, so a purchase whose lines belong to several
            ' suppliers can be credited line by line.
            VendorCreditAdd.VendorRef.FullName.SetValue(_purchaseAmt.SupplierCode)
            If ConfigurationManager.AppSettings("AccountsPayable") IsNot Nothing AndAlso ConfigurationManager.AppSettings("AccountsPayable") <> String.Empty Then
                VendorCreditAdd.APAccountRef.FullName.SetValue(ConfigurationManager.AppSettings("AccountsPayable"))
            End If
            VendorCreditAdd.TxnDate.SetValue(_purchase.Date)
            If _purchase.Invoiceno <> String.Empty Then
                VendorCreditAdd.RefNumber.SetValue(_purchase.Invoiceno)
            End If
            Dim itemLine As IORItemLineAdd = VendorCreditAdd.ORItemLineAddList.Append
            itemLine.ItemLineAdd.ItemRef.FullName.SetValue(_purchaseAmt.ItemCode)
            itemLine.ItemLineAdd.Desc.SetValue(_purchaseAmt.ItemDescription)
            itemLine.ItemLineAdd.Quantity.SetValue(1)
            itemLine.ItemLineAdd.Cost.SetValue(_purchaseAmt.Subtotal * (-1))
            itemLine.ItemLineAdd.ClassRef.FullName.SetValue(_purchaseAmt.Location)
            If _purchaseAmt.TaxCode <> String.Empty Then
                itemLine.ItemLineAdd.SalesTaxCodeRef.FullName.SetValue(_purchaseAmt.TaxCode)
            End If
        End Sub

        ''' <summary>
        ''' Builds one credit for the given supplier code and keeps only the purchase lines whose
        ''' SupplierCode equals it, e.g. lines for suppliers S1, S2, S1 with code S1 give a credit
        ''' of two lines. A code that matches no line still yields a credit header with no item
        ''' lines.
        ''' </summary>
        Public Shared Sub BuildVendorCreditAddRq(ByVal requestMsgSet As IMsgSetRequest, ByVal _purchase As WindowsApplication1.ValsaVex.Data.Purchase, ByVal _suppliercode As String)
            Dim VendorCreditAdd As IVendorCreditAdd = requestMsgSet.AppendVendorCreditAddRq
            VendorCreditAdd.VendorRef.FullName.SetValue(_suppliercode)
            If ConfigurationManager.AppSettings("AccountsPayable") IsNot Nothing AndAlso ConfigurationManager.AppSettings("AccountsPayable") <> String.Empty Then
                VendorCreditAdd.APAccountRef.FullName.SetValue(ConfigurationManager.AppSettings("AccountsPayable"))
            End If
            VendorCreditAdd.TxnDate.SetValue(_purchase.Date)
            If _purchase.Invoiceno <> String.Empty Then
                VendorCreditAdd.RefNumber.SetValue(_purchase.Invoiceno)
            End If
            If _purchase.PurchaseAmtsCollection IsNot Nothing Then
                For Each _purchaseAmt As PurchaseAmts In _purchase.PurchaseAmtsCollection
                    If _purchaseAmt.SupplierCode = _suppliercode Then
                        Dim itemLine As IORItemLineAdd = VendorCreditAdd.ORItemLineAddList.Append
                        itemLine.ItemLineAdd.ItemRef.FullName.SetValue(_purchaseAmt.ItemCode)
                        itemLine.ItemLineAdd.Desc.SetValue(_purchaseAmt.ItemDescription)
                        itemLine.ItemLineAdd.Quantity.SetValue(1)
                        itemLine.ItemLineAdd.Cost.SetValue(_purchaseAmt.Subtotal * (-1))
                        itemLine.ItemLineAdd.ClassRef.FullName.SetValue(_purchaseAmt.Location)
                        If _purchaseAmt.TaxCode <> String.Empty Then
                            itemLine.ItemLineAdd.SalesTaxCodeRef.FullName.SetValue(_purchaseAmt.TaxCode)
                        End If
                    End If
                Next
            End If
        End Sub
    End Class
End Namespace
