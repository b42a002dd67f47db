' Deletes one QuickBooks transaction of a given type by its TxnID, through a single TxnDel request
' sent on the shared Utility.sessionManager, which Utility.OpenConnection must have created.
Imports WindowsApplication1.ValsaVex
Imports Interop.QBFC8

Namespace QuickBooksAPI
    ''' <summary>
    ''' Deletes a transaction by its TxnID
    ''' </summary>
    ''' <remarks></remarks>
    Public Class TxnDel
        ''' <summary>
        ''' Returns the first response, or Nothing when none comes back; a nonzero status is not
        ''' raised here, so the caller must check StatusCode to know whether the delete took place.
        ''' </summary>
        Public Shared Function Deleted(ByVal TxnID As String, ByVal TxnDelType As ENTxnDelType) As IResponse
            Dim res As IResponse = Nothing
            Try
                Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
                requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue
                BuildTxnDelRq(requestMsgSet, TxnID, TxnDelType)
                Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)
                If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                    res = responseMsgSet.ResponseList.GetAt(0)
                End If
            Catch ex As Exception
                Throw New QuickBooksException("Error occurred during create a bill. " & Environment.NewLine & ex.Message, ex)
            End Try
            Return res
        End Function

        Private Shared Sub BuildTxnDelRq(ByVal requestMsgSet As IMsgSetRequest, ByVal TxnID As String, ByVal TxnDelType As ENTxnDelType)
            Dim txnDelRq As ITxnDel = requestMsgSet.AppendTxnDelRq()
            txnDelRq.TxnDelType.SetValue(TxnDelType)
            txnDelRq.TxnID.SetValue(TxnID)
        End Sub
    End Class
End Namespace
