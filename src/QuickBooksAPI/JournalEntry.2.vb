' Records a stock transfer between two locations as a two-line journal entry appended to a message
' set the caller supplies.
Imports WindowsApplication1.ValsaVex.Data
Imports Interop.QBFC8
Imports System.Configuration

Namespace QuickBooksAPI
    Public Class JournalEntry
        Public Shared Sub BuildJournalEntryAddRq(ByVal requestMsgSet As IMsgSetRequest, ByVal _transfer As ValsaVex.Data.Transfer)
            'Add JournalEntryAddRq aggregate and fill in field values for it
            Dim JournalEntryAddRq As IJournalEntryAdd = requestMsgSet.AppendJournalEntryAddRq()
            'Set field value for TxnDate
            JournalEntryAddRq.TxnDate.SetValue(_transfer.Date)
            'Set field value for RefNumber
            If _transfer.ConsNo.Length > JournalEntryAddRq.RefNumber.GetMaxLength() Then
                ' When ConsNo is longer than the field allows, its last characters are kept. With
                ' a maximum of 11 and a 14-character ConsNo, Substring(3, 11) drops the first
                ' three.
                JournalEntryAddRq.RefNumber.SetValue(_transfer.ConsNo.Substring(_transfer.ConsNo.Length - JournalEntryAddRq.RefNumber.GetMaxLength, CInt(JournalEntryAddRq.RefNumber.GetMaxLength())))
            Else
                JournalEntryAddRq.RefNumber.SetValue(_transfer.ConsNo)
            End If
            ' Debit and credit use the same AccountGL account and the same Cost. The entry
            ' therefore nets to zero on that account and only moves the amount from the
            ' FromLocation class to the ToLocation class.
            Dim JournalLine As IORJournalLine = JournalEntryAddRq.ORJournalLineList.Append()
            JournalLine.JournalDebitLine.AccountRef.FullName.SetValue(ConfigurationManager.AppSettings("AccountGL"))
            JournalLine.JournalDebitLine.Amount.SetValue(_transfer.Cost)
            JournalLine.JournalDebitLine.Memo.SetValue(String.Format("Transfer to '{0}'", _transfer.ToLocation))
            JournalLine.JournalDebitLine.ClassRef.FullName.SetValue(_transfer.ToLocation)
            JournalLine = JournalEntryAddRq.ORJournalLineList.Append()
            JournalLine.JournalCreditLine.AccountRef.FullName.SetValue(ConfigurationManager.AppSettings("AccountGL"))
            JournalLine.JournalCreditLine.Amount.SetValue(_transfer.Cost)
            JournalLine.JournalCreditLine.Memo.SetValue(String.Format("Transfer from '{0}'", _transfer.FromLocation))
            JournalLine.JournalCreditLine.ClassRef.FullName.SetValue(_transfer.FromLocation)
        End Sub
    End Class
End Namespace
