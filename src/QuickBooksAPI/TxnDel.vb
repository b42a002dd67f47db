' Deletes a QuickBooks transaction of a given type by its TxnID through the shared session opened
' in Utility. Deleted returns the first raw response without checking its status, so callers must
' read StatusCode themselves, and Nothing comes back when no response arrives.
Imports System
Imports Interop.QBFC8

Namespace QuickBooksAPI
    Public Class TxnDel
        Public Shared Function Deleted(ByVal TxnID As String, ByVal TxnDelType As ENTxnDelType) As IResponse
            Dim Result As IResponse = Nothing
            Try
                Dim RequestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
                RequestMsgSet.Attributes.OnError = ENRqOnError.roeStop

                BuildTxnDelRq(RequestMsgSet, TxnID, TxnDelType)

                Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(RequestMsgSet)

                If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                    Result = responseMsgSet.ResponseList.GetAt(0)
                End If
            Catch exc As Exception
                ' Only exceptions thrown while building or sending the request are wrapped here;
                ' an error status is returned unchanged.
                Throw New QuickBooksException("Error occurred during create a bill. " & vbCrLf & exc.Message, exc)
            End Try

            Return Result
        End Function

        Private Shared Sub BuildTxnDelRq(ByVal requestMsgSet As IMsgSetRequest, ByVal TxnID As String, ByVal TxnDelType As ENTxnDelType)
            Dim TxnDelRq As ITxnDel = requestMsgSet.AppendTxnDelRq()
            ' The delete type and the TxnID are both set on the single delete request in the set.
            TxnDelRq.TxnDelType.SetValue(TxnDelType)
            TxnDelRq.TxnID.SetValue(TxnID)
        End Sub
    End Class
End Namespace
