' Fills a QuickBooks check request from a payment. The check is drawn on the BankAccount setting,
' payable to the payment's customer, with a single expense line posted to the AccountsReceivable
' setting. It only appends to a request set the caller supplies; creating and sending that set is
' left to the caller.
Imports Interop.QBFC8
Imports WindowsApplication1.ValsaVex.Data
Imports System.Data.SqlClient
Imports System.Configuration
Namespace QuickBooksAPI
    Public Class CheckAdd
        Public Shared Sub BuildCheckAddRq(ByVal requestMsgSet As IMsgSetRequest, ByVal _Payment As Payment)
            Dim CheckAddRq As ICheckAdd = requestMsgSet.AppendCheckAddRq

            ' Only the presence of this setting is tested, so an empty value is still written.
            If Not ConfigurationManager.AppSettings("BankAccount") Is Nothing Then
                CheckAddRq.AccountRef.FullName.SetValue(ConfigurationManager.AppSettings("BankAccount"))
            End If
            CheckAddRq.PayeeEntityRef.FullName.SetValue(_Payment.CustomerName)
            CheckAddRq.RefNumber.SetValue(_Payment.Invoiceno)
            CheckAddRq.TxnDate.SetValue(_Payment.Date)
            ' The memo is cut to the field's maximum length. A Type exactly at the limit takes the
            ' Substring branch and stays whole.
            If _Payment.Type.Length < CheckAddRq.Memo.GetMaxLength Then
                CheckAddRq.Memo.SetValue(_Payment.Type)
            Else
                CheckAddRq.Memo.SetValue(_Payment.Type.Substring(0, CheckAddRq.Memo.GetMaxLength))
            End If


            Dim OrderDetailLine As IExpenseLineAdd = CheckAddRq.ExpenseLineAddList.Append
            'check use accountref
            If Not ConfigurationManager.AppSettings("AccountsReceivable") Is Nothing AndAlso Not ConfigurationManager.AppSettings("AccountsReceivable") = String.Empty Then
                OrderDetailLine.AccountRef.FullName.SetValue(ConfigurationManager.AppSettings("AccountsReceivable"))
            End If
            ' The amount is rounded to two decimals through text formatting and then made
            ' positive. For example, -123.456 formats as "-123.46" and is written as 123.46.
            If _Payment.Total < 0 Then
                OrderDetailLine.Amount.SetValue(CDbl(Format(_Payment.Total, "###0.00")) * -1)
            Else
                OrderDetailLine.Amount.SetValue(CDbl(Format(_Payment.Total, "###0.00")))
            End If

            OrderDetailLine.Memo.SetValue(_Payment.Invoiceno)
            OrderDetailLine.CustomerRef.FullName.SetValue(_Payment.CustomerName)
            OrderDetailLine.ClassRef.FullName.SetValue(_Payment.Location)
        End Sub
    End Class
End Namespace
