' Checks whether a QuickBooks vendor exists by exact full name and adds one, each through a
' one-request message set sent on the shared Utility.sessionManager. Existed and Insert are
' independent; a caller wanting add-if-missing calls Existed first, since Insert raises when
' QuickBooks rejects the add.
Imports WindowsApplication1.ValsaVex
Imports Interop.QBFC8

Namespace QuickBooksAPI
    ''' <summary>
    ''' this will check if the vendor exist.
    ''' if not, create a new vendor
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Vendor
        ''' <summary>
        ''' True when the first response of the full-name query has status 0; any other status
        ''' returns False rather than raising.
        ''' </summary>
        Public Shared Function Existed(ByVal VendorName As String) As Boolean
            Dim _Existed As Boolean = False
            Try
                Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
                requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue
                BuildVendorQueryRq(requestMsgSet, VendorName)
                Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)

                If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                    Dim response As IResponse = responseMsgSet.ResponseList.GetAt(0)
                    If response.StatusCode = 0 Then
                        _Existed = True
                    End If
                End If
            Catch ex As Exception
                Throw New QuickBooksException("Error occurred during checking vendor. " & Environment.NewLine & ex.Message, ex)
            End Try

            Return _Existed
        End Function

        ''' <summary>
        ''' Returns the add response and raises QuickBooksException, with the text as "[code]
        ''' message", when the status is nonzero.
        ''' </summary>
        Public Shared Function Insert(ByVal VendorName As String) As IResponse
            'this will add a vendor
            Dim res As IResponse = Nothing
            Try
                Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
                requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue
                BuildVendorAddRq(requestMsgSet, VendorName)
                Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)
                If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                    res = responseMsgSet.ResponseList.GetAt(0)
                End If
            Catch ex As Exception
                Throw New QuickBooksException("Error occurred during insert vendor. " & Environment.NewLine & ex.Message, ex)
            End Try
            If res.StatusCode <> 0 Then
                Throw New QuickBooksException("Error occurred during insert vendor. " & Environment.NewLine & String.Format("[{0}] {1}", res.StatusCode, res.StatusMessage))
            End If
            Return res
        End Function

        Private Shared Sub BuildVendorQueryRq(ByVal requestMsgSet As IMsgSetRequest, ByVal VendorName As String)
            Dim vendorRq As IVendorQuery = requestMsgSet.AppendVendorQueryRq()
            ' FullNameList asks for an exact name, so this is not a prefix search.
            vendorRq.ORVendorListQuery.FullNameList.Add(VendorName)
        End Sub

        Private Shared Sub BuildVendorAddRq(ByVal requestMsgSet As IMsgSetRequest, ByVal VendorName As String)
            Dim vendorRq As IVendorAdd = requestMsgSet.AppendVendorAddRq()
            ' The vendor name is stored both as the name and as the account number.
            vendorRq.Name.SetValue(VendorName)
            vendorRq.AccountNumber.SetValue(VendorName)
        End Sub
    End Class
End Namespace
