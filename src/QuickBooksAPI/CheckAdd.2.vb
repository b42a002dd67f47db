' Appends a QBFC check-add request that records a payment as a check drawn on the BankAccount
' setting and payable to the payment's customer. The check has a single expense line for the
' payment's absolute total. The method only builds the request; the caller sends the set and reads
' the response.
Imports System.Configuration

Namespace QuickBooksAPI
Public Class CheckAdd
    Public Shared Sub BuildCheckAddRq(requestMsgSet As Interop.QBFC8.IMsgSetRequest, _Payment As ValsaVex.Data.Payment)
        Dim checkAdd As Interop.QBFC8.ICheckAdd = requestMsgSet.AppendCheckAddRq()
        ' Unlike the other settings, BankAccount is used whenever it is present, even if it is
        ' empty.
        If ConfigurationManager.AppSettings("BankAccount") IsNot Nothing Then checkAdd.AccountRef.FullName.SetValue(ConfigurationManager.AppSettings("BankAccount"))
        checkAdd.PayeeEntityRef.FullName.SetValue(_Payment.CustomerName)
        checkAdd.RefNumber.SetValue(_Payment.Invoiceno)
        checkAdd.TxnDate.SetValue(_Payment.Date)
        ' The memo is capped at the field's maximum length: with a limit of 10, a 14-character
        ' Type keeps only its first 10 characters.
        If _Payment.Type.Length < checkAdd.Memo.GetMaxLength Then
            checkAdd.Memo.SetValue(_Payment.Type)
        Else
            checkAdd.Memo.SetValue(_Payment.Type.Substring(0, checkAdd.Memo.GetMaxLength))
        End If

        Dim expenseLineAdd As Interop.QBFC8.IExpenseLineAdd = checkAdd.ExpenseLineAddList.Append()
        If ConfigurationManager.AppSettings("AccountsReceivable") IsNot Nothing AndAlso ConfigurationManager.AppSettings("AccountsReceivable") <> String.Empty Then
            expenseLineAdd.AccountRef.FullName.SetValue(ConfigurationManager.AppSettings("AccountsReceivable"))
        End If
        ' Total is rounded to two decimals through Format and its sign is dropped, so -12.346
        ' becomes "-12.35" and then 12.35.
        If _Payment.Total < 0 Then
            expenseLineAdd.Amount.SetValue(CDbl(Format(_Payment.Total, "###0.00")) * -1)
        Else
            expenseLineAdd.Amount.SetValue(CDbl(Format(_Payment.Total, "###0.00")))
        End If
        expenseLineAdd.Memo.SetValue(_Payment.Invoiceno)
        expenseLineAdd.CustomerRef.FullName.SetValue(_Payment.CustomerName)
        expenseLineAdd.ClassRef.FullName.SetValue(_Payment.Location)

    End Sub
End Class
End Namespace
