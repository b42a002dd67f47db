' Builds and sends customer requests to QuickBooks through the QBFC SDK, mapping a
' ValsaVex.Data.Customer onto QuickBooks customer records. Each public method creates a message
' set, appends exactly one request through a private builder, sends it with the shared
' sessionManager and reads only the first response. GetListID, GetEditSequence and Existed share
' one full-name query; Insert and Update send an add or a modify request. Update needs the ListID
' and EditSequence that the lookup methods return, so a lookup must come before it. The builders
' cut fields to the SDK's maximum lengths and write some cut values back into the caller's
' customer object.
Imports Interop.QBFC8
Imports System.Configuration

Namespace QuickBooksAPI
''' <summary>
''' All members are Shared and the class keeps no state of its own; every call opens and sends its
''' own message set through sessionManager.
''' </summary>
Public Class Customer
#Region "Methods"

#Region "Public Methods"

    ''' <summary>
    ''' Use to get listID of customer 
    ''' </summary>
    Public Shared Function GetListID(ByVal FullName As String) As String

        ' Stays empty when no response comes back or the status is non-zero, so callers cannot
        ' tell a missing customer from any other non-zero status.
        Dim listID As String = String.Empty

        Try
            ' Asks QBFC for a message set with country code AU and request version 6.1; every
            ' method in this class uses the same arguments.
            Dim requestMsgSet As IMsgSetRequest = sessionManager.CreateMsgSetRequest("AU", 6, 1)
            ' roeStop tells QuickBooks to stop processing the set at the first failing request;
            ' each set here holds only one request.
            requestMsgSet.Attributes.OnError = ENRqOnError.roeStop

            'build customer query
            Customer.BuildCustomerQueryRq(requestMsgSet, FullName)

            'execute QB
            Dim responseMsgSet As IMsgSetResponse = sessionManager.DoRequests(requestMsgSet)
            ' Guards against a missing or empty response set, which leaves the default return
            ' value in place.
            If Not responseMsgSet Is Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                Dim response As IResponse = responseMsgSet.ResponseList.GetAt(0)

                'Process response
                If response.StatusCode = 0 Then
                    ' Detail is typed as a customer list because the request is a customer query;
                    ' the query names a single full name, so the first entry is the one used.
                    Dim returnRS As ICustomerRetList = response.Detail
                    listID = returnRS.GetAt(0).ListID.GetValue
                End If
            End If
        Catch ex As Exception
            ' Wraps every failure, including one raised while reading the returned list, keeping
            ' the original message in the text and the original exception as the inner one.
            Throw New QuickBooksException("Error occurred during Get ListID of customer. " + vbCrLf + ex.Message, ex)
        End Try
        Return listID

    End Function


    ''' <summary>
    ''' Use to get EditSequence of customer 
    ''' </summary>
    Public Shared Function GetEditSequence(ByVal FullName As String) As String

        Dim editSequence As String = String.Empty

        Try
            ' Follows the same request and response steps as GetListID and differs only in the
            ' field read from the result.
            Dim requestMsgSet As IMsgSetRequest = sessionManager.CreateMsgSetRequest("AU", 6, 1)
            requestMsgSet.Attributes.OnError = ENRqOnError.roeStop

            'build customer query
            Customer.BuildCustomerQueryRq(requestMsgSet, FullName)

            'execute QB
            Dim responseMsgSet As IMsgSetResponse = sessionManager.DoRequests(requestMsgSet)
            If Not responseMsgSet Is Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                Dim response As IResponse = responseMsgSet.ResponseList.GetAt(0)

                'Process response
                If response.StatusCode = 0 Then
                    Dim returnRS As ICustomerRetList = response.Detail
                    ' QuickBooks rejects a modify request whose EditSequence is stale, so this
                    ' value should be fetched just before Update is called.
                    editSequence = returnRS.GetAt(0).EditSequence.GetValue
                End If
            End If
        Catch ex As Exception
            Throw New QuickBooksException("Error occurred during Get ListID of customer. " + vbCrLf + ex.Message, ex)
        End Try
        Return editSequence

    End Function


    ''' <summary>
    ''' Reports whether the full-name query succeeded, judging by the status code alone without
    ''' reading the returned list.
    ''' </summary>
    Public Shared Function Existed(ByVal FullName As String) As Boolean

        Dim result As Boolean = False

        Try
            Dim requestMsgSet As IMsgSetRequest = sessionManager.CreateMsgSetRequest("AU", 6, 1)
            requestMsgSet.Attributes.OnError = ENRqOnError.roeStop

            'build customer query
            Customer.BuildCustomerQueryRq(requestMsgSet, FullName)

            'execute QB
            Dim responseMsgSet As IMsgSetResponse = sessionManager.DoRequests(requestMsgSet)
            If Not responseMsgSet Is Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                Dim response As IResponse = responseMsgSet.ResponseList.GetAt(0)

                'Process response
                If response.StatusCode = 0 Then
                    result = True
                End If
            End If
        Catch ex As Exception
            Throw New QuickBooksException("Error occurred during checking customer. " + vbCrLf + ex.Message, ex)
        End Try
        Return result

    End Function


    ''' <summary>
    ''' Use to insert a new customer 
    ''' </summary>
    Public Shared Function Insert(ByVal cpCustomer As ValsaVex.Data.Customer) As IResponse

        ' Returns the raw first response, or Nothing when none came back; unlike Update it does
        ' not check StatusCode, so the caller must.
        Dim response As IResponse = Nothing
        Try
            Dim requestMsgSet As IMsgSetRequest = sessionManager.CreateMsgSetRequest("AU", 6, 1)
            requestMsgSet.Attributes.OnError = ENRqOnError.roeStop

            'build customer add
            Customer.BuildCustomerAddRq(requestMsgSet, cpCustomer)

            'execute QB
            Dim responseMsgSet As IMsgSetResponse = sessionManager.DoRequests(requestMsgSet)
            If Not responseMsgSet Is Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                ' The response keeps the ListID of the new customer because the add request asks
                ' for that element back.
                response = responseMsgSet.ResponseList.GetAt(0)
            End If
        Catch ex As Exception
            Throw New QuickBooksException("Error occurred during insert customer. " + vbCrLf + ex.Message, ex)
        End Try
        Return response

    End Function

    ''' <summary>
    ''' Update existing customer
    ''' </summary>
    Public Shared Function Update(ByVal ListID As String, ByVal EditSequence As String, ByVal cpCustomer As ValsaVex.Data.Customer) As IResponse

        ' Nothing until a response arrives.
        Dim response As IResponse = Nothing

        Try
            Dim requestMsgSet As IMsgSetRequest = sessionManager.CreateMsgSetRequest("AU", 6, 1)
            requestMsgSet.Attributes.OnError = ENRqOnError.roeStop

            'build customer mod
            Customer.BuildCustomerModRq(requestMsgSet, ListID, EditSequence, cpCustomer)

            'execute QB
            Dim responseMsgSet As IMsgSetResponse = sessionManager.DoRequests(requestMsgSet)
            If Not responseMsgSet Is Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                response = responseMsgSet.ResponseList.GetAt(0)
            End If
        Catch ex As Exception
            Throw New QuickBooksException("Error occurred during update customer. " + vbCrLf + ex.Message, ex)
        End Try
        ' This status check sits outside the Try, so its QuickBooksException reaches the caller as
        ' it is rather than being wrapped again; the message shows the code and text, for example
        ' "[3200] …".
        If response.StatusCode <> 0 Then
            Throw New QuickBooksException("Error occurred during update customer. " + vbCrLf + String.Format("[{0}] {1}", response.StatusCode, response.StatusMessage))
        End If

        Return response

    End Function
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Filters by one full name and limits the returned elements to ListID and EditSequence, which
    ''' are the only fields the lookup methods read.
    ''' </summary>
    Private Shared Sub BuildCustomerQueryRq(ByVal requestMsgSet As IMsgSetRequest, ByVal FullName As String)

        Dim customerRq As ICustomerQuery = requestMsgSet.AppendCustomerQueryRq()

        'Set field value for ORCustomerListQuery
        customerRq.ORCustomerListQuery.FullNameList.Add(FullName)
        'Set field value for IncludeRetElementList 
        customerRq.IncludeRetElementList.Add("ListID")
        customerRq.IncludeRetElementList.Add("EditSequence")

    End Sub

    ''' <summary>
    ''' Maps a ValsaVex customer onto an add request. Truncations below assign the shortened values
    ''' to cpCustomer's properties, so the caller's object reflects them after this call.
    ''' </summary>
    Private Shared Sub BuildCustomerAddRq(ByVal requestMsgSet As IMsgSetRequest, ByVal cpCustomer As ValsaVex.Data.Customer)
        Dim shAddress, Contact, Address As String
        Dim CustomerName As String = String.Empty
        Dim CustomerAdd As ICustomerAdd = requestMsgSet.AppendCustomerAddRq

        ' Builds the QuickBooks name. With code "0" the company name is used as it is, without
        ' truncation. Otherwise, for company "Acme Pty Ltd" and code "123", the name is "Acme Pty
        ' Ltd (123)"; a company name of 25 characters or more is cut to its first 25 before the
        ' suffix is added.
        If cpCustomer.CustomerCode = "0" Then
            CustomerName = cpCustomer.CoName
        Else
            If cpCustomer.CoName.Length > 0 Then
                If cpCustomer.CoName.Length < 25 Then
                    CustomerName = cpCustomer.CoName + String.Format(" ({0})", cpCustomer.CustomerCode)
                Else
                    CustomerName = cpCustomer.CoName.Substring(0, 25) + String.Format(" ({0})", cpCustomer.CustomerCode)
                End If
            Else
                ' With no company name, the person's name is used instead; Trim removes the stray
                ' space, so an empty Name with Surname "Lee" gives "Lee (123)".
                CustomerName = String.Format("{0} {1}", cpCustomer.Name, cpCustomer.Surname).Trim
                If CustomerName.Length < 25 Then
                    CustomerName += String.Format(" ({0})", cpCustomer.CustomerCode)
                Else
                    CustomerName = CustomerName.Substring(0, 25) + String.Format(" ({0})", cpCustomer.CustomerCode)
                End If
            End If
        End If

        ' Built from Name and Surname before their truncation below, so it holds the untruncated
        ' values, cut only to the Addr2 maximum.
        Contact = String.Format("{0} {1}", cpCustomer.Name, cpCustomer.Surname).Trim
        If Contact.Length > CustomerAdd.BillAddress.Addr2.GetMaxLength Then
            Contact = Contact.Substring(0, CustomerAdd.BillAddress.Addr2.GetMaxLength)
        End If

        ' CustomerName above was built from the untruncated company name; from here on, CoName
        ' holds the truncated value.
        If cpCustomer.CoName.Length > CustomerAdd.CompanyName.GetMaxLength Then
            cpCustomer.CoName = cpCustomer.CoName.Substring(0, CustomerAdd.CompanyName.GetMaxLength)
        End If
        If cpCustomer.Name.Length > CustomerAdd.FirstName.GetMaxLength Then
            cpCustomer.Name = cpCustomer.Name.Substring(0, CustomerAdd.FirstName.GetMaxLength)
        End If
        If cpCustomer.Surname.Length > CustomerAdd.LastName.GetMaxLength Then
            cpCustomer.Surname = cpCustomer.Surname.Substring(0, CustomerAdd.LastName.GetMaxLength)
        End If


        ' Add is cut here because it is written to Addr3 of both the bill address and, as a
        ' fallback, the ship address.
        If cpCustomer.Add.Length > CustomerAdd.BillAddress.Addr3.GetMaxLength Then
            cpCustomer.Add = cpCustomer.Add.Substring(0, CustomerAdd.BillAddress.Addr3.GetMaxLength)
        End If

        ' Joins Add1 and Add2, so "1 Main St" and "Unit 4" give "1 Main St, Unit 4"; an empty Add2
        ' leaves Add1 alone.
        Address = cpCustomer.Add1 + IIf(cpCustomer.Add2 <> String.Empty, ", " + cpCustomer.Add2, "")
        If Address.Length > CustomerAdd.BillAddress.Addr4.GetMaxLength Then
            Address = Address.Substring(0, CustomerAdd.BillAddress.Addr4.GetMaxLength)
        End If

        'Set field value for Name
        CustomerAdd.Name.SetValue(CustomerName)
        'Set field value for AccountNumber
        CustomerAdd.AccountNumber.SetValue(cpCustomer.CustomerCode)
        'Set field value for IsActive
        If cpCustomer.INACTIVE.ToLower = "true" Then
            ' Only "true", in any letter case, marks the customer inactive; "false" and every
            ' other value, including an empty string, leave it active.
            CustomerAdd.IsActive.SetValue(False)
        ElseIf cpCustomer.INACTIVE.ToLower = "false" Then
            CustomerAdd.IsActive.SetValue(True)
        Else
            CustomerAdd.IsActive.SetValue(True)
        End If

        'Set field value for CompanyName
        CustomerAdd.CompanyName.SetValue(cpCustomer.CoName)
        'Set field value for Salutation
        CustomerAdd.Salutation.SetValue(cpCustomer.Title)
        'Set field value for FirstName
        CustomerAdd.FirstName.SetValue(cpCustomer.Name)
        'Set field value for LastName
        CustomerAdd.LastName.SetValue(cpCustomer.Surname)

        'Set billing address
        CustomerAdd.BillAddress.Addr1.SetValue(cpCustomer.CoName)
        ' Bill address layout: company on Addr1, contact name on Addr2, Add on Addr3 and the
        ' joined Add1/Add2 line on Addr4.
        CustomerAdd.BillAddress.Addr2.SetValue(Contact)
        CustomerAdd.BillAddress.Addr3.SetValue(cpCustomer.Add)
        CustomerAdd.BillAddress.Addr4.SetValue(Address)
        ' City and postal code are passed through without a length check.
        CustomerAdd.BillAddress.City.SetValue(cpCustomer.Sub)
        CustomerAdd.BillAddress.PostalCode.SetValue(cpCustomer.PCODE)

        ' Each ship line falls back to the matching bill value when its ship field is empty; a
        ' non-empty ship field is cut to the ship maximum and written back into cpCustomer.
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

        ' The ship address line is built only when SHADD1 has a value; SHADD2 alone is ignored and
        ' the bill Address is used instead.
        If cpCustomer.SHADD1 <> String.Empty Then
            shAddress = cpCustomer.SHADD1 + IIf(cpCustomer.SHADD2 <> String.Empty, ", " + cpCustomer.SHADD2, "")
            If shAddress.Length > CustomerAdd.ShipAddress.Addr4.GetMaxLength Then
                shAddress = shAddress.Substring(0, CustomerAdd.ShipAddress.Addr4.GetMaxLength)
            End If
            CustomerAdd.ShipAddress.Addr4.SetValue(shAddress)
        Else
            CustomerAdd.ShipAddress.Addr4.SetValue(Address)
        End If

        ' Like the bill address, ship city and postal code are not length-checked.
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

        ' Phone prefers PhHOME, then COPH; when both are empty, Phone is left unset. AltPhone
        ' follows the same pattern with PhWORK, then CUSTMOB.
        If cpCustomer.PhHOME <> String.Empty Then
            CustomerAdd.Phone.SetValue(cpCustomer.PhHOME)
        ElseIf cpCustomer.COPH <> String.Empty Then
            CustomerAdd.Phone.SetValue(cpCustomer.COPH)
        End If
        If cpCustomer.PhWORK <> String.Empty Then
            CustomerAdd.AltPhone.SetValue(cpCustomer.PhWORK)
        ElseIf cpCustomer.CUSTMOB <> String.Empty Then
            CustomerAdd.AltPhone.SetValue(cpCustomer.CUSTMOB)
        End If
        CustomerAdd.Fax.SetValue(cpCustomer.CoFax)
        CustomerAdd.Email.SetValue(cpCustomer.CoEmail)
        ' Uses SHATTENTION, which the ship-address step above may already have shortened to the
        ' Addr2 maximum.
        CustomerAdd.Contact.SetValue(cpCustomer.SHATTENTION)

        ' Default terms come from the paramDefaultTerms_QB app setting and are set only when it
        ' exists and is not empty.
        If ConfigurationManager.AppSettings("paramDefaultTerms_QB") IsNot Nothing AndAlso ConfigurationManager.AppSettings("paramDefaultTerms_QB") <> String.Empty Then
            CustomerAdd.TermsRef.FullName.SetValue(ConfigurationManager.AppSettings("paramDefaultTerms_QB"))
        End If

        'Set field value for IncludeRetElementList 
        CustomerAdd.IncludeRetElementList.Add("ListID")

    End Sub

    ''' <summary>
    ''' Maps the same customer fields onto a modify request for the record given by ListID and
    ''' EditSequence. It follows the add builder, except that Contact is the company name here and
    ''' the phones are taken directly from COPH and CUSTMOB.
    ''' </summary>
    Private Shared Sub BuildCustomerModRq(ByVal requestMsgSet As IMsgSetRequest, ByVal ListID As String, ByVal EditSequence As String, ByVal cpCustomer As ValsaVex.Data.Customer)
        Dim shAddress, Contact, Address As String
        Dim CustomerName As String = String.Empty

        Dim CustomerMod As ICustomerMod = requestMsgSet.AppendCustomerModRq()

        'Set field value for ListID 
        CustomerMod.ListID.SetValue(ListID)
        'Set field value for EditSequence
        CustomerMod.EditSequence.SetValue(EditSequence)


        ' Uses the same naming rule as the add request, so an unchanged customer keeps the same
        ' QuickBooks name.
        If cpCustomer.CustomerCode = "0" Then
            CustomerName = cpCustomer.CoName
        Else
            If cpCustomer.CoName.Length > 0 Then
                If cpCustomer.CoName.Length < 25 Then
                    CustomerName = cpCustomer.CoName + String.Format(" ({0})", cpCustomer.CustomerCode)
                Else
                    CustomerName = cpCustomer.CoName.Substring(0, 25) + String.Format(" ({0})", cpCustomer.CustomerCode)
                End If
            Else
                CustomerName = String.Format("{0} {1}", cpCustomer.Name, cpCustomer.Surname).Trim
                If CustomerName.Length < 25 Then
                    CustomerName += String.Format(" ({0})", cpCustomer.CustomerCode)
                Else
                    CustomerName = CustomerName.Substring(0, 25) + String.Format(" ({0})", cpCustomer.CustomerCode)
                End If
            End If
        End If

        ' Unlike the add request, Contact here is the company name cut to the Addr1 maximum, or
        ' the person's name when there is no company name; a company name of exactly the maximum
        ' length goes through Substring, which leaves it whole.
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

        ' CoName is cut to the CompanyName maximum only after Contact has been taken from it.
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

        ' Joined the same way as in the add request, for example "1 Main St, Unit 4".
        Address = cpCustomer.Add1 + IIf(cpCustomer.Add2 <> String.Empty, ", " + cpCustomer.Add2, "")
        If Address.Length > CustomerMod.BillAddress.Addr4.GetMaxLength Then
            Address = Address.Substring(0, CustomerMod.BillAddress.Addr4.GetMaxLength)
        End If

        'Set field value for Name
        CustomerMod.Name.SetValue(CustomerName)
        'Set field value for AccountNumber
        CustomerMod.AccountNumber.SetValue(cpCustomer.CustomerCode)
        'Set field value for IsActive
        If cpCustomer.INACTIVE.ToLower = "true" Then
            ' The same INACTIVE rule as the add request: only "true", in any case, makes the
            ' customer inactive.
            CustomerMod.IsActive.SetValue(False)
        ElseIf cpCustomer.INACTIVE.ToLower = "false" Then
            CustomerMod.IsActive.SetValue(True)
        Else
            CustomerMod.IsActive.SetValue(True)
        End If
        'Set field value for CompanyName
        CustomerMod.CompanyName.SetValue(cpCustomer.CoName)
        'Set field value for Salutation
        CustomerMod.Salutation.SetValue(cpCustomer.Title)
        'Set field value for FirstName
        CustomerMod.FirstName.SetValue(cpCustomer.Name)
        'Set field value for LastName
        CustomerMod.LastName.SetValue(cpCustomer.Surname)

        'Set billing address
        CustomerMod.BillAddress.Addr1.SetValue(cpCustomer.CoName)
        ' Addr2 here carries the company-based Contact, not the person's name as in the add
        ' request.
        CustomerMod.BillAddress.Addr2.SetValue(Contact)
        CustomerMod.BillAddress.Addr3.SetValue(cpCustomer.Add)
        CustomerMod.BillAddress.Addr4.SetValue(Address)
        CustomerMod.BillAddress.City.SetValue(cpCustomer.Sub)
        CustomerMod.BillAddress.PostalCode.SetValue(cpCustomer.PCODE)

        ' The ship address fallbacks match the add request, with each empty ship field taking the
        ' bill value.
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
            shAddress = cpCustomer.SHADD1 + IIf(cpCustomer.SHADD2 <> String.Empty, ", " + cpCustomer.SHADD2, "")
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

        ' Phone and AltPhone take COPH and CUSTMOB directly, even when empty; PhHOME and PhWORK
        ' are not consulted here as they are in the add request.
        CustomerMod.Phone.SetValue(cpCustomer.COPH)
        CustomerMod.AltPhone.SetValue(cpCustomer.CUSTMOB)
        CustomerMod.Fax.SetValue(cpCustomer.CoFax)
        CustomerMod.Email.SetValue(cpCustomer.CoEmail)
        CustomerMod.Contact.SetValue(cpCustomer.SHATTENTION)

        ' Applies the same paramDefaultTerms_QB rule as the add request, so a customer's terms are
        ' set again on every update while the setting has a value.
        If ConfigurationManager.AppSettings("paramDefaultTerms_QB") IsNot Nothing AndAlso ConfigurationManager.AppSettings("paramDefaultTerms_QB") <> String.Empty Then
            CustomerMod.TermsRef.FullName.SetValue(ConfigurationManager.AppSettings("paramDefaultTerms_QB"))
        End If

    End Sub

#End Region

#End Region
End Class
End Namespace
