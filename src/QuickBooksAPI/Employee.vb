Imports Interop.QBFC8
Namespace QuickBooksAPI
''' <summary>
''' Looks up and adds employees by full name through the shared sessionManager, using the same
''' message set settings as Customer.
''' </summary>
Public Class Employee
#Region "Methods"

#Region "Public Methods"

    ''' <summary>
    ''' Use to get listID of Employee 
    ''' </summary>
    Public Shared Function GetListID(ByVal FullName As String) As String

        Dim listID As String = String.Empty

        Try
            Dim requestMsgSet As IMsgSetRequest = sessionManager.CreateMsgSetRequest("AU", 6, 1)
            requestMsgSet.Attributes.OnError = ENRqOnError.roeStop

            'build Employee query
            Employee.BuildEmployeeQueryRq(requestMsgSet, FullName)

            'execute QB
            Dim responseMsgSet As IMsgSetResponse = sessionManager.DoRequests(requestMsgSet)
            If Not responseMsgSet Is Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                Dim response As IResponse = responseMsgSet.ResponseList.GetAt(0)

                'Process response
                If response.StatusCode = 0 Then
                    ' A nonzero status leaves the result empty rather than throwing. Only ListID
                    ' is requested, so no other field is filled.
                    Dim returnRS As IEmployeeRetList = response.Detail
                    listID = returnRS.GetAt(0).ListID.GetValue
                End If
            End If
        Catch ex As Exception
            Throw New QuickBooksException("Error occurred during get listID of Employee. " + vbCrLf + ex.Message, ex)
        End Try

        Return listID

    End Function

    ''' <summary>
    ''' Use to insert a new Employee to QuickBooks
    ''' </summary>
    Public Shared Function Insert(ByVal FullName As String) As IResponse

        Dim response As IResponse = Nothing

        Try

            Dim requestMsgSet As IMsgSetRequest = sessionManager.CreateMsgSetRequest("AU", 6, 1)
            requestMsgSet.Attributes.OnError = ENRqOnError.roeStop

            'build Employee add
            Employee.BuildEmployeeAddRq(requestMsgSet, FullName)
            'execute QB
            Dim responseMsgSet As IMsgSetResponse = sessionManager.DoRequests(requestMsgSet)
            If Not responseMsgSet Is Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                response = responseMsgSet.ResponseList.GetAt(0)
            End If

        Catch ex As Exception
            Throw New QuickBooksException("Error occurred during insert Employee. " + vbCrLf + ex.Message, ex)
        End Try

        ' A nonzero status becomes an exception with its code and message, so a returned response
        ' always has status 0.
        If response.StatusCode <> 0 Then
            Throw New QuickBooksException("Error occurred during insert Employee. " + vbCrLf + String.Format("[{0}] {1}", response.StatusCode, response.StatusMessage))
        End If
        Return response

    End Function

#End Region

#Region "Private Methods"

    Private Shared Sub BuildEmployeeQueryRq(ByVal requestMsgSet As IMsgSetRequest, ByVal FullName As String)

        Dim employeeRq As IEmployeeQuery = requestMsgSet.AppendEmployeeQueryRq()

        'Set field value for ORListQuery
        employeeRq.ORListQuery.FullNameList.Add(FullName)
        'Set field value for IncludeRetElementList 
        employeeRq.IncludeRetElementList.Add("ListID")

    End Sub

    Private Shared Sub BuildEmployeeAddRq(ByVal requestMsgSet As IMsgSetRequest, ByVal FullName As String)

        Dim employeeAdd As IEmployeeAdd = requestMsgSet.AppendEmployeeAddRq()

        'Set field value for IsActive 
        employeeAdd.IsActive.SetValue(True)
        'Set field value for FirstName and LastName 
        If FullName.Split(" "c).Length > 1 Then
            ' The split is at the first space: "Mary Ann Lee" gives Mary and Ann Lee, so the
            ' employee's full name is the name looked up. A name without spaces goes wholly into
            ' FirstName.
            employeeAdd.FirstName.SetValue(FullName.Split(" "c)(0).Trim)
            employeeAdd.LastName.SetValue(FullName.Split({" "c}, 2)(1).Trim)
        Else
            employeeAdd.FirstName.SetValue(FullName)
        End If
        'Set field value for EmployeeAddress 
        employeeAdd.EmployeeAddress.Addr1.SetValue("home address1")
        ' Every employee gets the same fixed address lines.
        employeeAdd.EmployeeAddress.Addr2.SetValue("home address2")
        'Set field value for IncludeRetElementList 
        employeeAdd.IncludeRetElementList.Add("ListID")

    End Sub

#End Region

#End Region
End Class
End Namespace
