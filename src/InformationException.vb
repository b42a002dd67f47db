''' <summary>
''' ApplicationException subtype whose only state is the message.
''' </summary>
Public Class InformationException
    Inherits ApplicationException
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(ByVal message As String, ByVal helpsite As String)
        MyBase.New(message)
    End Sub
End Class
