' Reads, creates and updates QuickBooks customer records through the QBFC session held by
' Utility.sessionManager. Every public method follows the same path. It creates a message set with
' OnError set to stop, appends one request through a private builder, sends it with DoRequests and
' reads the first response, wrapping any exception in a QuickBooksException. The lookups share one
' query builder that asks for ListID and EditSequence by full name, and Update takes those two
' values back to pick the record and its current revision. The add and mod builders map an
' application customer onto QuickBooks fields, shortening strings to each field's maximum length
' and filling blank ship-to fields from the billing ones.
Imports Interop.QBFC8
Imports System.Configuration

Namespace QuickBooksAPI
Public Class Customer

#Region "Get Functions"

    ''' <summary>
    ''' Returns the ListID of the first customer whose full name matches. It returns an empty string
    ''' when no response set arrives, the response list is empty or the status code is nonzero, so
    ''' callers cannot tell those cases apart.
    ''' </summary>
    Public Shared Function GetListID(ByVal FullName As String) As String
        Dim _ListID As String = String.Empty

        Try
            'Create the message set request object to hold our request
            Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
            ' roeStop tells QuickBooks to stop at the first failing request in the set; each set
            ' built in this class holds a single request.
            requestMsgSet.Attributes.OnError = ENRqOnError.roeStop
            'Build the query request
            BuildCustomerQueryRq(requestMsgSet, FullName)

            'Perform the request and obtain a response from QuickBooks
            Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)

            ' A null response set or an empty response list leaves the empty default in place
            ' rather than throwing.
            If responseMsgSet IsNot Nothing Then
                If responseMsgSet.ResponseList.Count > 0 Then
                    'Get the response for the query request we sent (may have multiple responses if you have multiple request possible)
                    Dim response As IResponse = responseMsgSet.ResponseList.GetAt(0)

                    'Status code 0 indicates a successful response - we can access the value from the response object
                    If response.StatusCode = 0 Then
                        ' Only the first returned customer is read, and because the query names
                        ' only ListID and EditSequence as return elements, other fields of that
                        ' customer are not filled.
                        _ListID = CType(response.Detail, ICustomerRetList).GetAt(0).ListID.GetValue()
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure in building, sending or reading, including the cast of Detail, reaches
            ' the caller as a QuickBooksException that carries the original message and keeps the
            ' original as the inner exception.
            Throw New QuickBooksException("Error occurred during Get ListID of customer. " & vbCrLf & ex.Message, ex)
        End Try
        Return _ListID
    End Function

    ''' <summary>
    ''' Runs the same query as GetListID but returns EditSequence, the revision marker that a
    ''' CustomerMod must carry. A value read before another change to the record no longer matches,
    ''' so it is only good for the update that follows it.
    ''' </summary>
    Public Shared Function GetEditSequence(ByVal FullName As String) As String
        Dim _EditSequence As String = String.Empty

        Try
            'Create the message set request object to hold our request
            Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
            requestMsgSet.Attributes.OnError = ENRqOnError.roeStop
            'Build the query request
            BuildCustomerQueryRq(requestMsgSet, FullName)

            'Perform the request and obtain a response from QuickBooks
            Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)

            If responseMsgSet IsNot Nothing Then
                If responseMsgSet.ResponseList.Count > 0 Then
                    'Get the response for the query request we sent (may have multiple responses if you have multiple request possible)
                    Dim response As IResponse = responseMsgSet.ResponseList.GetAt(0)

                    'Status code 0 indicates a successful response - we can access the value from the response object
                    If response.StatusCode = 0 Then
                        ' Each getter issues its own query, so obtaining both ListID and
                        ' EditSequence costs two identical round trips.
                        _EditSequence = CType(response.Detail, ICustomerRetList).GetAt(0).EditSequence.GetValue()
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New QuickBooksException("Error occurred during Get ListID of customer. " & vbCrLf & ex.Message, ex)
        End Try
        Return _EditSequence
    End Function

#End Region

