' Reads company preferences from QuickBooks, asking only for the accounting section, and exposes
' the closing date from it. GetAccountingPrefsClosingDate calls Load, which sends its own
' single-request set through the shared sessionManager.
Imports Interop.QBFC8

Namespace QuickBooksAPI
Public Class Preferences
     Public Shared Function GetAccountingPrefsClosingDate() As Date
        ' Starts as the default Date value. That value is returned when no preferences come back
        ' or no closing date is set, so callers see it whenever there is no closing date.
        Dim result As Date = Nothing
        Dim qbPref As IPreferencesRet = Load()
        If Not qbPref Is Nothing Then
            If Not qbPref.AccountingPreferences Is Nothing AndAlso _
               Not qbPref.AccountingPreferences.ClosingDate Is Nothing Then
                result = qbPref.AccountingPreferences.ClosingDate.GetValue()
            End If
        End If
        Return result
    End Function
    Public Shared Function Load() As IPreferencesRet
        Dim result As IPreferencesRet = Nothing

        Try
            Dim requestMsgSet As IMsgSetRequest = sessionManager.CreateMsgSetRequest("AU", 6, 1)
            requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue

            BuildPreferencesQueryRq(requestMsgSet)

            Dim responseMsgSet As IMsgSetResponse = sessionManager.DoRequests(requestMsgSet)

            If Not responseMsgSet Is Nothing AndAlso responseMsgSet.ResponseList.Count > 0 AndAlso _
               Not responseMsgSet.ResponseList.GetAt(0).Detail Is Nothing Then
                ' The preferences query returns a single record rather than a list, so Detail is
                ' cast directly to IPreferencesRet.
                result = CType(responseMsgSet.ResponseList.GetAt(0).Detail, IPreferencesRet)

            End If
        Catch e As Exception
            ' Any failure is rethrown as QuickBooksException with the original as the inner
            ' exception.
            Throw New QuickBooksException("Error occurred during checking item number. " + vbCrLf + e.Message, e)
        End Try

        Return result
    End Function

    Private Shared Sub BuildPreferencesQueryRq(ByVal requestMsgSet As IMsgSetRequest)
        Dim preferencesQuery As IPreferencesQuery = requestMsgSet.AppendPreferencesQueryRq()
        ' Limits the reply to accounting preferences, the only section read here.
        preferencesQuery.IncludeRetElementList.Add("AccountingPreferences")
    End Sub
End Class
End Namespace
