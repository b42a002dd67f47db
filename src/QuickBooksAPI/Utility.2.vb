Imports System.Configuration
Imports Interop.QBFC8

Namespace QuickBooksAPI
    ''' <summary>
    ''' Holds the single shared session manager that every QuickBooksAPI class uses. OpenConnection
    ''' must run before any request. CloseConnection ends the session and releases the manager.
    ''' </summary>
    Public Class Utility
        ''' <summary>
        ''' Lock object to insure only one thread accesses the session manager at a time
        ''' </summary>
        ''' <remarks></remarks>
        Private Shared objLock As New Object

        Private Shared _connectionOpen As Boolean = False
        Private Shared _sessionBegun As Boolean = False

        Public Shared sessionManager As QBSessionManager = Nothing

        Public Const CONST_CUSTOMERNAME_LENGTH As Integer = 33

        ''' <summary>
        ''' Returns true if the BeginSession() has been called and has not yet been
        ''' matched with EndSession.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property SessionBegun() As Boolean
            Get
                Return _sessionBegun
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the OpenConnection() has been called and has not yet been
        ''' matched with CloseConnection.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property ConnectionOpen() As Boolean
            Get
                Return _connectionOpen
            End Get
        End Property

        ''' <summary>
        ''' (Thread safe)
        ''' Opens the connection to QuickBooks and begins a session with the
        ''' company file from the configuration.
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Sub OpenConnection()
            SyncLock objLock
                Try
                    sessionManager = New QBSessionManager
                    ' ctLocalQBD connects to QuickBooks Desktop on this machine. The second
                    ' argument is the application name QuickBooks shows for the connection.
                    sessionManager.OpenConnection2("", "ValsaVex Financial Integration", ENConnectionType.ctLocalQBD)
                    _connectionOpen = True
                    ' The company file comes from the strDatabase app setting. omDontCare accepts
                    ' the file in whichever open mode it is already in.
                    Dim company As String = ConfigurationManager.AppSettings("strDatabase")
                    sessionManager.BeginSession(company, ENOpenMode.omDontCare)
                    _sessionBegun = True

                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Error")

                    ' Rolls back only the steps that succeeded, as tracked by the flags. The
                    ' session is ended before the connection is closed.
                    If _sessionBegun AndAlso sessionManager IsNot Nothing Then
                        sessionManager.EndSession()
                        _sessionBegun = False
                    End If
                    If _connectionOpen AndAlso sessionManager IsNot Nothing Then
                        sessionManager.CloseConnection()
                        _connectionOpen = False
                    End If
                    Throw New QuickBooksException("Error occurred during opening connection. " & Environment.NewLine & ex.Message, ex)
                End Try
            End SyncLock
        End Sub

        ''' <summary>
        ''' (Thread safe)
        ''' Closes the connection. If a session has been established with BeginSession(),
        ''' that session is ended.
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Sub CloseConnection()
            SyncLock objLock
                ' The session must end before the connection closes. Repeated calls are harmless
                ' because the flags skip steps already undone.
                If _sessionBegun AndAlso sessionManager IsNot Nothing Then
                    sessionManager.EndSession()
                    _sessionBegun = False
                End If
                If _connectionOpen AndAlso sessionManager IsNot Nothing Then
                    sessionManager.CloseConnection()
                    _connectionOpen = False
                End If
                ' Cleared so any request made before the next OpenConnection fails rather than
                ' reusing a closed manager.
                sessionManager = Nothing
            End SyncLock
        End Sub

        ''' <summary>
        ''' (Thread safe)
        ''' Sends a synchronous request to QuickBooks by wrapping the DoRequests() QBFC call.
        ''' </summary>
        ''' <param name="requestMsgSet"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function DoRequests(ByVal requestMsgSet As IMsgSetRequest) As IResponseList
            ' Returns Nothing when no responses come back, so callers must test for Nothing before
            ' reading the list.
            Dim responseList As IResponseList = Nothing
            SyncLock objLock
                Try
                    Dim responseMsgSet As IMsgSetResponse = sessionManager.DoRequests(requestMsgSet)
                    If responseMsgSet IsNot Nothing AndAlso responseMsgSet.ResponseList IsNot Nothing AndAlso responseMsgSet.ResponseList.Count > 0 Then
                        responseList = responseMsgSet.ResponseList
                    End If
                Catch ex As Exception
                    Throw New QuickBooksException("Error occurred during DoRequests. " & Environment.NewLine & ex.Message, ex)
                End Try
            End SyncLock
            Return responseList
        End Function

        ''' <summary>
        ''' Creates an empty message set
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function CreateEmptyMsgSet() As IMsgSetRequest
            SyncLock objLock
                ' "AU" with spec version 6.1, the same settings every class in this namespace uses
                ' when it builds its own request set.
                Dim requestMsgSet As IMsgSetRequest = sessionManager.CreateMsgSetRequest("AU", 6, 1)
                requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue
                Return requestMsgSet
            End SyncLock
        End Function
    End Class

    ''' <summary>
    ''' Exception raised when a QuickBooks request fails.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class QuickBooksException
        Inherits ApplicationException
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
    End Class

End Namespace
