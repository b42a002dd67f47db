''' <summary>
''' Application exception built from a message text, which each constructor passes to
''' ApplicationException.
''' </summary>
Public Class InformationException
    Inherits System.ApplicationException

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal helpsite As String)
        MyBase.New(message)
    End Sub
End Class
