' Appends a receive-payment request for a customer to a message set the caller supplies. Account
' names come from application settings and all other values come from the payment object.
Imports WindowsApplication1.ValsaVex.Data
Imports Interop.QBFC8
Imports System.Configuration

Namespace QuickBooksAPI
    Public Class ReceivePayments
        Public Shared Sub BuildReceivePaymentAddRq(ByVal requestMsgSet As IMsgSetRequest, ByVal _Payment As ValsaVex.Data.Payment)
            Dim ReceivePaymentAdd As IReceivePaymentAdd = requestMsgSet.AppendReceivePaymentAddRq()
            ReceivePaymentAdd.CustomerRef.FullName.SetValue(_Payment.CustomerName)
            ' The AccountsReceivable and DepositAccount settings are each applied only when
            ' present and non-empty.
            If ConfigurationManager.AppSettings("AccountsReceivable") IsNot Nothing _
                AndAlso ConfigurationManager.AppSettings("AccountsReceivable") <> String.Empty Then
                ReceivePaymentAdd.ARAccountRef.FullName.SetValue(ConfigurationManager.AppSettings("AccountsReceivable"))
            End If
            ReceivePaymentAdd.TxnDate.SetValue(_Payment.Date)
            ReceivePaymentAdd.RefNumber.SetValue(_Payment.Invoiceno)
            ReceivePaymentAdd.TotalAmount.SetValue(_Payment.Total)
            ReceivePaymentAdd.PaymentMethodRef.FullName.SetValue(_Payment.Type)
            If ConfigurationManager.AppSettings("DepositAccount") IsNot Nothing _
                AndAlso ConfigurationManager.AppSettings("DepositAccount") <> String.Empty Then
                ReceivePaymentAdd.DepositToAccountRef.FullName.SetValue(ConfigurationManager.AppSettings("DepositAccount"))
            End If
            ' The invoice number serves as both the reference number and the memo.
            ReceivePaymentAdd.Memo.SetValue(_Payment.Invoiceno)
            ' ORApplyPayment takes one of two choices. When IsAutoApply is True, the payment is
            ' applied explicitly to the single transaction AppliedToTxnTxnID for
            ' AppliedToTxnPaymentAmount. Otherwise the IsAutoApply flag itself is sent, and in
            ' this branch it is always False.
            If _Payment.IsAutoApply = True Then
                Dim AppliedToTxnAddRq As IAppliedToTxnAdd = ReceivePaymentAdd.ORApplyPayment.AppliedToTxnAddList.Append()
                AppliedToTxnAddRq.TxnID.SetValue(_Payment.AppliedToTxnTxnID)
                AppliedToTxnAddRq.PaymentAmount.SetValue(_Payment.AppliedToTxnPaymentAmount)
            Else
                ReceivePaymentAdd.ORApplyPayment.IsAutoApply.SetValue(_Payment.IsAutoApply)
            End If
        End Sub
    End Class
End Namespace
