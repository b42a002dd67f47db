Imports Interop.QBFC8

Namespace QuickBooksAPI
    ''' <summary>
    ''' Item lookups by full name, and the tax codes read from the items found.
    ''' </summary>
    Public Class Items
        ''' <summary>
        ''' A status code of 0 counts as found. Any other status, including "no match", returns
        ''' False rather than throwing.
        ''' </summary>
        Public Shared Function Existed(ByVal ItemNumber As String) As Boolean
            ' Stays False unless the first response reports status 0, so a missing or empty
            ' response set also reads as not found.
            Dim found As Boolean = False
            Try
                ' Each call builds a fresh message set; the arguments are the country code and the
                ' qbXML major and minor version, the same ones Load passes.
                Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
                ' With roeContinue, a failing query is reported through its response's status code
                ' rather than halting the message set, which is what lets this method read the
                ' status instead of catching an error.
                requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue
                ' Only ListID is requested, because existence is all that is checked here.
                BuildItemQueryRq(requestMsgSet, ItemNumber, True)
                Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)
                If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                    ' Only one query was appended to the set, so the first response is the only
                    ' one to inspect.
                    Dim response As IResponse = responseMsgSet.ResponseList.GetAt(0)
                    If response.StatusCode = 0 Then found = True
                End If
            Catch qbEx As Exception
                ' Any failure, from building the request to the session call, is rewrapped with
                ' the original kept as the inner exception, so callers see a QuickBooksException
                ' rather than the raw error.
                Throw New QuickBooksException("Error occurred during checking item number. " + vbCrLf + qbEx.Message, qbEx)
            End Try
            Return found
        End Function

        ''' <summary>
        ''' Returns the first matching item, or Nothing when the response has no detail.
        ''' </summary>
        Public Shared Function Load(ByVal ItemNumber As String) As IORItemRet
            Dim item As IORItemRet = Nothing
            Try
                Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
                requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue

                ' No element filter is passed, so the full item record comes back; the tax-code
                ' readers below depend on that.
                BuildItemQueryRq(requestMsgSet, ItemNumber)
                Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)
                ' Detail is checked before the cast because a response with no records would
                ' otherwise fail on GetAt and be rewrapped as a loading error instead of returning
                ' Nothing.
                If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 AndAlso responseMsgSet.ResponseList.GetAt(0).Detail IsNot Nothing Then
                    ' The detail is a list of item ORs; only its first entry is kept, even if the
                    ' full name matched more than one record.
                    item = DirectCast(responseMsgSet.ResponseList.GetAt(0).Detail, IORItemRetList).GetAt(0)
                End If
            Catch qbEx As Exception
                Throw New QuickBooksException("Error occurred during loading item number. " + vbCrLf + qbEx.Message, qbEx)
            End Try
            Return item
        End Function

        ''' <summary>
        ''' Returns the sales tax code name for inventory, non-inventory, service and other charge
        ''' items. Any other type yields the sales tax item's own name when it is one. A missing
        ''' item gives an empty string. Lookup failures surface as a QuickBooksException from Load.
        ''' </summary>
        Public Shared Function GetItemsTaxCode(ByVal ItemNumber As String) As String
            Dim taxCode As String = String.Empty
            ' Exceptions from Load are not caught here, and a Nothing result skips straight to the
            ' empty-string default.
            Dim _item As IORItemRet = Load(ItemNumber)
            If Not _item Is Nothing Then
                ' ortype says which one of the item-kind members is filled, so each branch reads
                ' only the member for its own kind.
                Select Case _item.ortype
                    Case ENORItemRet.orirItemInventoryRet
                        If Not _item Is Nothing AndAlso Not _item.ItemInventoryRet Is Nothing AndAlso Not _item.ItemInventoryRet.SalesTaxCodeRef Is Nothing Then
                            ' The FullName of the code reference is returned, not its ListID.
                            taxCode = _item.ItemInventoryRet.SalesTaxCodeRef.FullName.GetValue
                        End If
                    Case ENORItemRet.orirItemNonInventoryRet
                        If Not _item Is Nothing AndAlso Not _item.ItemNonInventoryRet Is Nothing AndAlso Not _item.ItemNonInventoryRet.SalesTaxCodeRef Is Nothing Then
                            taxCode = _item.ItemNonInventoryRet.SalesTaxCodeRef.FullName.GetValue
                        End If
                    Case ENORItemRet.orirItemServiceRet
                        If Not _item Is Nothing AndAlso Not _item.ItemServiceRet Is Nothing AndAlso Not _item.ItemServiceRet.SalesTaxCodeRef Is Nothing Then
                            taxCode = _item.ItemServiceRet.SalesTaxCodeRef.FullName.GetValue
                        End If
                    Case ENORItemRet.orirItemOtherChargeRet
                        If Not _item Is Nothing AndAlso Not _item.ItemOtherChargeRet Is Nothing AndAlso Not _item.ItemOtherChargeRet.SalesTaxCodeRef Is Nothing Then
                            taxCode = _item.ItemOtherChargeRet.SalesTaxCodeRef.FullName.GetValue
                        End If
                    ' Every other kind lands here; only a sales tax item has ItemSalesTaxRet set,
                    ' so the rest keep the empty string.
                    Case Else
                        If Not _item Is Nothing AndAlso Not _item.ItemSalesTaxRet Is Nothing AndAlso Not _item.ItemSalesTaxRet.Name Is Nothing Then
                            taxCode = _item.ItemSalesTaxRet.Name.GetValue
                        End If
                End Select

            End If
            Return taxCode
        End Function

        ''' <summary>
        ''' Get Item's TaxCodeRef object
        ''' </summary>
        Public Shared Function GetItemsPurchTaxCodeRef(ByVal ItemNumber As String) As IQBBaseRef
            Dim taxCodeRef As IQBBaseRef = Nothing
            ' This is the same lookup as the sales tax readers, but only inventory items are read;
            ' every other kind, and an inventory item without a purchase tax code, returns
            ' Nothing.
            Dim _item As IORItemRet = Load(ItemNumber)
            If Not _item Is Nothing Then
                Select Case _item.ortype
                    Case ENORItemRet.orirItemInventoryRet
                        If Not _item Is Nothing AndAlso Not _item.ItemInventoryRet Is Nothing Then
                            If Not _item.ItemInventoryRet.PurchaseTaxCodeRef Is Nothing Then
                                taxCodeRef = _item.ItemInventoryRet.PurchaseTaxCodeRef
                            End If
                        End If
                End Select
            End If
            Return taxCodeRef
        End Function

        ''' <summary>
        ''' Get Item's TaxCodeRef object
        ''' </summary>
        Public Shared Function GetItemsTaxCodeRef(ByVal ItemNumber As String) As IQBBaseRef
            Dim taxCodeRef As IQBBaseRef = Nothing
            Dim _item As IORItemRet = Load(ItemNumber)
            If Not _item Is Nothing Then
                ' Unlike GetItemsTaxCode, the reference object itself is returned so callers can
                ' pass it on. It may be Nothing where the item has no sales tax code, and a
                ' missing item also gives Nothing rather than an empty string.
                Select Case _item.ortype
                    Case ENORItemRet.orirItemInventoryRet
                        If Not _item Is Nothing AndAlso Not _item.ItemInventoryRet Is Nothing Then
                            taxCodeRef = _item.ItemInventoryRet.SalesTaxCodeRef
                        End If
                    Case ENORItemRet.orirItemNonInventoryRet
                        If Not _item Is Nothing AndAlso Not _item.ItemNonInventoryRet Is Nothing Then
                            taxCodeRef = _item.ItemNonInventoryRet.SalesTaxCodeRef
                        End If
                    Case ENORItemRet.orirItemServiceRet
                        If Not _item Is Nothing AndAlso Not _item.ItemServiceRet Is Nothing Then
                            taxCodeRef = _item.ItemServiceRet.SalesTaxCodeRef
                        End If
                    Case ENORItemRet.orirItemOtherChargeRet
                        If Not _item Is Nothing AndAlso Not _item.ItemOtherChargeRet Is Nothing Then
                            taxCodeRef = _item.ItemOtherChargeRet.SalesTaxCodeRef
                        End If
                    Case Else
                        If Not _item Is Nothing AndAlso Not _item.ItemSalesTaxRet Is Nothing Then
                            ' TryCast gives Nothing, instead of throwing, when the sales tax item
                            ' object does not implement IQBBaseRef.
                            taxCodeRef = TryCast(_item.ItemSalesTaxRet, IQBBaseRef)
                        End If
                End Select

            End If
            Return taxCodeRef
        End Function

        ''' <summary>
        ''' With isLimitedDetails, the response carries only ListID, so the other fields of the
        ''' result are not populated.
        ''' </summary>
        Private Shared Sub BuildItemQueryRq(ByVal requestMsgSet As IMsgSetRequest, ByVal ItemNumber As String, Optional ByVal isLimitedDetails As Boolean = False)
            ' Each call appends one more item query to the set, so callers create a new set per
            ' lookup to keep their query's response at position 0.
            Dim itemQueryRq As IItemQuery = requestMsgSet.AppendItemQueryRq()    ' Set field value for FullName
            ' The ItemNumber string is added to the full-name filter exactly as given.
            itemQueryRq.ORListQuery.FullNameList.Add(ItemNumber)

            If isLimitedDetails = True Then
                ' IncludeRetElementList restricts the returned elements to the ones named, which
                ' keeps the existence check's response small.
                itemQueryRq.IncludeRetElementList.Add("ListID")
            End If
        End Sub
    End Class
End Namespace
