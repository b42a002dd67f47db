' Looks up QuickBooks accounts by full name through QBFC and the shared session manager on
' Utility. Each public function builds a one-request message set with BuildAccountQueryRq, sends
' it, and inspects only the first response. Existed reports whether the query succeeded, and
' GetListID reads the ListID of the first returned account. Any failure is rewrapped as a
' QuickBooksException that keeps the original message and inner exception.
Imports Interop.QBFC8
Namespace QuickBooksAPI
Public Class Accounts
    Public Shared Function Existed(ByVal Fullname As String) As Boolean
        Dim rtn As Boolean = False

        Try
            ' The arguments are the country code and SDK version 6.1. roeContinue lets processing
            ' go on after an error, though only one request is sent.
            Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
            requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue
            'Build the request
            BuildAccountQueryRq(requestMsgSet, Fullname)

            'Perform the request and obtain a response from QuickBooks 
            Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)
            If (Not responseMsgSet Is Nothing) Then
                If responseMsgSet.ResponseList.Count > 0 Then
                    Dim response As IResponse = responseMsgSet.ResponseList.GetAt(0)
                    ' Status 0 means the query matched. A name with no matching account gives a
                    ' non-zero status, so the result stays False.
                    If response.StatusCode = 0 Then
                        rtn = True
                    End If
                End If
            End If

        Catch ex As Exception
            Throw New QuickBooksException("Error occurred during checking account. " & vbCrLf + ex.Message, ex)
        End Try

        Return rtn
    End Function
    Public Shared Function GetListID(ByVal Fullname As String) As String
        Dim rtn As String = String.Empty
        Try
            Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
            requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue
            'Build the request
            BuildAccountQueryRq(requestMsgSet, Fullname)

            'Perform the request and obtain a response from QuickBooks 
            Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)
            If (Not responseMsgSet Is Nothing) Then
                If responseMsgSet.ResponseList.Count > 0 Then
                    Dim response As IResponse = responseMsgSet.ResponseList.GetAt(0)
                    If response.StatusCode = 0 Then
                        ' The account list is cast from the response detail, and the first match
                        ' supplies the ListID.
                        rtn = CType(response.Detail, IAccountRetList).GetAt(0).ListID.GetValue
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New QuickBooksException("Error occurred during get account listID. " & vbCrLf + ex.Message, ex)
        End Try
        Return rtn
    End Function
    Private Shared Sub BuildAccountQueryRq(ByVal requestMsgSet As IMsgSetRequest, ByVal FullName As String)
        Dim query As IAccountQuery = requestMsgSet.AppendAccountQueryRq
        query.ORAccountListQuery.FullNameList.Add(FullName)
        ' Only ListID is requested, so the response carries just that element for each account.
        query.IncludeRetElementList.Add("ListID")

    End Sub
End Class
End Namespace
