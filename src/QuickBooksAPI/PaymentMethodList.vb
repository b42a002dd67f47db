' Checks whether a payment method with a given name exists in QuickBooks, and adds one by name.
' Both calls build a single-request set, send it through the shared sessionManager, and read only
' the first response. Existed turns the status into a Boolean, while Insert returns the response
' and raises an error for any nonzero status.
Imports Interop.QBFC8

Namespace QuickBooksAPI
Public Class PaymentMethodList
    ''' <summary>
    ''' Status 0 on the query means the name was found; any other status gives False.
    ''' </summary>
    Public Shared Function Existed(ByVal PaymentMethodName As String) As Boolean
        Dim result As Boolean = False
        Try
            Dim requestMsgSet As IMsgSetRequest = sessionManager.CreateMsgSetRequest("AU", 6, 1)
            requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue

            BuildPaymentMethodQueryRq(requestMsgSet, PaymentMethodName)

            Dim responseMsgSet As IMsgSetResponse = sessionManager.DoRequests(requestMsgSet)

            If Not responseMsgSet Is Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                Dim response As IResponse = responseMsgSet.ResponseList.GetAt(0)

                If response.StatusCode = 0 Then
                    result = True
                End If
            End If
        Catch e As Exception
            Throw New QuickBooksException("Error occurred during checking PaymentMethod. " + vbCrLf + e.Message, e)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Adds the payment method and returns the first response on success. A nonzero status is
    ''' raised as a QuickBooksException whose message carries the status code and status text.
    ''' </summary>
    Public Shared Function Insert(ByVal PaymentMethodName As String) As IResponse
        Dim Response As IResponse = Nothing
        Dim responseMsgSet As IMsgSetResponse

        Try
            Dim requestMsgSet As IMsgSetRequest = sessionManager.CreateMsgSetRequest("AU", 6, 1)
            requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue

            BuildPaymentMethodAddQueryRq(requestMsgSet, PaymentMethodName)

            responseMsgSet = sessionManager.DoRequests(requestMsgSet)

            If Not responseMsgSet Is Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                Response = responseMsgSet.ResponseList.GetAt(0)
            End If
        Catch e As Exception
            Throw New QuickBooksException("Error occurred during insert PaymentMethod. " + vbCrLf + e.Message, e)
        End Try

        ' This check sits outside the Try, so its QuickBooksException is not wrapped a second time
        ' by the Catch above.
        If Response.StatusCode <> 0 Then
            Throw New QuickBooksException("Error occurred during insert PaymentMethod. " + vbCrLf + _
                                          String.Format("[{0}] {1}", _
                                                        Response.StatusCode, _
                                                        Response.StatusMessage))
        End If

        Return Response
    End Function
    Private Shared Sub BuildPaymentMethodQueryRq(ByVal requestMsgSet As IMsgSetRequest, ByVal PaymentMethodName As String)
        Dim PaymentMethodQuery As IPaymentMethodQuery = requestMsgSet.AppendPaymentMethodQueryRq()
        PaymentMethodQuery.ORPaymentMethodListQuery.FullNameList.Add(PaymentMethodName)
    End Sub
    Private Shared Sub BuildPaymentMethodAddQueryRq(ByVal requestMsgSet As IMsgSetRequest, ByVal PaymentMethodName As String)
        Dim PaymentMethodAdd As IPaymentMethodAdd = requestMsgSet.AppendPaymentMethodAddRq()
        PaymentMethodAdd.Name.SetValue(PaymentMethodName)
    End Sub
End Class
End Namespace