#Region "Existed"

    ''' <summary>
    ''' Tells whether a customer with this full name exists by running the shared query and checking
    ''' only the status. Status 0 gives True; any other status, no response set or an empty response
    ''' list gives False.
    ''' </summary>
    Public Shared Function Existed(ByVal FullName As String) As Boolean
        Dim _Existed As Boolean = False

        Try
            'Create the message set request object to hold our request
            Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
            requestMsgSet.Attributes.OnError = ENRqOnError.roeStop
            'Build the query request
            BuildCustomerQueryRq(requestMsgSet, FullName)

            'Perform the request and obtain a response from QuickBooks
            Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)

            If responseMsgSet IsNot Nothing Then
                If responseMsgSet.ResponseList.Count > 0 Then
                    'Get the response for the query request we sent (may have multiple responses if you have multiple request possible)
                    Dim response As IResponse = responseMsgSet.ResponseList.GetAt(0)

                    'Status code 0 indicates a successful response - we can access the value from the response object
                    If response.StatusCode = 0 Then
                        ' The returned customer list is not read here; a status of 0 alone counts
                        ' as found.
                        _Existed = True
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New QuickBooksException("Error occurred during checking customer. " & vbCrLf & ex.Message, ex)
        End Try
        Return _Existed
    End Function

#End Region

#Region "Insert"

    ''' <summary>
    ''' Sends a CustomerAdd built from cpCustomer and returns the first response as is, or Nothing
    ''' when no response set or an empty list comes back. Unlike Update, a nonzero status is not
    ''' turned into an exception, so the caller must check StatusCode and StatusMessage itself.
    ''' </summary>
    Public Shared Function Insert(ByVal cpCustomer As WindowsApplication1.ValsaVex.Data.Customer) As IResponse
        Dim _response As IResponse = Nothing

        Try
            'Create the message set request object to hold our request
            Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
            requestMsgSet.Attributes.OnError = ENRqOnError.roeStop
            'Build the insert request
            BuildCustomerAddRq(requestMsgSet, cpCustomer)

            'Perform the request and obtain a response from QuickBooks
            Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)

            If responseMsgSet IsNot Nothing Then
                If responseMsgSet.ResponseList.Count > 0 Then
                    'Get the response for the request we sent (may have multiple responses if you have multiple request possible)
                    _response = responseMsgSet.ResponseList.GetAt(0)
                End If
            End If
        Catch ex As Exception
            ' Only exceptions thrown while building or sending are wrapped; a QuickBooks error
            ' status is not an exception and passes through in the returned response.
            Throw New QuickBooksException("Error occurred during insert customer. " & vbCrLf & ex.Message, ex)
        End Try

        Return _response
    End Function

#End Region

