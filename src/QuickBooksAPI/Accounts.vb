' Looks up QuickBooks accounts by full name through the shared QBFC session held by Utility. Both
' public methods build the same single account query, limited to returning ListID, send it with
' continue-on-error, and read the first response. A status code of 0 means the account was found.
' Exceptions are rethrown as QuickBooksException with the original message appended.
Imports Interop.QBFC8

Namespace QuickBooksAPI
Public Class Accounts

    Public Shared Function Existed(ByVal Fullname As String) As Boolean
        Existed = False
        Try
            Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
            ' With roeContinue, a failed query comes back as a nonzero status in its response
            ' instead of halting the request set.
            requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue

            BuildAccountQueryRq(requestMsgSet, Fullname)

            'Do the request and get the response message set object
            Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)


            If Not responseMsgSet Is Nothing Then
                If responseMsgSet.ResponseList.Count > 0 Then
                    'Get the Response object
                    Dim response As IResponse = responseMsgSet.ResponseList.GetAt(0)
                    ' Any nonzero status, including no matching account, leaves the result False.
                    If response.StatusCode = 0 Then
                        Existed = True
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New QuickBooksException("Error occurred during checking account. " & vbCrLf & ex.Message, ex)
        End Try
    End Function

    Public Shared Function GetListID(ByVal Fullname As String) As String
        GetListID = String.Empty
        Try
            Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
            requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue

            BuildAccountQueryRq(requestMsgSet, Fullname)

            'Do the request and get the response message set object
            Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)


            If Not responseMsgSet Is Nothing Then
                If responseMsgSet.ResponseList.Count > 0 Then
                    'Get the Response object
                    Dim response As IResponse = responseMsgSet.ResponseList.GetAt(0)
                    If response.StatusCode = 0 Then
                        Dim ret As IAccountRetList = response.Detail
                        ' The query names one account, so the first returned element holds its
                        ' ListID. That is the only field returned, because of the
                        ' IncludeRetElementList restriction.
                        GetListID = ret.GetAt(0).ListID.GetValue

                    End If
                End If
            End If
        Catch ex As Exception
            Throw New QuickBooksException("Error occurred during get account listID. " & vbCrLf & ex.Message, ex)
        End Try
    End Function


    ''' <summary>
    ''' Appends the query to the caller's request set, so it runs when that set is passed to
    ''' DoRequests.
    ''' </summary>
    Private Shared Sub BuildAccountQueryRq(ByVal requestMsgSet As IMsgSetRequest, ByVal FullName As String)
        Dim AccountQueryRq As IAccountQuery = requestMsgSet.AppendAccountQueryRq()

        'Set field value for FullName
        AccountQueryRq.ORAccountListQuery.FullNameList.Add(FullName)
        'Set field value for IncludeRetElementList
        AccountQueryRq.IncludeRetElementList.Add("ListID")

    End Sub


End Class
End Namespace
