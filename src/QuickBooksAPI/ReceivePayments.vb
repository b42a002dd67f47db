' Appends a receive-payment request for one payment to a set that the caller sends. The customer
' and payment method are matched by full name. The receivable and deposit accounts come from
' optional settings and are left out when those settings are missing or empty.
Imports System.Configuration
Imports Interop.QBFC8

Namespace QuickBooksAPI
Public Class ReceivePayments
    Public Shared Sub BuildReceivePaymentAddRq(ByVal requestMsgSet As IMsgSetRequest, ByVal _Payment As ValsaVex.Data.Payment)
        Dim receivePaymentAdd As IReceivePaymentAdd = requestMsgSet.AppendReceivePaymentAddRq()

        receivePaymentAdd.CustomerRef.FullName.SetValue(_Payment.CustomerName)
        If ConfigurationManager.AppSettings("AccountsReceivable") IsNot Nothing AndAlso ConfigurationManager.AppSettings("AccountsReceivable") <> String.Empty Then
            receivePaymentAdd.ARAccountRef.FullName.SetValue(ConfigurationManager.AppSettings("AccountsReceivable"))
        End If
        receivePaymentAdd.TxnDate.SetValue(_Payment.Date)
        ' The invoice number serves as both the payment's reference number and its memo.
        receivePaymentAdd.RefNumber.SetValue(_Payment.Invoiceno)
        receivePaymentAdd.TotalAmount.SetValue(_Payment.Total)
        receivePaymentAdd.PaymentMethodRef.FullName.SetValue(_Payment.Type)
        If ConfigurationManager.AppSettings("DepositAccount") IsNot Nothing AndAlso ConfigurationManager.AppSettings("DepositAccount") <> String.Empty Then
            receivePaymentAdd.DepositToAccountRef.FullName.SetValue(ConfigurationManager.AppSettings("DepositAccount"))
        End If
        receivePaymentAdd.Memo.SetValue(_Payment.Invoiceno)
        ' ORApplyPayment takes one of two forms. When IsAutoApply is True, the payment is applied
        ' to the single transaction AppliedToTxnTxnID for AppliedToTxnPaymentAmount. Otherwise the
        ' IsAutoApply element is written with the flag's value, which is False in this branch.
        If _Payment.IsAutoApply Then
            Dim appliedToTxnAdd As IAppliedToTxnAdd = receivePaymentAdd.ORApplyPayment.AppliedToTxnAddList.Append()
            appliedToTxnAdd.TxnID.SetValue(_Payment.AppliedToTxnTxnID)
            appliedToTxnAdd.PaymentAmount.SetValue(_Payment.AppliedToTxnPaymentAmount)
        Else
            receivePaymentAdd.ORApplyPayment.IsAutoApply.SetValue(_Payment.IsAutoApply)
        End If
    End Sub
End Class
End Namespace
