' Looks up and creates QuickBooks sales reps through the shared session in Utility.sessionManager,
' so a connection must already be open before any method runs. Each public call builds a
' one-request message set with a private Build helper, sends it, and then reads the first response
' or scans the returned list. Insert derives a short initial from a full name, probes existing
' initials with Existed_Initial until it finds a free one, then hands off to SalesRepAdd. Existed
' relies on GetListID, which fetches the whole sales rep list and compares full names locally.
Imports System
Imports System.Collections.Generic
Imports Interop.QBFC8

Namespace QuickBooksAPI
    Public Class SalesRep

#Region "Check SalesRep existed or not"
        ''' <summary>
        ''' True when GetListID finds a sales rep whose linked entity full name equals FullName; an
        ''' empty ListID means none was found.
        ''' </summary>
        Public Shared Function Existed(ByVal FullName As String) As Boolean
            Dim Result As Boolean = False
            'Existed Full Name
            Result = IIf(SalesRep.GetListID(FullName) = String.Empty, False, True)

            Return Result
        End Function
#End Region

#Region "Insert"
        ''' <summary>
        ''' Insert SalesRep into QuickBooks
        ''' </summary>
        ''' <param name="listid"></param>
        ''' <param name="fullname"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Insert(ByVal listid As String, ByVal fullname As String) As IResponse
            ' The candidate initial is the first letter of each of the first two space-separated
            ' words, e.g. "Ann Lee" gives "AL" and "Admin" gives "A"; any words after the second
            ' are ignored.
            Dim Initial As String = String.Empty

            ' fullname must be non-empty and free of leading or doubled spaces, because an empty
            ' string or an empty split part makes Substring(0, 1) throw.
            If fullname.Split(" ").Length > 1 Then
                Initial = fullname.Split(" ")(0).Substring(0, 1) & fullname.Split(" ")(1).Substring(0, 1)
            Else
                Initial = fullname.Substring(0, 1)
            End If

            ' Existed_Initial matches by prefix, so a taken "AL" leads to trying "AL1", "AL2" and
            ' so on, and the first number whose query finds nothing is appended.
            If Existed_Initial(Initial) Then
                Dim x As Integer = 1
                While (Existed_Initial(Initial & x.ToString()))
                    x += 1
                End While

                Initial = Initial & x.ToString()
            End If

            ' listid is the ListID of the entity the new rep is linked to, not a sales rep ListID.
            Return SalesRep.SalesRepAdd(listid, Initial)
        End Function
#End Region

#Region "Get ListID"
        ''' <summary>
        ''' Returns the ListID of the first sales rep whose entity full name equals FullName, or
        ''' String.Empty when none matches or no response arrives.
        ''' </summary>
        Public Shared Function GetListID(ByVal FullName As String) As String
            Dim Result As String = String.Empty

            Try
                ' Every request set in these classes is created with this same header and the
                ' stop-on-error setting.
                Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
                requestMsgSet.Attributes.OnError = ENRqOnError.roeStop

                ' The query carries no filter, so the whole sales rep list comes back and matching
                ' happens in the loop below.
                BuildSalesRepQueryRq(requestMsgSet)

                Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)

                If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then

                    For x As Integer = 0 To responseMsgSet.ResponseList.Count - 1
                        Dim rs As IResponse = responseMsgSet.ResponseList.GetAt(x)

                        If rs.StatusCode = 0 Then
                            ' Only responses with status 0 are read, and the cast of Detail
                            ' assumes a sales rep query response.
                            For y As Integer = 0 To CType(rs.Detail, ISalesRepRetList).Count - 1
                                Dim rep As ISalesRepRet = CType(rs.Detail, ISalesRepRetList).GetAt(y)

                                If rep IsNot Nothing Then
                                    ' Reps without an entity reference are skipped.
                                    If rep.SalesRepEntityRef IsNot Nothing AndAlso rep.SalesRepEntityRef.FullName.GetValue() = FullName Then
                                        Result = rep.ListID.GetValue()
                                        ' Exit For leaves only the inner loop; the check after it
                                        ' stops the outer loop once a match is found.
                                        Exit For
                                    End If
                                End If
                            Next
                        End If

                        If Result <> String.Empty Then
                            Exit For
                        End If
                    Next
                End If

            Catch exc As Exception
                ' Any failure, including a failed cast or a COM error, is rethrown as
                ' QuickBooksException with the original kept as the inner exception.
                Throw New QuickBooksException("Error occurred during get listID of SalesRep. " & vbCrLf & exc.Message, exc)
            End Try

            Return Result
        End Function
#End Region

#Region "Check Sales Rep initial exist or not"
        ''' <summary>
        ''' True only when the first response has status 0; any non-zero status, such as a query
        ''' that matched nothing, gives False.
        ''' </summary>
        Public Shared Function Existed_Initial(ByVal Initial As String) As Boolean
            Dim Result As Boolean = False

            Try
                Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
                requestMsgSet.Attributes.OnError = ENRqOnError.roeStop

                BuildSalesRepQueryRq_Initial(requestMsgSet, Initial)

                Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)

                If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                    Dim rs As IResponse = responseMsgSet.ResponseList.GetAt(0)

                    If rs.StatusCode = 0 Then
                        Result = True
                    End If
                End If

            Catch exc As Exception
                Throw New QuickBooksException("Error occurred during checking SalesRep. " & vbCrLf & exc.Message, exc)
            End Try

            Return Result
        End Function
#End Region

#Region "Existed"
        ''' <summary>
        ''' Uses the same status-0 rule as Existed_Initial, but the query names the sales rep's own
        ''' ListID instead of an initial.
        ''' </summary>
        Public Shared Function Existed_ListID(ByVal ListID As String) As Boolean
            Dim Result As Boolean = False

            Try
                Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
                requestMsgSet.Attributes.OnError = ENRqOnError.roeStop

                BuildSalesRepQueryRq_ListID(requestMsgSet, ListID)

                Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)

                If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                    Dim rs As IResponse = responseMsgSet.ResponseList.GetAt(0)

                    If rs.StatusCode = 0 Then
                        Result = True
                    End If
                End If

            Catch exc As Exception
                Throw New QuickBooksException("Error occurred during checking SalesRep. " & vbCrLf & exc.Message, exc)
            End Try

            Return Result
        End Function
#End Region

#Region "Add"
        ''' <summary>
        ''' Sends one add request and returns its response; a non-zero status becomes a
        ''' QuickBooksException whose message carries the code and text as "[code] message".
        ''' </summary>
        Public Shared Function SalesRepAdd(ByVal ListID As String, ByVal Initial As String) As IResponse
            Dim Result As IResponse = Nothing
            Try
                Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
                requestMsgSet.Attributes.OnError = ENRqOnError.roeStop

                BuildSalesRepAddRq(requestMsgSet, ListID, Initial)

                Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)

                If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                    Result = responseMsgSet.ResponseList.GetAt(0)
                End If

            Catch exc As Exception
                Throw New QuickBooksException("Error occurred during insert SalesRep. " & vbCrLf & exc.Message, exc)
            End Try

            ' This check sits outside the Try, so the status exception is not wrapped a second
            ' time by the catch above.
            If Result.StatusCode <> 0 Then
                Throw New QuickBooksException("Error occurred during insert SalesRep. " & vbCrLf & String.Format("[{0}] {1}", Result.StatusCode, Result.StatusMessage))
            End If

            Return Result
        End Function
#End Region

#Region "Build SalesRep Add Request"
        ''' <summary>
        ''' Creates an active rep with the given initial, linked to an existing entity by ListID,
        ''' and asks for only ListID back in the add response.
        ''' </summary>
        Private Shared Sub BuildSalesRepAddRq(ByVal requestMsgSet As IMsgSetRequest, ByVal ListID As String, ByVal Initial As String)
            Dim SalesRepAdd As ISalesRepAdd = requestMsgSet.AppendSalesRepAddRq()
            SalesRepAdd.Initial.SetValue(Initial)
            SalesRepAdd.IsActive.SetValue(True)

            SalesRepAdd.SalesRepEntityRef.ListID.SetValue(ListID) 'required

            SalesRepAdd.IncludeRetElementList.Add("ListID")
        End Sub
#End Region

#Region "Build SalesRep Queries"
        Private Shared Sub BuildSalesRepQueryRq(ByVal requestMsgSet As IMsgSetRequest)
            Dim SalesRepQuery As ISalesRepQuery = requestMsgSet.AppendSalesRepQueryRq()
        End Sub

        ''' <summary>
        ''' The filter value is the initial, matched with starts-with, so "AL" also finds reps whose
        ''' initial is "AL1" or "ALX".
        ''' </summary>
        Private Shared Sub BuildSalesRepQueryRq_Initial(ByVal requestMsgSet As IMsgSetRequest, ByVal Initial As String)
            Dim SalesRepQuery As ISalesRepQuery = requestMsgSet.AppendSalesRepQueryRq()
            SalesRepQuery.ORListQuery.ListFilter.ORNameFilter.NameFilter.MatchCriterion.SetValue(ENMatchCriterion.mcStartsWith)
            SalesRepQuery.ORListQuery.ListFilter.ORNameFilter.NameFilter.Name.SetValue(Initial)

            'Set Include Rtn List ID as the only return value so that the query will require less processing
            SalesRepQuery.IncludeRetElementList.Add("ListID")
        End Sub

        ''' <summary>
        ''' ListIDList limits the query to the one sales rep with this ListID.
        ''' </summary>
        Private Shared Sub BuildSalesRepQueryRq_ListID(ByVal requestMsgSet As IMsgSetRequest, ByVal ListID As String)
            Dim SalesRepQuery As ISalesRepQuery = requestMsgSet.AppendSalesRepQueryRq()
            SalesRepQuery.ORListQuery.ListIDList.Add(ListID)

            'Set Include Rtn List ID as the only return value so that the query will require less processing
            SalesRepQuery.IncludeRetElementList.Add("ListID")
        End Sub
#End Region
    End Class
End Namespace
