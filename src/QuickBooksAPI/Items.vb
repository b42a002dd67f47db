' Looks up QuickBooks items by full name. Existed checks that an item exists, Load fetches the
' full record, and three helpers read tax-code information from that record. Each lookup builds a
' one-request set with BuildItemQueryRq and sends it through the shared sessionManager. The
' tax-code helpers each call Load, so every call is a separate round trip. Errors during a round
' trip are rethrown as QuickBooksException with the original as the inner exception.
Imports Interop.QBFC8

Namespace QuickBooksAPI
Public Class Items
    ''' <summary>
    ''' Asks only for the ListID of the named item and treats status code 0 as found. Any other
    ''' status, including a warning, gives False, and the response detail is never read.
    ''' </summary>
    Public Shared Function Existed(ByVal ItemNumber As String) As Boolean
        Dim result As Boolean = False
        Try
            Dim requestMsgSet As IMsgSetRequest = sessionManager.CreateMsgSetRequest("AU", 6, 1)
            requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue

            BuildItemQueryRq(requestMsgSet, ItemNumber, True)

            Dim responseMsgSet As IMsgSetResponse = sessionManager.DoRequests(requestMsgSet)

            If Not responseMsgSet Is Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                Dim response As IResponse = responseMsgSet.ResponseList.GetAt(0)

                If response.StatusCode = 0 Then
                    result = True
                End If
            End If
        Catch e As Exception
            Throw New QuickBooksException("Error occurred during checking item number. " + vbCrLf + e.Message, e)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Fetches the complete item record and returns the first match, or Nothing when the reply has
    ''' no detail. The record is a variant whose ortype says which kind of item it holds.
    ''' </summary>
    Public Shared Function Load(ByVal ItemNumber As String) As IORItemRet
        Dim result As IORItemRet = Nothing

        Try
            Dim requestMsgSet As IMsgSetRequest = sessionManager.CreateMsgSetRequest("AU", 6, 1)
            requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue

            BuildItemQueryRq(requestMsgSet, ItemNumber, False)

            Dim responseMsgSet As IMsgSetResponse = sessionManager.DoRequests(requestMsgSet)

            If Not responseMsgSet Is Nothing AndAlso responseMsgSet.ResponseList.Count > 0 AndAlso _
               Not responseMsgSet.ResponseList.GetAt(0).Detail Is Nothing Then
                result = CType(responseMsgSet.ResponseList.GetAt(0).Detail, IORItemRetList).GetAt(0)
            End If
        Catch e As Exception
            Throw New QuickBooksException("Error occurred during loading item number. " + vbCrLf + e.Message, e)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' For inventory, non-inventory, service and other-charge items, returns the name of the sales
    ''' tax code. For a sales-tax item, returns the item's own name. The result is an empty string
    ''' when the item is not found, when no tax code is set, or when the kind matches none of these.
    ''' </summary>
    Public Shared Function GetItemsTaxCode(ByVal ItemNumber As String) As String
        Dim itemsTaxCode As String = String.Empty
        Dim qbItem As IORItemRet = Load(ItemNumber)
        If Not qbItem Is Nothing Then
            Select Case qbItem.ortype
                Case ENORItemRet.orirItemInventoryRet
                    If Not qbItem Is Nothing AndAlso Not qbItem.ItemInventoryRet Is Nothing AndAlso Not qbItem.ItemInventoryRet.SalesTaxCodeRef Is Nothing Then
                        itemsTaxCode = qbItem.ItemInventoryRet.SalesTaxCodeRef.FullName.GetValue()
                    End If
                Case ENORItemRet.orirItemNonInventoryRet
                    If Not qbItem Is Nothing AndAlso Not qbItem.ItemNonInventoryRet Is Nothing AndAlso Not qbItem.ItemNonInventoryRet.SalesTaxCodeRef Is Nothing Then
                        itemsTaxCode = qbItem.ItemNonInventoryRet.SalesTaxCodeRef.FullName.GetValue()
                    End If
                Case ENORItemRet.orirItemServiceRet
                    If Not qbItem Is Nothing AndAlso Not qbItem.ItemServiceRet Is Nothing AndAlso Not qbItem.ItemServiceRet.SalesTaxCodeRef Is Nothing Then
                        itemsTaxCode = qbItem.ItemServiceRet.SalesTaxCodeRef.FullName.GetValue()
                    End If
                Case ENORItemRet.orirItemOtherChargeRet
                    If Not qbItem Is Nothing AndAlso Not qbItem.ItemOtherChargeRet Is Nothing AndAlso Not qbItem.ItemOtherChargeRet.SalesTaxCodeRef Is Nothing Then
                        itemsTaxCode = qbItem.ItemOtherChargeRet.SalesTaxCodeRef.FullName.GetValue()
                    End If
                ' Every other ortype lands here. The name is read only when the record actually
                ' holds ItemSalesTaxRet, so any other kind yields an empty string.
                Case Else
                    If Not qbItem Is Nothing AndAlso Not qbItem.ItemSalesTaxRet Is Nothing AndAlso Not qbItem.ItemSalesTaxRet.Name Is Nothing Then
                        itemsTaxCode = qbItem.ItemSalesTaxRet.Name.GetValue()
                    End If
            End Select
        End If
        Return itemsTaxCode
    End Function

    ''' <summary>
    ''' Only inventory items are checked for a purchase tax code. Any other kind, a missing item or
    ''' a missing reference gives Nothing.
    ''' </summary>
    Public Shared Function GetItemsPurchTaxCodeRef(ByVal ItemNumber As String) As IQBBaseRef
        Dim itemsTaxCodeRef As IQBBaseRef = Nothing
        Dim qbItem As IORItemRet = Load(ItemNumber)
        If Not qbItem Is Nothing Then
            Select Case qbItem.ortype
                Case ENORItemRet.orirItemInventoryRet
                    If Not qbItem Is Nothing AndAlso Not qbItem.ItemInventoryRet Is Nothing AndAlso Not qbItem.ItemInventoryRet.PurchaseTaxCodeRef Is Nothing Then itemsTaxCodeRef = qbItem.ItemInventoryRet.PurchaseTaxCodeRef
                    Exit Select
            End Select
        End If
        Return itemsTaxCodeRef
    End Function

    ''' <summary>
    ''' Uses the same branches as GetItemsTaxCode but returns the reference instead of its name. A
    ''' sales-tax item is no reference, so it gives Nothing.
    ''' </summary>
    Public Shared Function GetItemsTaxCodeRef(ByVal ItemNumber As String) As IQBBaseRef
        Dim itemsTaxCodeRef As IQBBaseRef = Nothing
        Dim qbItem As IORItemRet = Load(ItemNumber)
        If Not qbItem Is Nothing Then
            Select Case qbItem.ortype
                Case ENORItemRet.orirItemInventoryRet
                    ' Unlike GetItemsTaxCode, the reference is returned without a null check, so
                    ' an item with no sales tax code also gives Nothing.
                    If Not qbItem Is Nothing AndAlso Not qbItem.ItemInventoryRet Is Nothing Then
                        itemsTaxCodeRef = qbItem.ItemInventoryRet.SalesTaxCodeRef
                    End If
                Case ENORItemRet.orirItemNonInventoryRet
                    If Not qbItem Is Nothing AndAlso Not qbItem.ItemNonInventoryRet Is Nothing Then
                        itemsTaxCodeRef = qbItem.ItemNonInventoryRet.SalesTaxCodeRef
                    End If
                Case ENORItemRet.orirItemServiceRet
                    If Not qbItem Is Nothing AndAlso Not qbItem.ItemServiceRet Is Nothing Then
                        itemsTaxCodeRef = qbItem.ItemServiceRet.SalesTaxCodeRef
                    End If
                Case ENORItemRet.orirItemOtherChargeRet
                    If Not qbItem Is Nothing AndAlso Not qbItem.ItemOtherChargeRet Is Nothing Then
                        itemsTaxCodeRef = qbItem.ItemOtherChargeRet.SalesTaxCodeRef
                    End If
                Case Else
                    If Not qbItem Is Nothing AndAlso Not qbItem.ItemSalesTaxRet Is Nothing Then
                        itemsTaxCodeRef = TryCast(qbItem.ItemSalesTaxRet, IQBBaseRef)
                    End If
            End Select
        End If
        Return itemsTaxCodeRef
    End Function

    ''' <summary>
    ''' Matches the item by its full name. When isLimitedDetails is True, the reply is limited to
    ''' ListID, which is all Existed reads.
    ''' </summary>
    Private Shared Sub BuildItemQueryRq(ByVal requestMsgSet As IMsgSetRequest, ByVal ItemNumber As String, Optional ByVal isLimitedDetails As Boolean = False)
        Dim itemQuery As IItemQuery = requestMsgSet.AppendItemQueryRq()
        itemQuery.ORListQuery.FullNameList.Add(ItemNumber)

        If isLimitedDetails Then
            itemQuery.IncludeRetElementList.Add("ListID")
        End If
    End Sub
End Class
End Namespace
