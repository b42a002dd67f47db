' Manages QuickBooks sales reps through QBFC: it looks up a rep's ListID by the full name of its
' linked entity, checks whether an initial or ListID is already in use, and adds a rep under an
' initial that is not yet taken. Insert builds the initial from a name, probes Existed_Initial
' until a free one turns up, then passes it to SalesRepAdd. Each public method builds a
' one-request message set with a private Build helper and sends it on the shared
' Utility.sessionManager, so Utility.OpenConnection must have run first. QBFC failures are
' rethrown as QuickBooksException with the original as inner exception.
Imports WindowsApplication1.ValsaVex
Imports Interop.QBFC8

Namespace QuickBooksAPI
    ''' <summary>
    ''' This will check if a sales rep exists and add a new one
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SalesRep
        ''' <summary>
        ''' True when GetListID returns a non-empty ListID; it shares GetListID's full scan and its
        ''' exceptions.
        ''' </summary>
        Public Shared Function Existed(ByVal FullName As String) As Boolean
            Dim _Existed As Boolean = False
            _Existed = IIf(GetListID(FullName) <> String.Empty, True, False)
            Return _Existed
        End Function

        ''' <summary>
        ''' Adds a rep linked to the entity whose ListID is listid and returns the add response;
        ''' fullname is used only to derive the initial.
        ''' </summary>
        Public Shared Function Insert(ByVal listid As String, ByVal fullname As String) As IResponse
            Dim Initial As String = String.Empty
            ' Two or more space-separated words give the first letters of the first two, e.g.
            ' "Alpha Beta Gamma" gives "AB"; one word gives its first letter, e.g. "Alpha" gives
            ' "A". An empty name, or an empty first or second part such as from a leading or
            ' double space, makes Substring throw.
            If fullname.Split(" ").Length > 1 Then
                Initial = fullname.Split(" ")(0).Substring(0, 1) + fullname.Split(" ")(1).Substring(0, 1)
            Else
                Initial = fullname.Substring(0, 1)
            End If

            ' If the bare initial is taken, suffixes 1, 2, 3 and on are tried in order and the
            ' first free one is appended, e.g. with "AB" and "AB1" in use the rep gets "AB2". Each
            ' probe is a separate round trip, and because Existed_Initial matches by prefix, an
            ' existing "AB10" also makes "AB1" count as taken.
            If Existed_Initial(Initial) Then
                Dim _num As Integer = 1
                While Existed_Initial(Initial + _num.ToString)
                    _num += 1
                End While
                Initial += _num.ToString
            End If
            Return SalesRepAdd(listid, Initial)
        End Function

        ''' <summary>
        ''' Returns the ListID of the first rep whose SalesRepEntityRef full name equals FullName
        ''' exactly, or String.Empty when none does. The query has no filter, so every rep is
        ''' fetched and matched here.
        ''' </summary>
        Public Shared Function GetListID(ByVal FullName As String) As String
            Dim _ListID As String = String.Empty
            Try
                ' Country "AU" and qbXML version 6.1 are used by every request in this class;
                ' roeContinue lets QuickBooks go on past a failed request in the set.
                Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
                requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue
                BuildSalesRepQueryRq(requestMsgSet)
                Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)

                If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                    For x As Integer = 0 To responseMsgSet.ResponseList.Count - 1
                        Dim response As IResponse = responseMsgSet.ResponseList.GetAt(x)
                        ' Responses with a nonzero status are skipped, not raised, so a failed
                        ' query ends as an empty ListID.
                        If response.StatusCode = 0 Then
                            Dim retList As ISalesRepRetList = response.Detail
                            For y As Integer = 0 To retList.Count - 1
                                Dim item As ISalesRepRet = retList.GetAt(y)
                                If item IsNot Nothing AndAlso item.SalesRepEntityRef IsNot Nothing Then
                                    If item.SalesRepEntityRef.FullName.GetValue = FullName Then
                                        _ListID = item.ListID.GetValue
                                        Exit For
                                    End If
                                End If
                            Next
                            ' Stops scanning further responses after a match; the Exit For above
                            ' leaves only the inner loop.
                            If _ListID <> String.Empty Then
                                Exit For
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                Throw New QuickBooksException("Error occurred during get listID of SalesRep. " & Environment.NewLine & ex.Message, ex)
            End Try

            Return _ListID
        End Function

        ''' <summary>
        ''' Sends a starts-with name filter on Initial and returns True when the first response has
        ''' status 0; any other status gives False. Because it is a prefix match, "AB" counts as
        ''' existing when only "AB1" is present.
        ''' </summary>
        Public Shared Function Existed_Initial(ByVal Initial As String) As Boolean
            Dim _Existed As Boolean = False
            Try
                Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
                requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue
                BuildSalesRepQueryRq_Initial(requestMsgSet, Initial)
                Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)

                If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                    Dim response As IResponse = responseMsgSet.ResponseList.GetAt(0)
                    If response.StatusCode = 0 Then
                        _Existed = True
                    End If
                End If
            Catch ex As Exception
                Throw New QuickBooksException("Error occurred during checking SalesRep. " & Environment.NewLine & ex.Message, ex)
            End Try
            Return _Existed
        End Function

        ''' <summary>
        ''' Same check as Existed_Initial, but by exact ListID through ListIDList.
        ''' </summary>
        Public Shared Function Existed_ListID(ByVal ListID As String) As Boolean
            Dim _Existed As Boolean = False
            Try
                Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
                requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue
                BuildSalesRepQueryRq_ListID(requestMsgSet, ListID)
                Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)

                If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                    Dim response As IResponse = responseMsgSet.ResponseList.GetAt(0)
                    If response.StatusCode = 0 Then
                        _Existed = True
                    End If
                End If
            Catch ex As Exception
                Throw New QuickBooksException("Error occurred during checking SalesRep. " & Environment.NewLine & ex.Message, ex)
            End Try
            Return _Existed
        End Function

        ''' <summary>
        ''' Unlike the query methods, this raises QuickBooksException when QuickBooks rejects the
        ''' add, with the text formatted as "[code] message".
        ''' </summary>
        Public Shared Function SalesRepAdd(ByVal ListID As String, ByVal Initial As String) As IResponse
            'this will add a sales rep
            Dim res As IResponse = Nothing
            Try
                Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
                requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue
                BuildSalesRepAddRq(requestMsgSet, ListID, Initial)
                Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)
                If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                    res = responseMsgSet.ResponseList.GetAt(0)
                End If
            Catch ex As Exception
                Throw New QuickBooksException("Error occurred during insert SalesRep. " & Environment.NewLine & ex.Message, ex)
            End Try
            If res.StatusCode <> 0 Then
                Throw New QuickBooksException("Error occurred during insert SalesRep. " & Environment.NewLine & String.Format("[{0}] {1}", res.StatusCode, res.StatusMessage))
            End If
            Return res
        End Function

        ''' <summary>
        ''' The rep is created active, named by Initial and tied by ListID to the existing entity it
        ''' represents; only ListID is asked back.
        ''' </summary>
        Private Shared Sub BuildSalesRepAddRq(ByVal requestMsgSet As IMsgSetRequest, ByVal ListID As String, ByVal Initial As String)
            Dim salesRepAddRq As ISalesRepAdd = requestMsgSet.AppendSalesRepAddRq()
            salesRepAddRq.Initial.SetValue(Initial)
            salesRepAddRq.IsActive.SetValue(True)
            salesRepAddRq.SalesRepEntityRef.ListID.SetValue(ListID)

            salesRepAddRq.IncludeRetElementList.Add("ListID")
        End Sub

        ''' <summary>
        ''' No filter is set, so QuickBooks returns every sales rep.
        ''' </summary>
        Private Shared Sub BuildSalesRepQueryRq(ByVal requestMsgSet As IMsgSetRequest)
            Dim SalesRepQueryRq As ISalesRepQuery = requestMsgSet.AppendSalesRepQueryRq()
        End Sub

        Private Shared Sub BuildSalesRepQueryRq_Initial(ByVal requestMsgSet As IMsgSetRequest, ByVal Initial As String)
            Dim SalesRepQueryRq As ISalesRepQuery = requestMsgSet.AppendSalesRepQueryRq()
            ' mcStartsWith makes this a prefix match on the rep name, not an exact one.
            SalesRepQueryRq.ORListQuery.ListFilter.ORNameFilter.NameFilter.MatchCriterion.SetValue(ENMatchCriterion.mcStartsWith)
            SalesRepQueryRq.ORListQuery.ListFilter.ORNameFilter.NameFilter.Name.SetValue(Initial)
            SalesRepQueryRq.IncludeRetElementList.Add("ListID")
        End Sub

        Private Shared Sub BuildSalesRepQueryRq_ListID(ByVal requestMsgSet As IMsgSetRequest, ByVal ListID As String)
            Dim SalesRepQueryRq As ISalesRepQuery = requestMsgSet.AppendSalesRepQueryRq()
            SalesRepQueryRq.ORListQuery.ListIDList.Add(ListID)
            SalesRepQueryRq.IncludeRetElementList.Add("ListID")
        End Sub
    End Class
End Namespace
