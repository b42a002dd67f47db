' Downloads four sets of exported files, then imports them into MYOB or QuickBooks depending on
' FinancialType, reporting status and progress on the form throughout. DownloadFiles drives the
' run: it pulls each file set through GetFiles, dispatches to one integration process, and in its
' Finally closes that process's connection and re-enables the integrate button. Each integration
' process scans local folders named by appSettings keys in a fixed order and passes every matching
' file to a per-type import step. The QuickBooks purchase step checks dates, creates missing
' vendors and classes, checks items and assigns tax codes. It then sends all bills and vendor
' credits as one batch and deletes the successful ones when any fail. Errors rise to
' DownloadFiles, which shows InformationException text as a warning and sends anything else to
' ShowErrorOptions.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Configuration
Imports System.Data.SqlClient

Imports Objects

Partial Public Class Download
    Inherits System.Windows.Forms.Form

#Region "Common Variables"

#End Region

#Region "DOWNLOAD"
    ''' <summary>
    ''' Calls fileUtility.Download with the same pair of names until it returns something other than
    ''' "200"; the loop has no other exit and no retry limit.
    ''' </summary>
    Sub GetFiles(ByVal paramServLocation As String, ByVal paramLocalFileLocation As String)

        ' Seeding the response with "200" makes the loop body run at least once, so a first
        ' non-"200" result ends it after a single call.
        Dim response As String = "200"

        While response = "200"
            response = fileUtility.Download(paramServLocation, paramLocalFileLocation)
        End While

    End Sub

    ''' <summary>
    ''' Download order is payments, purchases, sales, customers, with progress at 10 before and 20,
    ''' 30, 40, 50 after each set; the chosen integration process then drives the bar on to 100.
    ''' </summary>
    Protected Sub DownloadFiles()
        UpdateStatusMessage("Getting Files...")

        ' With a maximum of 100, every value passed to UpdateProgressBar in this class reads as a
        ' percentage.
        ProgressBar1.Maximum = 100
        UpdateProgressBar(10)

        Try
            GetFiles("PaymentsFile", "LocalPaymentsFile")
            UpdateProgressBar(20)

            GetFiles("PurchasesFile", "LocalPurchasesFile")
            UpdateProgressBar(30)

            GetFiles("SalesFile", "LocalSalesFile")
            UpdateProgressBar(40)

            GetFiles("CustomersFile", "LocalCustomersFile")
            UpdateStatusMessage("Download Complete")
            UpdateProgressBar(50)

            ' Any FinancialType other than MYOB or QUICKBOOKS downloads the files and imports
            ' nothing.
            Select Case FinancialType
                Case IntegrationType.MYOB
                    MYOBIntegrationProcess()
                Case IntegrationType.QUICKBOOKS
                    QuickBooksIntegrationProcess()
            End Select

        Catch ex As QuickBooksAPI.QuickBooksException
            ' A QuickBooksException thrown inside the purchase step arrives wrapped in a plain
            ' Exception, so the general catch below handles it, not this one.
            UpdateStatusMessage(ex.Message)
            Log(ex.StackTrace)
            If TypeOf ex.InnerException Is InformationException Then
                MessageBox.Show(ex.InnerException.Message, "Warning ", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            Else
                ShowErrorOptions(ex.StackTrace)
            End If

        Catch ex As Odbc.OdbcException

            ' GetADONETError turns the ODBC error into the text used for both the status line and
            ' the log.
            Dim strError As String = GetADONETError(ex)
            UpdateStatusMessage(strError)
            Log(strError)
            ShowErrorOptions(ex.StackTrace)

        Catch ex As Exception
            UpdateStatusMessage("Error:" & ex.Message)
            Log(ex.StackTrace)
            ' An InformationException is recognised either bare or wrapped one level deep, as the
            ' purchase step wraps it; one nested any deeper falls through to ShowErrorOptions.
            If TypeOf ex.InnerException Is InformationException Then
                MessageBox.Show(ex.InnerException.Message, "Warning ", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            ElseIf TypeOf ex Is InformationException Then
                MessageBox.Show(ex.Message, "Warning ", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            Else
                ShowErrorOptions(ex.StackTrace)
            End If

        Finally
            ' This runs even when a download or the MYOB open failed, so the close call is made
            ' whether or not a connection was opened during this run.
            Select Case FinancialType
                Case IntegrationType.MYOB
                    CloseMyob()
                Case IntegrationType.QUICKBOOKS
                    QuickBooksAPI.Utility.CloseConnection()
            End Select

            ' Re-enabled on every path, success or failure, so the user can start another run.
            EnableIntegrateButtonInvoke(True)
        End Try

        ' None of the catches rethrow, so the report is shown after failed runs as well as
        ' successful ones.
        InvokeShowReport()
    End Sub

#End Region

#Region "MYOB"
    ''' <summary>
    ''' When OpenMyob reports failure the whole import is skipped with no status message from here,
    ''' though DownloadFiles still calls CloseMyob.
    ''' </summary>
    Private Sub MYOBIntegrationProcess()
        If OpenMyob() = False Then Exit Sub

        UpdateStatusMessage("Connected Successfully to MYOB.")

        ' These two tables are kept in variables outside this method, where the import steps can
        ' read them.
        DtLinkedAccounts = SelectMyob("SELECT * FROM LinkedAccounts")
        ' Single quotes in the default terms value are doubled so it can sit inside the SQL string
        ' literal.
        dtdefaultTerms = SelectMyob("SELECT * FROM Terms where TermsID = '" & paramDefaultTerms.ToString.Replace("'", "''") & "'")

        Dim MYOBProductID As String = GetMYOBProductID()
        ' These products turn multi-location off. For any other product, multiLocation keeps its
        ' current value.
        If MYOBProductID.ToLower = "accounting" Or MYOBProductID.ToLower = "accounting plus" Or MYOBProductID.ToLower = "accounting_plus" Or MYOBProductID.ToLower = "standard" Or MYOBProductID.ToLower = "plus" Then
            multiLocation = False
        End If

        ' Reads the first LinkedAccounts row; an empty table or an undeposited funds ID with no
        ' matching account makes Rows(0) throw, which ends the run in DownloadFiles' handler.
        strAccountsUndepositedFundsAccountNumber = SelectMyob("SELECT AccountNumber FROM Accounts where AccountID = '" & DtLinkedAccounts.Rows(0).Item("UndepositedFundsID").ToString.Replace("'", "''") & "'").Rows(0).Item("AccountNumber").ToString
        ' Hyphens are stripped from the account number, so "1-1210" becomes "11210".
        strAccountsUndepositedFundsAccountNumber = strAccountsUndepositedFundsAccountNumber.Replace("-", "")

        ' Each folder path is LocalDrive plus the appSettings value plus a backslash; a missing
        ' folder simply skips that file type. MYOB import order is purchases, sales, payments,
        ' customers, at 60, 70, 90 and 100 percent.
        If Directory.Exists(LocalDrive & ConfigurationManager.AppSettings("LocalPurchasesFile") & "\") Then
            For Each FileName As String In Directory.GetFiles(LocalDrive & ConfigurationManager.AppSettings("LocalPurchasesFile") & "\", "*.xml")
                UpdateStatusMessage("Proccessing " & New FileInfo(FileName).FullName)
                ImportStep1_Purchases(FileName)
            Next
        End If
        UpdateProgressBar(60)

        If (Directory.Exists(LocalDrive & ConfigurationManager.AppSettings("LocalSalesFile") & "\")) Then
            For Each FileName As String In Directory.GetFiles(LocalDrive & ConfigurationManager.AppSettings("LocalSalesFile") & "\", "*.xml")
                UpdateStatusMessage("Proccessing " & New FileInfo(FileName).FullName)
                ' Names are upper-cased so matching ignores case; SALES_CARRIER is tested before
                ' SALES_CASH, so a name holding both goes to the carrier step, and every other
                ' sales file goes to the general sales step.
                If FileName.ToUpper().Contains("SALES_CARRIER") Then
                    ImportStep2_SalesCarrier(FileName)
                ElseIf FileName.ToUpper().Contains("SALES_CASH") Then
                    ImportStep2_SalesCash(FileName)

                Else
                    ImportStep2_Sales(FileName)
                End If
            Next
        End If
        UpdateProgressBar(70)

        If (Directory.Exists(LocalDrive & ConfigurationManager.AppSettings("LocalPaymentsFile") & "\")) Then
            For Each FileName As String In Directory.GetFiles(LocalDrive & ConfigurationManager.AppSettings("LocalPaymentsFile") & "\", "*.xml")
                UpdateStatusMessage("Proccessing " & New FileInfo(FileName).FullName)
                ImportStep3_Payments(FileName)
            Next
        End If
        UpdateProgressBar(90)

        If (Directory.Exists(LocalDrive & ConfigurationManager.AppSettings("LocalCustomersFile") & "\")) Then
            ' Customer files are read as .txt; every other type is read as .xml.
            For Each FileName As String In Directory.GetFiles(LocalDrive & ConfigurationManager.AppSettings("LocalCustomersFile") & "\", "*.txt")
                UpdateStatusMessage("Proccessing " & New FileInfo(FileName).FullName)
                ImportStep4_Customers(FileName)
            Next
        End If
        UpdateStatusMessage("Files Imported Successfully..")
        UpdateProgressBar(100)
    End Sub
#End Region

#Region "QuickBooks"
    ''' <summary>
    ''' dtCustomerCRPayments is replaced with a new CustomerCreditPayment at the start of each
    ''' QuickBooks run.
    ''' </summary>
    Private Sub QuickBooksIntegrationProcess()
        dtCustomerCRPayments = New CustomerCreditPayment

        ' Unlike the MYOB path there is no result check here; the success message follows the call
        ' directly.
        QuickBooksAPI.Utility.OpenConnection()
        UpdateStatusMessage("Connected Successfully to QuickBooks.")

        If (Directory.Exists(LocalDrive & ConfigurationManager.AppSettings("LocalPurchasesFile") & "\")) Then
            For Each FileName As String In Directory.GetFiles(LocalDrive & ConfigurationManager.AppSettings("LocalPurchasesFile") & "\", "*.xml")
                UpdateStatusMessage("Proccessing " & New FileInfo(FileName).FullName)
                QuickBooksImport_Step1_Purchases(FileName)
            Next
        End If
        ' Progress drops back to 50, the value already set after downloading, then moves through
        ' 60, 70, 80, 90 and 100. Transfers are imported only on this QuickBooks path.
        UpdateProgressBar(50)

        If (Directory.Exists(LocalDrive & ConfigurationManager.AppSettings("LocalSalesFile") & "\")) Then
            ' Every sales XML file goes to the customer invoice step, whatever its name; the
            ' carrier and cash split exists only on the MYOB path.
            For Each FileName As String In Directory.GetFiles(LocalDrive & ConfigurationManager.AppSettings("LocalSalesFile") & "\", "*.xml")
                UpdateStatusMessage("Proccessing " & New FileInfo(FileName).FullName)
                QuickBooksImport_Step2_CustomerInvoice(FileName)
            Next
        End If
        UpdateProgressBar(60)

        If (Directory.Exists(LocalDrive & ConfigurationManager.AppSettings("LocalPaymentsFile") & "\")) Then
            For Each FileName As String In Directory.GetFiles(LocalDrive & ConfigurationManager.AppSettings("LocalPaymentsFile") & "\", "*.xml")
                UpdateStatusMessage("Proccessing " & New FileInfo(FileName).FullName)
                QuickBooksImport_Step3_Payments(FileName)
            Next
        End If
        UpdateProgressBar(70)

        If (Directory.Exists(LocalDrive & ConfigurationManager.AppSettings("LocalCustomersFile") & "\")) Then
            For Each FileName As String In Directory.GetFiles(LocalDrive & ConfigurationManager.AppSettings("LocalCustomersFile") & "\", "*.txt")
                UpdateStatusMessage("Proccessing " & New FileInfo(FileName).FullName)
                QuickBooksImport_Step4_Customers(FileName)
            Next
        End If
        UpdateProgressBar(80)

        If (Directory.Exists(LocalDrive & ConfigurationManager.AppSettings("LocalTransfersFile") & "\")) Then
            For Each FileName As String In Directory.GetFiles(LocalDrive & ConfigurationManager.AppSettings("LocalTransfersFile") & "\", "*.xml")
                UpdateStatusMessage("Proccessing " & New FileInfo(FileName).FullName)
                QuickBooksImport_Step5_Transfers(FileName)
            Next
        End If
        UpdateProgressBar(90)

        UpdateStatusMessage("Files Imported Successfully..")
        UpdateProgressBar(100)
    End Sub

#Region "QB Purchases"

    ''' <summary>
    ''' Works in phases over one Purchases file: closing-date check, collecting and creating missing
    ''' vendors and classes, item check, tax code assignment, then one batched send of bills and
    ''' vendor credits. Vendors and classes are created before the item check, so a file rejected
    ''' later for missing items leaves them in place.
    ''' </summary>
    Public Sub QuickBooksImport_Step1_Purchases(ByVal FileName As String)
        ' Set only when a line of the batched bill response fails; it decides whether the file is
        ' moved after processing.
        Dim isException As Boolean = False
        ' * Get the list of the vendor is not existed 
        ' * Get the list of the class list is not existed 
        Dim vendorCodeList As New List(Of String)
        ' Both lists skip duplicates, so each missing vendor or class is inserted only once per
        ' file.
        Dim locationList As New List(Of String)
        Dim missingItemCodes As New ArrayList
        Dim Purchases As WindowsApplication1.ValsaVex.Data.Purchases = Nothing
        Try
            ' When the file yields no Purchases object or no PurchaseCollection, all phases are
            ' skipped, isException stays False and the file is still moved.
            Purchases = DirectCast(WindowsApplication1.ValsaVex.Data.Controllers.GetValsaVexDataObject(FileName, GetType(WindowsApplication1.ValsaVex.Data.Purchases)), WindowsApplication1.ValsaVex.Data.Purchases)
            If Not Purchases Is Nothing AndAlso Not (Purchases.PurchaseCollection Is Nothing) Then
                Dim closingDate As Date = QuickBooksAPI.Preferences.GetAccountingPrefsClosingDate
                For Each purchase As WindowsApplication1.ValsaVex.Data.Purchase In Purchases.PurchaseCollection
                    ' Any purchase dated on or before the company closing date (when one is set)
                    ' stops the whole file before any vendor, class or bill is created.
                    If closingDate > Date.MinValue AndAlso closingDate.CompareTo(purchase.Date.Date) >= 0 Then
                        ' purchase.Date.Date drops the time, so a purchase at 3 pm on the closing
                        ' day counts as on that day and is rejected.
                        Throw New InformationException(String.Format("Supplier invoice #{0} has a date that is on or before the closing date of the company data file. This invoice will NOT be imported and should be processed manually", purchase.Invoiceno))
                    End If
                Next

                For Each purchase As WindowsApplication1.ValsaVex.Data.Purchase In Purchases.PurchaseCollection
                    ' The default is written back onto the purchase itself, so later steps see the
                    ' same supplier name that is checked and created as a vendor.
                    If (purchase.SupplierCode Is Nothing OrElse String.IsNullOrEmpty(purchase.SupplierCode)) Then purchase.SupplierCode = "Unknown Supplier"
                    If Not QuickBooksAPI.Vendor.Existed(purchase.SupplierCode) AndAlso
                       Not vendorCodeList.Contains(purchase.SupplierCode) Then
                        vendorCodeList.Add(purchase.SupplierCode)
                    End If

                    ' In VB a Nothing location compares equal to String.Empty, so null locations
                    ' are skipped along with empty ones.
                    If purchase.Location <> String.Empty AndAlso
                       Not QuickBooksAPI.ClassList.Existed(purchase.Location) AndAlso
                       Not locationList.Contains(purchase.Location) Then
                        locationList.Add(purchase.Location)
                    End If

                    If Not purchase.PurchaseAmtsCollection Is Nothing Then
                        Dim purchaseamts As WindowsApplication1.ValsaVex.Data.PurchaseAmts
                        For Each purchaseamts In purchase.PurchaseAmtsCollection
                            ' Line-level supplier codes get the same default, which matters
                            ' because bills are grouped by the line supplier code further down.
                            If (purchaseamts.SupplierCode Is Nothing OrElse String.IsNullOrEmpty(purchaseamts.SupplierCode)) Then purchaseamts.SupplierCode = "Unknown Supplier"
                            If Not QuickBooksAPI.Vendor.Existed(purchaseamts.SupplierCode) AndAlso
                               Not vendorCodeList.Contains(purchaseamts.SupplierCode) Then
                                vendorCodeList.Add(purchaseamts.SupplierCode)
                            End If

                            If purchaseamts.Location <> String.Empty AndAlso
                               Not QuickBooksAPI.ClassList.Existed(purchaseamts.Location) AndAlso
                               Not locationList.Contains(purchaseamts.Location) Then
                                locationList.Add(purchaseamts.Location)
                            End If
                        Next
                    End If
                Next

                If vendorCodeList.Count > 0 Then
                    ' Create new vendors
                    For Each Vendor As String In vendorCodeList
                        QuickBooksAPI.Vendor.Insert(Vendor)
                    Next
                End If

                If locationList.Count > 0 Then
                    For Each locationName As String In locationList
                        Dim response As Interop.QBFC8.IResponse = QuickBooksAPI.ClassList.Insert(locationName)
                        ' A non-zero status aborts the file; classes inserted earlier in this loop
                        ' remain in QuickBooks.
                        If Not response.StatusCode = 0 Then
                            Throw New QuickBooksAPI.QuickBooksException("Error occurred during insert class. " & vbCrLf &
                                                          String.Format("[{0}] {1}", response.StatusCode, response.StatusMessage))
                        End If
                    Next
                End If

                If Not Purchases Is Nothing AndAlso Not (Purchases.PurchaseCollection Is Nothing) Then
                    For Each purchase As WindowsApplication1.ValsaVex.Data.Purchase In Purchases.PurchaseCollection
                        If Not purchase.PurchaseAmtsCollection Is Nothing Then
                            For Each PurchaseAmt As WindowsApplication1.ValsaVex.Data.PurchaseAmts In purchase.PurchaseAmtsCollection

                                ' A line with no item code is given
                                ' the misc stock code, and that change stays on the line for the
                                ' tax and bill steps.
                                Dim itemCode As String = paramMiscStock
                                If Not PurchaseAmt.ItemCode = String.Empty Then itemCode = PurchaseAmt.ItemCode Else PurchaseAmt.ItemCode = itemCode

                                ' Each distinct code is looked up in QuickBooks only once; when
                                ' both the line code and paramMiscStock are empty, the line has no
                                ' item and is not checked.
                                If Not itemCode = String.Empty AndAlso Not missingItemCodes.Contains(itemCode) Then
                                    If Not QuickBooksAPI.Items.Existed(itemCode) Then
                                        missingItemCodes.Add(itemCode)
                                    End If

                                End If
                            Next
                        End If
                    Next
                End If

                ' Every missing item code found across the whole file is passed in one call,
                ' before any tax or bill work starts.
                CheckException(missingItemCodes)

                If Not Purchases Is Nothing AndAlso Not (Purchases.PurchaseCollection Is Nothing) Then
                    For Each purchase As WindowsApplication1.ValsaVex.Data.Purchase In Purchases.PurchaseCollection
                        If Not purchase.PurchaseAmtsCollection Is Nothing Then
                            For Each PurchaseAmt As WindowsApplication1.ValsaVex.Data.PurchaseAmts In purchase.PurchaseAmtsCollection

                                ' A line with GST uses the default purchase tax; otherwise,
                                ' including a line with GST when that default is empty, it takes
                                ' the tax-free default if set; when both defaults are empty the
                                ' TaxCode is left as loaded.
                                If Not PurchaseAmt.GST = 0 AndAlso Not paramDefaultPurchaseTax = String.Empty Then
                                    PurchaseAmt.TaxCode = paramDefaultPurchaseTax
                                ElseIf Not paramDefaultPurchaseTaxFree = String.Empty Then
                                    PurchaseAmt.TaxCode = paramDefaultPurchaseTaxFree
                                End If

                                ' Any item other than misc
                                ' stock, or misc stock still without a tax code, takes the item's
                                ' purchase tax code from QuickBooks, which replaces the default.
                                If PurchaseAmt.ItemCode <> String.Empty AndAlso
                                   (PurchaseAmt.ItemCode <> paramMiscStock OrElse PurchaseAmt.TaxCode = String.Empty) Then
                                    'Get Tax Codes
                                    Dim taxCodeRef As Interop.QBFC8.IQBBaseRef = QuickBooksAPI.Items.GetItemsPurchTaxCodeRef(PurchaseAmt.ItemCode)
                                    ' The item's code replaces the default only when QuickBooks
                                    ' returns a reference with a non-empty name; TaxCodeId is set
                                    ' only on this path.
                                    If Not taxCodeRef Is Nothing AndAlso taxCodeRef.FullName.GetValue <> String.Empty Then
                                        PurchaseAmt.TaxCode = taxCodeRef.FullName.GetValue
                                        PurchaseAmt.TaxCodeId = taxCodeRef.ListID.GetValue
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If

                ' One message set gathers every bill and vendor credit for this file so they are
                ' sent together in a single request.
                Dim BillRQ As Interop.QBFC8.IMsgSetRequest = QuickBooksAPI.Utility.CreateEmptyMsgSet

                Dim ErrorMessage As String

                ''=== add bill by vendor, only exist one time add bill
                For Each purchase As WindowsApplication1.ValsaVex.Data.Purchase In Purchases.PurchaseCollection
                    If Not purchase.PurchaseAmtsCollection Is Nothing Then
                        ' Line subtotals are summed per line supplier code; for lines A 100, A -30
                        ' and B -20, A totals 70 and becomes a bill, B totals -20 and becomes a
                        ' vendor credit, and a zero total produces neither.
                        Dim dic As New Dictionary(Of String, Decimal)

                        For Each purchaseamt As WindowsApplication1.ValsaVex.Data.PurchaseAmts In purchase.PurchaseAmtsCollection
                            If Not dic.ContainsKey(purchaseamt.SupplierCode) Then
                                dic.Add(purchaseamt.SupplierCode, purchaseamt.Subtotal)
                            Else
                                dic(purchaseamt.SupplierCode) += purchaseamt.Subtotal
                            End If
                        Next

                        For Each supplier As String In dic.Keys

                            ' A purchase can reach here with Date.MinValue only when no closing
                            ' date is set, because otherwise the closing-date check would already
                            ' have rejected it; the file's last write date is then used.
                            If IsNothing(purchase.Date) OrElse purchase.Date = Date.MinValue Then
                                Dim info As FileInfo = New System.IO.FileInfo(FileName)
                                If Not info Is Nothing Then
                                    purchase.Date = info.LastWriteTime.Date
                                Else
                                    purchase.Date = Date.Today.Date
                                End If

                            End If

                            If dic.Item(supplier) > 0 Then
                                ' Add bill
                                QuickBooksAPI.BillAdd.BuildBillAddRq(BillRQ, purchase, supplier)
                            ElseIf dic.Item(supplier) < 0 Then
                                QuickBooksAPI.VendorCreditAdd.BuildVendorCreditAddRq(BillRQ, purchase, supplier)
                            End If
                        Next

                    End If
                Next

                ErrorMessage = String.Empty
                ' All queued bills and credits are sent in one call; each response line is checked
                ' for a non-zero status below.
                Dim responseList = QuickBooksAPI.Utility.DoRequests(BillRQ)

                If Not responseList Is Nothing AndAlso responseList.Count > 0 Then
                    Dim i As Integer
                    For i = 0 To responseList.Count - 1
                        If responseList.GetAt(i).StatusCode <> 0 Then
                            isException = True
                            ' Failures are collected as "[code]message" lines so every failed
                            ' transaction is reported together.
                            ErrorMessage += String.Format("[{0}]{1}", responseList.GetAt(i).StatusCode, responseList.GetAt(i).StatusMessage) & vbCrLf
                        End If
                    Next
                End If

                If isException Then
                    ' Successful bills and vendor credits from the failed batch are deleted by
                    ' TxnID, so QuickBooks keeps none of this file's transactions and the unmoved
                    ' file can be imported again without duplicates.
                    For i As Integer = 0 To responseList.Count - 1
                        If responseList.GetAt(i).StatusCode = 0 Then
                            Dim detailID As String = String.Empty
                            Dim respType As String = responseList.GetAt(i).Detail.Type.GetAsString()
                            If respType = "BillRet" Then
                                detailID = CType(responseList.GetAt(i).Detail, Interop.QBFC8.IBillRet).TxnID.GetValue
                                QuickBooksAPI.TxnDel.Deleted(detailID, Interop.QBFC8.ENTxnDelType.tdtBill)
                            ElseIf respType = "VendorCreditRet" Then
                                detailID = CType(responseList.GetAt(i).Detail, Interop.QBFC8.IVendorCreditRet).TxnID.GetValue
                                QuickBooksAPI.TxnDel.Deleted(detailID, Interop.QBFC8.ENTxnDelType.tdtVendorCredit)
                            End If

                        End If
                    Next

                    Log(ErrorMessage)
                    UpdateStatusMessage(ErrorMessage)
                    Throw New InformationException("Error occurred during create a bill/vendor credit. " & vbCrLf & ErrorMessage)
                End If
            End If

            If Not isException Then
                ' The file is moved after a fully successful batch and also when it held no
                ' purchases to import.
                MoveFile(FileName)
            End If

        Catch ex As Exception
            ' The status line shows the full exception text, including its stack trace, before it
            ' is wrapped and rethrown.
            UpdateStatusMessage(ex.ToString)
            ' Every failure is wrapped in a plain Exception that carries the file name, so an
            ' InformationException raised here reaches DownloadFiles as the InnerException.
            Throw New Exception("Error Occurred during processing of file " & FileName, ex)
        End Try
    End Sub
#End Region

#End Region
End Class
