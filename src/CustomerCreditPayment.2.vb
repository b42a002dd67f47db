''' <summary>
''' A DataTable with eleven untyped text columns, one row per credit payment. The constructor builds
''' the schema and AddNewRow fills a row by column name, so the names used in both places must match
''' or AddNewRow throws.
''' </summary>
Public Class CustomerCreditPayment
    Inherits DataTable

    Public Sub New()
        MyBase.Columns.Add(New DataColumn("Invoiceno"))
        MyBase.Columns.Add(New DataColumn("CustomerCode"))
        MyBase.Columns.Add(New DataColumn("CustomerName"))
        MyBase.Columns.Add(New DataColumn("Date"))
        MyBase.Columns.Add(New DataColumn("Subtotal"))
        MyBase.Columns.Add(New DataColumn("GST"))
        MyBase.Columns.Add(New DataColumn("Total"))
        MyBase.Columns.Add(New DataColumn("Type"))
        MyBase.Columns.Add(New DataColumn("Location"))
        MyBase.Columns.Add(New DataColumn("LocationCode"))
        MyBase.Columns.Add(New DataColumn("Reason"))
    End Sub

    ''' <summary>
    ''' Each value is stored as the text it is given. Reason defaults to an empty string, so a row
    ''' without one holds that string rather than DBNull. The row is appended to the end of the
    ''' table.
    ''' </summary>
    Public Sub AddNewRow(ByVal invoiceNo As String, ByVal customerCode As String, ByVal custName As String, ByVal dateAdd As String, ByVal subTotal As String, ByVal GST As String, ByVal total As String, ByVal type As String, ByVal location As String, ByVal locCode As String, Optional ByVal reason As String = "")
        Dim dr As DataRow = MyBase.NewRow()
        dr("Invoiceno") = invoiceNo
        dr("CustomerCode") = customerCode
        dr("CustomerName") = custName
        dr("Date") = dateAdd
        dr("Subtotal") = subTotal
        dr("GST") = GST
        dr("Total") = total
        dr("Type") = type
        dr("Location") = location
        dr("LocationCode") = locCode
        dr("Reason") = reason
        MyBase.Rows.Add(dr)
    End Sub

End Class
