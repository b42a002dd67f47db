' Stand-in for the report viewer library (Microsoft.ReportViewer.WinForms), which cannot be had here:
' a named data source handed to a local report.
Namespace Microsoft.Reporting.WinForms

    ''' <summary>One data source: Name must match a DataSet name of the report definition.</summary>
    Public Class ReportDataSource
        Public Property Name As String
        Public Property Value As Object

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        Public Sub New(ByVal name As String, ByVal dataSourceValue As Object)
            Me.Name = name
            Me.Value = dataSourceValue
        End Sub
    End Class

    ''' <summary>The report's data sources (Clear, Add, Count, indexer by position or name).</summary>
    Public Class ReportDataSourceCollection
        Inherits System.Collections.ObjectModel.Collection(Of ReportDataSource)

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As ReportDataSource
            Get
                For Each ds In Me
                    If String.Equals(ds.Name, name, StringComparison.OrdinalIgnoreCase) Then Return ds
                Next
                Return Nothing
            End Get
        End Property
    End Class

    ''' <summary>A problem found while rendering that did not stop it.</summary>
    Public Class Warning
        Public Property Code As String
        Public Property Message As String
        Public Property ObjectName As String
        Public Property ObjectType As String
        Public Property Severity As Severity

        Public Sub New(ByVal code As String, ByVal message As String, ByVal objectName As String, ByVal objectType As String, ByVal severity As Severity)
            Me.Code = code
            Me.Message = message
            Me.ObjectName = objectName
            Me.ObjectType = objectType
            Me.Severity = severity
        End Sub
    End Class

    Public Enum Severity
        Warning
        [Error]
    End Enum

    ''' <summary>Thrown when local processing of a report fails (no definition, missing data source).</summary>
    Public Class LocalProcessingException
        Inherits Exception

        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

End Namespace
