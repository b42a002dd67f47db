''' <summary>
''' Holds credit payment rows in a DataTable with eleven columns, all created untyped and therefore
''' String. AddNewRow fills every column and appends the row, so amounts and dates are kept as text.
''' </summary>
Public Class CustomerCreditPayment
    Inherits DataTable

    Public Sub New()
        Columns.Add(New DataColumn("Invoiceno"))
        Columns.Add(New DataColumn("CustomerCode"))
        Columns.Add(New DataColumn("CustomerName"))
        Columns.Add(New DataColumn("Date"))
        Columns.Add(New DataColumn("Subtotal"))
        Columns.Add(New DataColumn("GST"))
        Columns.Add(New DataColumn("Total"))
        Columns.Add(New DataColumn("Type"))
        Columns.Add(New DataColumn("Location"))
        Columns.Add(New DataColumn("LocationCode"))
        Columns.Add(New DataColumn("Reason"))
    End Sub

    ''' <summary>
    ''' Reason defaults to an empty string. Values are stored as given without parsing, so a
    ''' non-numeric total is accepted.
    ''' </summary>
    Public Sub AddNewRow(ByVal invoiceNo As String, ByVal customerCode As String, ByVal custName As String, ByVal dateAdd As String, ByVal subTotal As String, ByVal GST As String, ByVal total As String, ByVal type As String, ByVal location As String, ByVal locCode As String, Optional ByVal reason As String = "")
        Dim appRow As DataRow = NewRow()
        appRow("Invoiceno") = invoiceNo
        appRow("CustomerCode") = customerCode
        appRow("CustomerName") = custName
        appRow("Date") = dateAdd
        appRow("Subtotal") = subTotal
        appRow("GST") = GST
        appRow("Total") = total
        appRow("Type") = type
        appRow("Location") = location
        appRow("LocationCode") = locCode
        appRow("Reason") = reason
        ' NewRow only builds a detached row with this schema, and the row becomes part of the
        ' table only when Rows.Add attaches it.
        Rows.Add(appRow)
    End Sub

End Class
