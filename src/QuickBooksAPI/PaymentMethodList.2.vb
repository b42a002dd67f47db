' Checks whether a QuickBooks payment method with a given name exists, and adds a payment method
' by name. Each public function creates, sends and reads its own single-request message set
' through Utility.sessionManager, using a private builder that appends either a query or an add
' request. Existed and Insert are independent, and neither calls the other.
Imports Interop.QBFC8

Namespace QuickBooksAPI
    Public Class PaymentMethodList
        ''' <summary>
        ''' Only a status code of 0 on the first response counts as found; any nonzero status, or an
        ''' empty response list, returns False. Exceptions raised during the call are wrapped in
        ''' QuickBooksException.
        ''' </summary>
        Public Shared Function Existed(ByVal PaymentMethodName As String) As Boolean
            Dim found As Boolean = False
            Try
                Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
                requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue
                BuildPaymentMethodQueryRq(requestMsgSet, PaymentMethodName)
                Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)
                If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                    Dim response As IResponse = responseMsgSet.ResponseList.GetAt(0)
                    If response.StatusCode = 0 Then
                        found = True
                    End If
                End If
            Catch qbEx As Exception
                Throw New QuickBooksException("Error occurred during checking PaymentMethod. " + vbCrLf + qbEx.Message, qbEx)
            End Try
            Return found
        End Function

        ''' <summary>
        ''' Returns the raw add response on success. A nonzero status becomes a QuickBooksException
        ''' whose message carries "[code] message" from the response.
        ''' </summary>
        Public Shared Function Insert(ByVal PaymentMethodName As String) As IResponse
            Dim response As IResponse = Nothing
            Try
                Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
                requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue
                BuildPaymentMethodAddQueryRq(requestMsgSet, PaymentMethodName)

                Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)
                If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                    response = responseMsgSet.ResponseList.GetAt(0)
                End If
            Catch qbEx As Exception
                Throw New QuickBooksException("Error occurred during insert PaymentMethod. " + vbCrLf + qbEx.Message, qbEx)
            End Try
            ' This check sits outside the Try, so its exception is not wrapped again by the catch
            ' above.
            If response.StatusCode <> 0 Then
                Throw New QuickBooksException("Error occurred during insert PaymentMethod. " + vbCrLf + String.Format("[{0}] {1}", response.StatusCode, response.StatusMessage))
            End If
            Return response
        End Function

        Private Shared Sub BuildPaymentMethodQueryRq(ByVal requestMsgSet As IMsgSetRequest, ByVal PaymentMethodName As String)
            Dim PaymentMethodQuery As IPaymentMethodQuery = requestMsgSet.AppendPaymentMethodQueryRq()
            ' Set field value for FullName
            PaymentMethodQuery.ORPaymentMethodListQuery.FullNameList.Add(PaymentMethodName)
        End Sub
        Private Shared Sub BuildPaymentMethodAddQueryRq(ByVal requestMsgSet As IMsgSetRequest, ByVal PaymentMethodName As String)
            Dim PaymentMethodAdd As IPaymentMethodAdd = requestMsgSet.AppendPaymentMethodAddRq()
            ' Only the name is set, so every other payment-method field keeps its QuickBooks
            ' default.
            PaymentMethodAdd.Name.SetValue(PaymentMethodName)
        End Sub

    End Class
End Namespace
