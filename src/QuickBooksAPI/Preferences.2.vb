' Reads the company's accounting preferences from QuickBooks, chiefly to get the books' closing
' date.
Imports Interop.QBFC8

Namespace QuickBooksAPI
    Public Class Preferences

        ''' <summary>
        ''' Returns Date.MinValue when the preferences, the accounting section or the closing date
        ''' is absent. Callers must compare against MinValue rather than test for Nothing.
        ''' </summary>
        Public Shared Function GetAccountingPrefsClosingDate() As Date
            Dim preferenceResponse As IPreferencesRet = Load()
            Dim ClosingDate As Date = Date.MinValue
            If preferenceResponse IsNot Nothing AndAlso preferenceResponse.AccountingPreferences IsNot Nothing AndAlso preferenceResponse.AccountingPreferences.ClosingDate IsNot Nothing Then
                ClosingDate = preferenceResponse.AccountingPreferences.ClosingDate.GetValue()
            End If

            Return ClosingDate
        End Function
        Public Shared Function Load() As IPreferencesRet
            Dim preferenceResponse As IPreferencesRet = Nothing
            Try
                Dim requestMsgSet As IMsgSetRequest = Utility.sessionManager.CreateMsgSetRequest("AU", 6, 1)
                requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue
                BuildPreferencesQueryRq(requestMsgSet)
                Dim responseMsgSet As IMsgSetResponse = Utility.sessionManager.DoRequests(requestMsgSet)
                If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 AndAlso responseMsgSet.ResponseList.GetAt(0).Detail IsNot Nothing Then
                    ' A preferences query returns a single IPreferencesRet as its detail rather
                    ' than a list, hence the direct cast.
                    preferenceResponse = DirectCast(responseMsgSet.ResponseList.GetAt(0).Detail, IPreferencesRet)
                End If
            Catch qbEx As Exception
                Throw New QuickBooksException("Error occurred during checking item number. " + vbCrLf + qbEx.Message, qbEx)
            End Try
            Return preferenceResponse
        End Function
        Private Shared Sub BuildPreferencesQueryRq(ByVal requestMsgSet As IMsgSetRequest)
            Dim preferencesQueryRq As IPreferencesQuery = requestMsgSet.AppendPreferencesQueryRq() ' Set field value for IncludeRetElement ' May create more than 1 of these
            ' Limiting the returned elements to AccountingPreferences leaves every other
            ' preference section out of the response, so those sections are Nothing on the result.
            preferencesQueryRq.IncludeRetElementList.Add("AccountingPreferences")
        End Sub
    End Class
End Namespace
