' Exception type that the QuickBooks helper classes throw, wrapping the original error as
' InnerException when one is passed.
Namespace QuickBooksAPI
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
