' Builds a two-line journal entry that moves a transfer's cost between classes within the single
' account named by the AccountGL setting. Debit and credit use that account and the same amount,
' so the entry balances and only the class totals change. The caller owns the request set and
' sends it.
Imports System.Configuration
Imports Interop.QBFC8

Namespace QuickBooksAPI
Public Class JournalEntry
    Public Shared Sub BuildJournalEntryAddRq(ByVal requestMsgSet As IMsgSetRequest, ByVal _transfer As ValsaVex.Data.Transfer)
        Dim journalEntryAdd As IJournalEntryAdd = requestMsgSet.AppendJournalEntryAddRq()

        journalEntryAdd.TxnDate.SetValue(_transfer.Date)
        ' A consignment number longer than RefNumber allows is cut down to its last characters.
        ' Example: with a limit of 11, a 14-character number keeps characters 4 to 14.
        If _transfer.ConsNo.Length > journalEntryAdd.RefNumber.GetMaxLength() Then
            journalEntryAdd.RefNumber.SetValue(_transfer.ConsNo.Substring((_transfer.ConsNo.Length - journalEntryAdd.RefNumber.GetMaxLength()), journalEntryAdd.RefNumber.GetMaxLength()))
        Else
            journalEntryAdd.RefNumber.SetValue(_transfer.ConsNo)
        End If


        Dim journalDebitLine As IORJournalLine = journalEntryAdd.ORJournalLineList.Append()

        journalDebitLine.JournalDebitLine.AccountRef.FullName.SetValue(ConfigurationManager.AppSettings("AccountGL"))
        journalDebitLine.JournalDebitLine.Amount.SetValue(_transfer.Cost)
        journalDebitLine.JournalDebitLine.Memo.SetValue(String.Format("Transfer to '{0}'", _transfer.ToLocation))
        journalDebitLine.JournalDebitLine.ClassRef.FullName.SetValue(_transfer.ToLocation)

        Dim journalCreditLine As IORJournalLine = journalEntryAdd.ORJournalLineList.Append()
        journalCreditLine.JournalCreditLine.AccountRef.FullName.SetValue(ConfigurationManager.AppSettings("AccountGL"))
        journalCreditLine.JournalCreditLine.Amount.SetValue(_transfer.Cost)
        journalCreditLine.JournalCreditLine.Memo.SetValue(String.Format("Transfer from '{0}'", _transfer.FromLocation))
        journalCreditLine.JournalCreditLine.ClassRef.FullName.SetValue(_transfer.FromLocation)
    End Sub
End Class
End Namespace
