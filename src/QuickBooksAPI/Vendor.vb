' Checks for and adds QuickBooks vendors by name using the shared session from Utility, which must
' be open first. Each public method builds a single-request message set with a private helper,
' sends it, and reads the first response. Existed reports only whether the query succeeded, while
' Insert turns a non-zero status into a QuickBooksException.
Imports System
Imports Interop.QBFC8

Namespace QuickBooksAPI
    Public Class Vendor
        ''' <summary>
        ''' True only when the first response has status 0; any non-zero status, such as a query
        ''' with no match, gives False.
        ''' </summary>
        Public Shared Function Existed(ByVal VendorName As String) As Boolean
            Dim Result As Boolean = False

            Try
                'Create message set request object to hold your request
                'Pass the connection info to the message object when instantiating it
                Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
                requestMsgSet.Attributes.OnError = ENRqOnError.roeStop


                'Initialize the message set request object
                BuildVendorQueryRq(requestMsgSet, VendorName)

                'Process the request
                Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)

                If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then

                    Dim rs As IResponse = responseMsgSet.ResponseList.GetAt(0)

                    If rs.StatusCode = 0 Then
                        Result = True
                    End If

                End If

            Catch exc As Exception
                Throw New QuickBooksException("Error occurred during checking vendor. " & vbCrLf & exc.Message, exc)
            End Try

            Return Result
        End Function

        ''' <summary>
        ''' Returns the add response on success; both send failures and non-zero statuses surface as
        ''' QuickBooksException.
        ''' </summary>
        Public Shared Function Insert(ByVal VendorName As String) As IResponse
            Dim msgResponse As IResponse = Nothing

            Try
                'Create message set request object to hold your request
                'Pass the connection info to the message object when instantiating it
                Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
                requestMsgSet.Attributes.OnError = ENRqOnError.roeStop

                'Initialize the message set request object
                BuildVendorAddRq(requestMsgSet, VendorName)

                'Process the request
                Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)

                If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then

                    msgResponse = responseMsgSet.ResponseList.GetAt(0)

                End If

            Catch exc As Exception
                Throw New QuickBooksException("Error occurred during insert vendor. " & vbCrLf & exc.Message, exc)
            End Try

            ' Checked after the Try so this exception is not wrapped again; the message is built
            ' as "[code] text" from the response.
            If (msgResponse.StatusCode <> 0) Then
                Throw New QuickBooksException("Error occurred during insert vendor. " & vbCrLf & String.Format("[{0}] {1}", msgResponse.StatusCode, msgResponse.StatusMessage))
            End If

            Return msgResponse
        End Function

#Region "Vendor only build Query Request"
        Private Shared Sub BuildVendorQueryRq(ByVal requestMsgSet As IMsgSetRequest, ByVal VendorName As String)
            Dim VendorQuery As IVendorQuery = requestMsgSet.AppendVendorQueryRq()

            ' FullNameList limits the query to vendors whose full name is exactly VendorName.
            VendorQuery.ORVendorListQuery.FullNameList.Add(VendorName)
        End Sub
#End Region

#Region "Vendor only build Add Request"
        Private Shared Sub BuildVendorAddRq(ByVal requestMsgSet As IMsgSetRequest, ByVal VendorName As String)

            Dim VendorAdd As IVendorAdd = requestMsgSet.AppendVendorAddRq()

            VendorAdd.Name.SetValue(VendorName)
            ' The vendor name doubles as the account number, so both fields hold the same string.
            VendorAdd.AccountNumber.SetValue(VendorName)
        End Sub
#End Region

    End Class
End Namespace
