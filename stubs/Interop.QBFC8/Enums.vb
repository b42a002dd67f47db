' Stand-in for the QuickBooks SDK (Interop.QBFC8), which cannot be had here: the enums the program uses.
' The root namespace Interop.QBFC8 comes from the project file.
' Only the names matter to the program; the numeric values are this stand-in's own.
Public Enum ENRqOnError
    roeStop = 0
    roeContinue = 1
End Enum

Public Enum ENConnectionType
    ctLocalQBD = 1
End Enum

Public Enum ENOpenMode
    omDontCare = 2
End Enum

Public Enum ENTxnDelType
    tdtBill = 1
    tdtCheck = 3
    tdtCreditMemo = 4
    tdtInvoice = 7
    tdtJournalEntry = 10
    tdtReceivePayment = 12
    tdtVendorCredit = 17
End Enum

Public Enum ENORItemRet
    orirItemInventoryRet = 4
    orirItemNonInventoryRet = 6
    orirItemOtherChargeRet = 7
    orirItemSalesTaxRet = 10
    orirItemServiceRet = 12
End Enum

Public Enum ENMatchCriterion
    mcStartsWith = 0
End Enum
