' Checks for and creates QuickBooks classes by name. Existed sends a ClassQuery filtered on the
' full name and reports True only when the status code is zero. Insert sends a ClassAdd carrying
' the name and returns the raw response. Each call builds and sends its own request set, so the
' two methods are independent of each other.
Imports Interop.QBFC8
Namespace QuickBooksAPI
    Public Class ClassList
        ''' <summary>
        ''' Any non-zero status, such as no matching class, returns False, and so does a missing or
        ''' empty response set. Exceptions are rethrown as QuickBooksException.
        ''' </summary>
        Public Shared Function Existed(ByVal ClassName As String) As Boolean
            Dim _isExisted As Boolean = False
            Try
                ' Create the message set request object to the hosting application file
                Dim requestMsgSet As IMsgSetRequest = sessionManager.CreateMsgSetRequest("AU", 6, 1)
                requestMsgSet.Attributes.OnError = ENRqOnError.roeStop

                ' Build the message set request
                BuildClassQueryRq(requestMsgSet, ClassName)

                'Send the request and get the response from QuickBooks 
                Dim responseMsgSet As IMsgSetResponse
                responseMsgSet = sessionManager.DoRequests(requestMsgSet)
                If Not responseMsgSet Is Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                    Dim Response As IResponse = responseMsgSet.ResponseList.GetAt(0)
                    ' Status 0 means the query succeeded, which for a full-name filter means a
                    ' class with that name exists.
                    If Response.StatusCode = 0 Then
                        _isExisted = True
                    End If
                End If
            Catch ex As Exception
                Throw New QuickBooksException("Error occurred during checking class. " & vbCrLf & ex.Message, ex)
            End Try

            Return _isExisted
        End Function

        ''' <summary>
        ''' The response status is not checked here, so a rejected add is visible only through the
        ''' returned response.
        ''' </summary>
        Public Shared Function Insert(ByVal ClassName As String) As IResponse
            Dim _response As IResponse = Nothing

            Try
                ' Create the message set request object to the hosting application file
                Dim requestMsgSet As IMsgSetRequest = sessionManager.CreateMsgSetRequest("AU", 6, 1)
                requestMsgSet.Attributes.OnError = ENRqOnError.roeStop

                ' Build the message set request
                BuildClassAddQueryRq(requestMsgSet, ClassName)

                'Send the request and get the response from QuickBooks 
                Dim responseMsgSet As IMsgSetResponse
                responseMsgSet = sessionManager.DoRequests(requestMsgSet)
                If Not responseMsgSet Is Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                    _response = responseMsgSet.ResponseList.GetAt(0)
                End If
            Catch ex As Exception
                Throw New QuickBooksException("Error occurred during insert Class. " & vbCrLf & ex.Message, ex)
            End Try

            Return _response
        End Function

        Private Shared Sub BuildClassQueryRq(ByVal requestMsgSet As IMsgSetRequest, ByVal ClassName As String)
            Dim ClassQueryRq As IClassQuery = requestMsgSet.AppendClassQueryRq
            ' The filter is an exact full-name match, not a partial-name search.
            ClassQueryRq.ORListQuery.FullNameList.Add(ClassName)
        End Sub

        Private Shared Sub BuildClassAddQueryRq(ByVal requestMsgSet As IMsgSetRequest, ByVal ClassName As String)
            Dim ClassAddRq As IClassAdd = requestMsgSet.AppendClassAddRq
            ' Only the name is set and no parent reference is given, so the class is created at
            ' the top level.
            ClassAddRq.Name.SetValue(ClassName)
        End Sub
    End Class
End Namespace