#Region "Update"

    ''' <summary>
    ''' Sends a CustomerMod for the record identified by ListID and EditSequence, in the form
    ''' GetListID and GetEditSequence return them. It returns the first response only when its
    ''' status is 0.
    ''' </summary>
    Public Shared Function Update(ByVal ListID As String, ByVal EditSequence As String, ByVal cpCustomer As WindowsApplication1.ValsaVex.Data.Customer) As IResponse
        Dim _response As IResponse = Nothing

        Try
            'Create the message set request object to hold our request
            Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
            requestMsgSet.Attributes.OnError = ENRqOnError.roeStop
            'Build the update request
            BuildCustomerModRq(requestMsgSet, ListID, EditSequence, cpCustomer)

            'Perform the request and obtain a response from QuickBooks
            Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)

            If responseMsgSet IsNot Nothing Then
                If responseMsgSet.ResponseList.Count > 0 Then
                    'Get the response for the request we sent (may have multiple responses if you have multiple request possible)
                    _response = responseMsgSet.ResponseList.GetAt(0)
                End If
            End If
        Catch ex As Exception
            Throw New QuickBooksException("Error occurred during update customer. " & vbCrLf & ex.Message, ex)
        End Try

        ' The status check sits outside the Try, so this QuickBooksException reaches the caller
        ' directly instead of being wrapped a second time by the Catch. For example, status 500
        ' with message M gives the fixed prefix, a line break, then "[500] M".
        If _response.StatusCode <> 0 Then
            Throw New QuickBooksException("Error occurred during update customer. " & vbCrLf & String.Format("[{0}] {1}", _response.StatusCode, _response.StatusMessage))
        End If

        Return _response
    End Function

#End Region

#Region "Request Builders"

    ''' <summary>
    ''' Builds the one query all three lookups share: a match on a single full name, with the return
    ''' limited to ListID and EditSequence so both getters can read from the same request.
    ''' </summary>
    Private Shared Sub BuildCustomerQueryRq(ByVal requestMsgSet As IMsgSetRequest, ByVal FullName As String)
        Dim CustomerQueryRq As ICustomerQuery
        CustomerQueryRq = requestMsgSet.AppendCustomerQueryRq()
        'Set field value for FullName
        CustomerQueryRq.ORCustomerListQuery.FullNameList.Add(FullName)
        ' Naming return elements limits what QuickBooks sends back; any other field read from the
        ' returned customer would be absent.
        CustomerQueryRq.IncludeRetElementList.Add("ListID")
        CustomerQueryRq.IncludeRetElementList.Add("EditSequence")
    End Sub

    ''' <summary>
    ''' Maps cpCustomer onto a CustomerAdd, and the order of steps matters. Name and Contact are
    ''' built from the values before any truncation. Then several cpCustomer fields are shortened in
    ''' place to the QBFC maximum length of the field they fill, and only after that are the values
    ''' set.
    ''' </summary>
    Private Shared Sub BuildCustomerAddRq(ByVal requestMsgSet As IMsgSetRequest, ByVal cpCustomer As WindowsApplication1.ValsaVex.Data.Customer)
        Dim Name As String = String.Empty
        Dim Contact As String
        Dim Address As String
        Dim CustomerAdd As ICustomerAdd
        CustomerAdd = requestMsgSet.AppendCustomerAddRq()
        ' With code "0" the company name is used alone and uncut. Otherwise the company name, or
        ' the trimmed first and last name when it is empty, is cut to 25 characters and followed
        ' by the code in parentheses. For example, a 30-character company name with code 123 gives
        ' its first 25 characters plus " (123)", 31 characters in all.
        If cpCustomer.CustomerCode = "0" Then
            Name = cpCustomer.CoName
        Else
            If cpCustomer.CoName.Length > 0 Then
                ' A name of exactly 25 characters takes the Else branch, where Substring(0, 25)
                ' returns it whole, so both branches give the same result for it.
                If cpCustomer.CoName.Length < 25 Then
                    Name = cpCustomer.CoName & String.Format(" ({0})", cpCustomer.CustomerCode)
                Else
                    Name = cpCustomer.CoName.Substring(0, 25) & String.Format(" ({0})", cpCustomer.CustomerCode)
                End If
            Else
                Name = String.Format("{0} {1}", cpCustomer.Name, cpCustomer.Surname).Trim
                If Name.Length < 25 Then
                    Name = Name & String.Format(" ({0})", cpCustomer.CustomerCode)
                Else
                    Name = Name.Substring(0, 25) & String.Format(" ({0})", cpCustomer.CustomerCode)
                End If
            End If
        End If

        Contact = String.Format("{0} {1}", cpCustomer.Name, cpCustomer.Surname).Trim
        If Contact.Length > CustomerAdd.BillAddress.Addr2.GetMaxLength Then
            Contact = Contact.Substring(0, CustomerAdd.BillAddress.Addr2.GetMaxLength)
        End If

        ' These truncations write the shortened values back into cpCustomer's properties, and
        ' every later line reads the shortened values.
        If cpCustomer.CoName.Length > CustomerAdd.CompanyName.GetMaxLength Then
            cpCustomer.CoName = cpCustomer.CoName.Substring(0, CustomerAdd.CompanyName.GetMaxLength)
        End If

        If cpCustomer.Name.Length > CustomerAdd.FirstName.GetMaxLength Then
            cpCustomer.Name = cpCustomer.Name.Substring(0, CustomerAdd.FirstName.GetMaxLength)
        End If

        If cpCustomer.Surname.Length > CustomerAdd.LastName.GetMaxLength Then
            cpCustomer.Surname = cpCustomer.Surname.Substring(0, CustomerAdd.LastName.GetMaxLength)
        End If

        If cpCustomer.Add.Length > CustomerAdd.BillAddress.Addr3.GetMaxLength Then
            cpCustomer.Add = cpCustomer.Add.Substring(0, CustomerAdd.BillAddress.Addr3.GetMaxLength)
        End If

        ' The comma is added only when the second line is not empty. Add1 "12 High St" and Add2
        ' "Unit 4" give "12 High St, Unit 4", while an empty Add2 gives "12 High St".
        Address = cpCustomer.Add1 + IIf(cpCustomer.Add2 <> String.Empty, ", " & cpCustomer.Add2, "")
        If Address.Length > CustomerAdd.BillAddress.Addr4.GetMaxLength Then
            Address = Address.Substring(0, CustomerAdd.BillAddress.Addr4.GetMaxLength)
        End If

        CustomerAdd.Name.SetValue(Name)
        CustomerAdd.AccountNumber.SetValue(cpCustomer.CustomerCode)
        ' INACTIVE is compared without regard to case: only "true" marks the customer inactive,
        ' and "false" or any other value, including empty, leaves it active.
        If cpCustomer.INACTIVE.ToLower = "true" Then
            CustomerAdd.IsActive.SetValue(False)
        ElseIf cpCustomer.INACTIVE.ToLower = "false" Then
            CustomerAdd.IsActive.SetValue(True)
        Else
            CustomerAdd.IsActive.SetValue(True)
        End If
        CustomerAdd.CompanyName.SetValue(cpCustomer.CoName)
        CustomerAdd.Salutation.SetValue(cpCustomer.Title)
        CustomerAdd.FirstName.SetValue(cpCustomer.Name)
        CustomerAdd.LastName.SetValue(cpCustomer.Surname)
        CustomerAdd.BillAddress.Addr1.SetValue(cpCustomer.CoName)
        CustomerAdd.BillAddress.Addr2.SetValue(Contact)
        CustomerAdd.BillAddress.Addr3.SetValue(cpCustomer.Add)
        CustomerAdd.BillAddress.Addr4.SetValue(Address)
        CustomerAdd.BillAddress.City.SetValue(cpCustomer.Sub)
        CustomerAdd.BillAddress.PostalCode.SetValue(cpCustomer.PCODE)

        ' Each ship-to line takes its own value when it is not empty, shortened to that ship-to
        ' line's limit. Otherwise it falls back to the value already used on the matching bill-to
        ' line, so a customer with no ship-to data gets a copy of the billing address.
        If cpCustomer.SHNAME <> String.Empty Then
            If cpCustomer.SHNAME.Length > CustomerAdd.ShipAddress.Addr1.GetMaxLength Then
                cpCustomer.SHNAME = cpCustomer.SHNAME.Substring(0, CustomerAdd.ShipAddress.Addr1.GetMaxLength)
            End If
            CustomerAdd.ShipAddress.Addr1.SetValue(cpCustomer.SHNAME)
        Else
            CustomerAdd.ShipAddress.Addr1.SetValue(cpCustomer.CoName)
        End If

        If cpCustomer.SHATTENTION <> String.Empty Then
            If cpCustomer.SHATTENTION.Length > CustomerAdd.ShipAddress.Addr2.GetMaxLength Then
                cpCustomer.SHATTENTION = cpCustomer.SHATTENTION.Substring(0, CustomerAdd.ShipAddress.Addr2.GetMaxLength)
            End If
            CustomerAdd.ShipAddress.Addr2.SetValue(cpCustomer.SHATTENTION)
        Else
            CustomerAdd.ShipAddress.Addr2.SetValue(Contact)
        End If

        If cpCustomer.SHADD <> String.Empty Then
            If cpCustomer.SHADD.Length > CustomerAdd.ShipAddress.Addr3.GetMaxLength Then
                cpCustomer.SHADD = cpCustomer.SHADD.Substring(0, CustomerAdd.ShipAddress.Addr3.GetMaxLength)
            End If
            CustomerAdd.ShipAddress.Addr3.SetValue(cpCustomer.SHADD)
        Else
            CustomerAdd.ShipAddress.Addr3.SetValue(cpCustomer.Add)
        End If

        ' The ship-to street line is built like Address, from SHADD1 plus ", " and SHADD2 when
        ' present. When SHADD1 is empty, SHADD2 is ignored and the billing Address is used.
        If cpCustomer.SHADD1 <> String.Empty Then
            Dim shAddress As String = cpCustomer.SHADD1 + IIf(cpCustomer.SHADD2 <> String.Empty, ", " & cpCustomer.SHADD2, "")
            If shAddress.Length > CustomerAdd.ShipAddress.Addr4.GetMaxLength Then
                shAddress = shAddress.Substring(0, CustomerAdd.ShipAddress.Addr4.GetMaxLength)
            End If
            CustomerAdd.ShipAddress.Addr4.SetValue(shAddress)
        Else
            CustomerAdd.ShipAddress.Addr4.SetValue(Address)
        End If

        ' City and postal code fall back the same way but are not shortened before being set.
        If cpCustomer.SHSUB <> String.Empty Then
            CustomerAdd.ShipAddress.City.SetValue(cpCustomer.SHSUB)
        Else
            CustomerAdd.ShipAddress.City.SetValue(cpCustomer.Sub)
        End If

        If cpCustomer.SHPCODE <> String.Empty Then
            CustomerAdd.ShipAddress.PostalCode.SetValue(cpCustomer.SHPCODE)
        Else
            CustomerAdd.ShipAddress.PostalCode.SetValue(cpCustomer.PCODE)
        End If

        ' Phone prefers the home number and falls back to the company phone; if both are empty,
        ' Phone is not set at all.
        If cpCustomer.PhHOME <> String.Empty Then
            CustomerAdd.Phone.SetValue(cpCustomer.PhHOME)
        Else
            If cpCustomer.COPH <> String.Empty Then
                CustomerAdd.Phone.SetValue(cpCustomer.COPH)
            End If
        End If

        ' AltPhone prefers the work number and falls back to the mobile, again leaving the field
        ' unset when both are empty.
        If cpCustomer.PhWORK <> String.Empty Then
            CustomerAdd.AltPhone.SetValue(cpCustomer.PhWORK)
        Else
            If cpCustomer.CUSTMOB <> String.Empty Then
                CustomerAdd.AltPhone.SetValue(cpCustomer.CUSTMOB)
            End If
        End If

        CustomerAdd.Fax.SetValue(cpCustomer.CoFax)
        CustomerAdd.Email.SetValue(cpCustomer.CoEmail)
        CustomerAdd.Contact.SetValue(cpCustomer.SHATTENTION)

        ' Set default Terms from the application configuration.
        If ConfigurationManager.AppSettings("paramDefaultTerms_QB") IsNot Nothing AndAlso ConfigurationManager.AppSettings("paramDefaultTerms_QB") <> String.Empty Then
            ' Terms are set only when the paramDefaultTerms_QB app setting exists and is not
            ' empty, and the value is sent as a reference to a terms entry by its full name.
            CustomerAdd.TermsRef.FullName.SetValue(ConfigurationManager.AppSettings("paramDefaultTerms_QB"))
        End If

        ' With only ListID requested, the response detail carries the new customer's ListID and
        ' none of its other fields.
        CustomerAdd.IncludeRetElementList.Add("ListID")
    End Sub

    ''' <summary>
    ''' Builds a CustomerMod with the same field rules as the add, with two differences: Contact
    ''' prefers the company name, and the phones are sent as is, with no fallback.
    ''' </summary>
    Private Shared Sub BuildCustomerModRq(ByVal requestMsgSet As IMsgSetRequest, ByVal ListID As String, ByVal EditSequence As String, ByVal cpCustomer As WindowsApplication1.ValsaVex.Data.Customer)
        Dim Name As String = String.Empty
        Dim Contact As String
        Dim Address As String

        Dim CustomerMod As ICustomerMod
        CustomerMod = requestMsgSet.AppendCustomerModRq()

        ' ListID picks the record, and EditSequence must match that record's current revision or
        ' QuickBooks refuses the change.
        CustomerMod.ListID.SetValue(ListID)
        CustomerMod.EditSequence.SetValue(EditSequence)

        ' Name follows the same rules as in BuildCustomerAddRq, so an updated customer keeps the
        ' name form the add produced for the same data.
        If cpCustomer.CustomerCode = "0" Then
            Name = cpCustomer.CoName
        Else
            If cpCustomer.CoName.Length > 0 Then
                If cpCustomer.CoName.Length < 25 Then
                    Name = cpCustomer.CoName & String.Format(" ({0})", cpCustomer.CustomerCode)
                Else
                    Name = cpCustomer.CoName.Substring(0, 25) & String.Format(" ({0})", cpCustomer.CustomerCode)
                End If
            Else
                Name = String.Format("{0} {1}", cpCustomer.Name, cpCustomer.Surname).Trim
                If Name.Length < 25 Then
                    Name = Name & String.Format(" ({0})", cpCustomer.CustomerCode)
                Else
                    Name = Name.Substring(0, 25) & String.Format(" ({0})", cpCustomer.CustomerCode)
                End If
            End If
        End If

        Contact = String.Empty
        If cpCustomer.CoName.Length > 0 Then
            If cpCustomer.CoName.Length < CustomerMod.BillAddress.Addr1.GetMaxLength Then
                Contact = cpCustomer.CoName
            Else
                Contact = cpCustomer.CoName.Substring(0, CustomerMod.BillAddress.Addr1.GetMaxLength)
            End If
        Else
            Contact = String.Format("{0} {1}", cpCustomer.Name, cpCustomer.Surname).Trim
            If Contact.Length > CustomerMod.BillAddress.Addr1.GetMaxLength Then
                Contact = Contact.Substring(0, CustomerMod.BillAddress.Addr1.GetMaxLength)
            End If
        End If

        ' As in the add, these truncations run after Name and Contact are built and write the
        ' shortened values back into cpCustomer.
        If cpCustomer.CoName.Length > CustomerMod.CompanyName.GetMaxLength Then
            cpCustomer.CoName = cpCustomer.CoName.Substring(0, CustomerMod.CompanyName.GetMaxLength)
        End If

        If cpCustomer.Name.Length > CustomerMod.FirstName.GetMaxLength Then
            cpCustomer.Name = cpCustomer.Name.Substring(0, CustomerMod.FirstName.GetMaxLength)
        End If

        If cpCustomer.Surname.Length > CustomerMod.LastName.GetMaxLength Then
            cpCustomer.Surname = cpCustomer.Surname.Substring(0, CustomerMod.LastName.GetMaxLength)
        End If

        If cpCustomer.Add.Length > CustomerMod.BillAddress.Addr3.GetMaxLength Then
            cpCustomer.Add = cpCustomer.Add.Substring(0, CustomerMod.BillAddress.Addr3.GetMaxLength)
        End If

        Address = cpCustomer.Add1 + IIf(cpCustomer.Add2 <> String.Empty, ", " & cpCustomer.Add2, "")
        If Address.Length > CustomerMod.BillAddress.Addr4.GetMaxLength Then
            Address = Address.Substring(0, CustomerMod.BillAddress.Addr4.GetMaxLength)
        End If

        CustomerMod.Name.SetValue(Name)
        CustomerMod.AccountNumber.SetValue(cpCustomer.CustomerCode)
        If cpCustomer.INACTIVE.ToLower = "true" Then
            CustomerMod.IsActive.SetValue(False)
        ElseIf cpCustomer.INACTIVE.ToLower = "false" Then
            CustomerMod.IsActive.SetValue(True)
        Else
            CustomerMod.IsActive.SetValue(True)
        End If
        CustomerMod.CompanyName.SetValue(cpCustomer.CoName)
        CustomerMod.Salutation.SetValue(cpCustomer.Title)
        CustomerMod.FirstName.SetValue(cpCustomer.Name)
        CustomerMod.LastName.SetValue(cpCustomer.Surname)
        CustomerMod.BillAddress.Addr1.SetValue(cpCustomer.CoName)
        CustomerMod.BillAddress.Addr2.SetValue(Contact)
        CustomerMod.BillAddress.Addr3.SetValue(cpCustomer.Add)
        CustomerMod.BillAddress.Addr4.SetValue(Address)
        CustomerMod.BillAddress.City.SetValue(cpCustomer.Sub)
        CustomerMod.BillAddress.PostalCode.SetValue(cpCustomer.PCODE)

        ' Each ship-to fallback below matches the add builder line for line, so the two builders
        ' produce the same ship-to data from the same customer.
        If cpCustomer.SHNAME <> String.Empty Then
            If cpCustomer.SHNAME.Length > CustomerMod.ShipAddress.Addr1.GetMaxLength Then
                cpCustomer.SHNAME = cpCustomer.SHNAME.Substring(0, CustomerMod.ShipAddress.Addr1.GetMaxLength)
            End If
            CustomerMod.ShipAddress.Addr1.SetValue(cpCustomer.SHNAME)
        Else
            CustomerMod.ShipAddress.Addr1.SetValue(cpCustomer.CoName)
        End If

        If cpCustomer.SHATTENTION <> String.Empty Then
            If cpCustomer.SHATTENTION.Length > CustomerMod.ShipAddress.Addr2.GetMaxLength Then
                cpCustomer.SHATTENTION = cpCustomer.SHATTENTION.Substring(0, CustomerMod.ShipAddress.Addr2.GetMaxLength)
            End If
            CustomerMod.ShipAddress.Addr2.SetValue(cpCustomer.SHATTENTION)
        Else
            CustomerMod.ShipAddress.Addr2.SetValue(Contact)
        End If

        If cpCustomer.SHADD <> String.Empty Then
            If cpCustomer.SHADD.Length > CustomerMod.ShipAddress.Addr3.GetMaxLength Then
                cpCustomer.SHADD = cpCustomer.SHADD.Substring(0, CustomerMod.ShipAddress.Addr3.GetMaxLength)
            End If
            CustomerMod.ShipAddress.Addr3.SetValue(cpCustomer.SHADD)
        Else
            CustomerMod.ShipAddress.Addr3.SetValue(cpCustomer.Add)
        End If

        If cpCustomer.SHADD1 <> String.Empty Then
            Dim shAddress As String = cpCustomer.SHADD1 + IIf(cpCustomer.SHADD2 <> String.Empty, ", " & cpCustomer.SHADD2, "")
            If shAddress.Length > CustomerMod.ShipAddress.Addr4.GetMaxLength Then
                shAddress = shAddress.Substring(0, CustomerMod.ShipAddress.Addr4.GetMaxLength)
            End If

            CustomerMod.ShipAddress.Addr4.SetValue(shAddress)
        Else
            CustomerMod.ShipAddress.Addr4.SetValue(Address)
        End If

        If cpCustomer.SHSUB <> String.Empty Then
            CustomerMod.ShipAddress.City.SetValue(cpCustomer.SHSUB)
        Else
            CustomerMod.ShipAddress.City.SetValue(cpCustomer.Sub)
        End If

        If cpCustomer.SHPCODE <> String.Empty Then
            CustomerMod.ShipAddress.PostalCode.SetValue(cpCustomer.SHPCODE)
        Else
            CustomerMod.ShipAddress.PostalCode.SetValue(cpCustomer.PCODE)
        End If

        ' Phone and AltPhone always get COPH and CUSTMOB. The home and work numbers the add
        ' prefers are not sent, and an empty value is set rather than skipped.
        CustomerMod.Phone.SetValue(cpCustomer.COPH)
        CustomerMod.AltPhone.SetValue(cpCustomer.CUSTMOB)
        CustomerMod.Fax.SetValue(cpCustomer.CoFax)
        CustomerMod.Email.SetValue(cpCustomer.CoEmail)
        CustomerMod.Contact.SetValue(cpCustomer.SHATTENTION)

        ' Set default Terms from the application configuration.
        If ConfigurationManager.AppSettings("paramDefaultTerms_QB") IsNot Nothing AndAlso ConfigurationManager.AppSettings("paramDefaultTerms_QB") <> String.Empty Then
            ' With the setting missing or empty, TermsRef is left out of the mod, and the
            ' customer's existing terms are not changed.
            CustomerMod.TermsRef.FullName.SetValue(ConfigurationManager.AppSettings("paramDefaultTerms_QB"))
        End If
    End Sub
#End Region

End Class
End Namespace
