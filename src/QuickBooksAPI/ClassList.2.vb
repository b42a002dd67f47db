' Checks for and creates QuickBooks classes by full name through QBFC. Each call builds a
' one-request set, sends it through sessionManager and reads the first response. Existed reduces
' that response to a Boolean, while Insert returns the raw response so the caller can inspect its
' status. Both wrap any failure in a QuickBooksException.
Namespace QuickBooksAPI
Public Class ClassList

    ''' <summary>
    ''' Returns True only when a response comes back with status code 0. Any nonzero status, or a
    ''' missing response, gives False. Calling Existed before Insert therefore lets a caller avoid
    ''' adding a name that is already there.
    ''' </summary>
    Public Shared Function Existed(ClassName As String) As Boolean
        Dim ret As Boolean = False
        Try
            Dim requestMsgSet As Interop.QBFC8.IMsgSetRequest = sessionManager.CreateMsgSetRequest("AU", 6, 1)
            requestMsgSet.Attributes.OnError = Interop.QBFC8.ENRqOnError.roeContinue
            BuildClassQueryRq(requestMsgSet, ClassName)

            Dim responseMsgSet As Interop.QBFC8.IMsgSetResponse = sessionManager.DoRequests(requestMsgSet)
            If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                Dim response As Interop.QBFC8.IResponse = responseMsgSet.ResponseList.GetAt(0)
                If response.StatusCode = 0 Then
                    ret = True
                End If
            End If
        Catch ex As System.Exception
            Throw New QuickBooksException("Error occurred during checking class. " & vbCrLf & ex.Message, ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Returns Nothing when no response comes back. Errors reported by QuickBooks arrive in the
    ''' response's status rather than as exceptions.
    ''' </summary>
    Public Shared Function Insert(ClassName As String) As Interop.QBFC8.IResponse
        Dim ret As Interop.QBFC8.IResponse = Nothing
        Try
            Dim requestMsgSet As Interop.QBFC8.IMsgSetRequest = sessionManager.CreateMsgSetRequest("AU", 6, 1)
            requestMsgSet.Attributes.OnError = Interop.QBFC8.ENRqOnError.roeContinue
            BuildClassAddQueryRq(requestMsgSet, ClassName)

            Dim responseMsgSet As Interop.QBFC8.IMsgSetResponse = sessionManager.DoRequests(requestMsgSet)
            If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                ret = responseMsgSet.ResponseList.GetAt(0)
            End If
        Catch ex As System.Exception
            Throw New QuickBooksException("Error occurred during insert Class. " & vbCrLf & ex.Message, ex)
        End Try
        Return ret
    End Function

#Region "Build Requests"

    Private Shared Sub BuildClassQueryRq(requestMsgSet As Interop.QBFC8.IMsgSetRequest, ClassName As String)
        Dim classQuery As Interop.QBFC8.IClassQuery = requestMsgSet.AppendClassQueryRq()
        ' The filter holds just this one full name, which is what lets Existed treat a successful
        ' status as a match.
        classQuery.ORListQuery.FullNameList.Add(ClassName)
    End Sub

    Private Shared Sub BuildClassAddQueryRq(requestMsgSet As Interop.QBFC8.IMsgSetRequest, ClassName As String)
        Dim classAdd As Interop.QBFC8.IClassAdd = requestMsgSet.AppendClassAddRq()
        ' Only Name is set, so no parent class is referenced.
        classAdd.Name.SetValue(ClassName)
    End Sub

#End Region

End Class
End Namespace
