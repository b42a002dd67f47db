' Holds the one QuickBooks session that the API classes share and manages its lifetime.
' OpenConnection must run before any request is built, because the other classes read
' sessionManager directly; CloseConnection ends the session, closes the connection and clears the
' field. The two flags record which setup steps succeeded so cleanup undoes only those, and
' objLock serializes opening, closing and the request helpers in this class.
Imports System.Configuration
Imports Interop.QBFC8

Namespace QuickBooksAPI
    Public Class Utility
        Public Const CONST_CUSTOMERNAME_LENGTH As Integer = 33

        ''' <summary>
        ''' Nothing until OpenConnection runs and again after CloseConnection, so calls made on it
        ''' outside that window throw.
        ''' </summary>
        Public Shared sessionManager As QBSessionManager = Nothing

        Private Shared objLock As New Object()
        Private Shared _connectionOpen As Boolean = False
        Private Shared _sessionBegun As Boolean = False

        Public Shared ReadOnly Property SessionBegun() As Boolean
            Get
                Return _sessionBegun
            End Get
        End Property

        Public Shared ReadOnly Property ConnectionOpen() As Boolean
            Get
                Return _connectionOpen
            End Get
        End Property

        Public Shared Sub OpenConnection()
            SyncLock objLock
                Try
                    sessionManager = New QBSessionManagerClass()

                    ' Opens a connection to the QuickBooks desktop running on the local machine.
                    sessionManager.OpenConnection2("", "ValsaVex Financial Integration", ENConnectionType.ctLocalQBD)
                    _connectionOpen = True

                    ' Begins a session on the company file named by the strDatabase app setting;
                    ' omDontCare accepts whatever open mode QuickBooks is already in.
                    sessionManager.BeginSession(ConfigurationManager.AppSettings("strDatabase"), ENOpenMode.omDontCare)
                    _sessionBegun = True
                Catch exc As Exception
                    ' Cleanup
                    MessageBox.Show(exc.Message, "Error")

                    ' The error is shown to the user first, then setup is undone in reverse order,
                    ' with the session ended before the connection is closed; sessionManager
                    ' itself stays set.
                    If _sessionBegun AndAlso sessionManager IsNot Nothing Then
                        sessionManager.EndSession()
                        _sessionBegun = False
                    End If

                    If _connectionOpen AndAlso sessionManager IsNot Nothing Then
                        sessionManager.CloseConnection()
                        _connectionOpen = False
                    End If

                    Throw New QuickBooksException("Error occurred during opening connection. " & vbCrLf & exc.Message, exc)
                End Try
            End SyncLock
        End Sub

        ''' <summary>
        ''' Mirrors the cleanup in OpenConnection; after it runs both flags are False, so a second
        ''' call only resets sessionManager to Nothing.
        ''' </summary>
        Public Shared Sub CloseConnection()
            SyncLock objLock
                If _sessionBegun AndAlso sessionManager IsNot Nothing Then
                    sessionManager.EndSession()
                    _sessionBegun = False
                End If
                If _connectionOpen AndAlso sessionManager IsNot Nothing Then
                    sessionManager.CloseConnection()
                    _connectionOpen = False
                End If

                sessionManager = Nothing
            End SyncLock
        End Sub

        ''' <summary>
        ''' Returns the response list, or Nothing when no response, no list or an empty list comes
        ''' back; the Return inside SyncLock still releases the lock.
        ''' </summary>
        Public Shared Function DoRequests(ByVal requestMsgSet As IMsgSetRequest) As IResponseList
            Dim rspList As IResponseList = Nothing

            SyncLock objLock
                Try
                    ' Process the requests
                    Dim responseMsgSet As IMsgSetResponse = sessionManager.DoRequests(requestMsgSet)

                    If responseMsgSet Is Nothing OrElse responseMsgSet.ResponseList Is Nothing OrElse responseMsgSet.ResponseList.Count <= 0 Then
                        Return Nothing
                    End If

                    rspList = responseMsgSet.ResponseList
                Catch exc As Exception
                    Throw New QuickBooksException("Error occurred during DoRequests. " & vbCrLf & exc.Message, exc)
                End Try
            End SyncLock

            Return rspList
        End Function

        ''' <summary>
        ''' Creates the request set under the lock with the same header and stop-on-error setting
        ''' used across these classes.
        ''' </summary>
        Public Shared Function CreateEmptyMsgSet() As IMsgSetRequest
            Dim req As IMsgSetRequest
            SyncLock objLock
                req = sessionManager.CreateMsgSetRequest("AU", 6, 1)
                req.Attributes.OnError = ENRqOnError.roeStop
                Return req
            End SyncLock
        End Function

    End Class
End Namespace
