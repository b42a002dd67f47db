Imports Interop.QBFC8

Namespace QuickBooksAPI
''' <summary>
''' Wraps the QuickBooks employee list: ListID lookup by full name and creation from a single name
''' string.
''' </summary>
Public Class Employee

    ''' <summary>
    ''' Returns an empty string when there is no response or a non-zero status, as for a name with
    ''' no match.
    ''' </summary>
    Public Shared Function GetListID(ByVal FullName As String) As String
        Dim _ListID As String = String.Empty

        Try
            'Create the message set request object to hold our request
            Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
            requestMsgSet.Attributes.OnError = ENRqOnError.roeStop
            'Build the query request
            BuildEmployeeQueryRq(requestMsgSet, FullName)

            'Perform the request and obtain a response from QuickBooks
            Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)

            If responseMsgSet IsNot Nothing Then
                If responseMsgSet.ResponseList.Count > 0 Then
                    'Get the response for the query request we sent (may have multiple responses if you have multiple request possible)
                    Dim response As IResponse = responseMsgSet.ResponseList.GetAt(0)

                    'Status code 0 indicates a successful response - we can access the value from the response object
                    If response.StatusCode = 0 Then
                        _ListID = CType(response.Detail, IEmployeeRetList).GetAt(0).ListID.GetValue()
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New QuickBooksException("Error occurred during get listID of Employee. " & vbCrLf & ex.Message, ex)
        End Try
        Return _ListID
    End Function

    ''' <summary>
    ''' Throws on a non-zero status, so any response it returns succeeded.
    ''' </summary>
    Public Shared Function Insert(ByVal FullName As String) As IResponse
        Dim _response As IResponse = Nothing

        Try
            'Create the message set request object to hold our request
            Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
            requestMsgSet.Attributes.OnError = ENRqOnError.roeStop
            'Build the insert request
            BuildEmployeeAddRq(requestMsgSet, FullName)

            'Perform the request and obtain a response from QuickBooks
            Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)

            If responseMsgSet IsNot Nothing Then
                If responseMsgSet.ResponseList.Count > 0 Then
                    'Get the response for the request we sent (may have multiple responses if you have multiple request possible)
                    _response = responseMsgSet.ResponseList.GetAt(0)
                End If
            End If
        Catch ex As Exception
            Throw New QuickBooksException("Error occurred during insert Employee. " & vbCrLf & ex.Message, ex)
        End Try

        If _response.StatusCode <> 0 Then
            Throw New QuickBooksException("Error occurred during insert Employee. " & vbCrLf & String.Format("[{0}] {1}", _response.StatusCode, _response.StatusMessage))
        End If

        Return _response
    End Function

    Private Shared Sub BuildEmployeeQueryRq(ByVal requestMsgSet As IMsgSetRequest, ByVal FullName As String)
        Dim EmployeeQueryRq As IEmployeeQuery
        EmployeeQueryRq = requestMsgSet.AppendEmployeeQueryRq()
        'Set field value for FullName
        EmployeeQueryRq.ORListQuery.FullNameList.Add(FullName)
        EmployeeQueryRq.IncludeRetElementList.Add("ListID")
    End Sub

    Private Shared Sub BuildEmployeeAddRq(ByVal requestMsgSet As IMsgSetRequest, ByVal FullName As String)
        Dim EmployeeAdd As IEmployeeAdd = requestMsgSet.AppendEmployeeAddRq()

        EmployeeAdd.IsActive.SetValue(True)
        ' The name is split at its first space. The first token becomes the first name and the
        ' rest the last name, so the employee's full name is the name looked up. For example,
        ' "Mary Ann Smith" gives "Mary" and "Ann Smith". A name with no space goes into the first
        ' name only.
        If FullName.Split(" "c).Length > 1 Then
            EmployeeAdd.FirstName.SetValue(FullName.Split(" "c)(0).Trim())
            EmployeeAdd.LastName.SetValue(FullName.Split({" "c}, 2)(1).Trim())
        Else
            EmployeeAdd.FirstName.SetValue(FullName)
        End If
        ' Every employee created here gets these same two fixed address lines.
        EmployeeAdd.EmployeeAddress.Addr1.SetValue("home address1")
        EmployeeAdd.EmployeeAddress.Addr2.SetValue("home address2")
        ' Only the new ListID is returned in the add response.
        EmployeeAdd.IncludeRetElementList.Add("ListID")
    End Sub

End Class
End Namespace
