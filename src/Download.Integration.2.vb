' Downloads payments, purchases, sales and customers files, then imports the local files into MYOB
' or QuickBooks, depending on FinancialType. DownloadFiles drives the run: it calls GetFiles once
' per kind, then hands off to MYOBIntegrationProcess or QuickBooksIntegrationProcess, which walk
' each local folder and pass every file to a per-kind import step. Exceptions from any step end
' the run in DownloadFiles' catch blocks, which show an InformationException as a warning and
' anything else through ShowErrorOptions. QuickBooksImport_Step1_Purchases validates a purchases
' file, creates missing vendors and classes, sets tax codes, and sends all bills and vendor
' credits as one batched request.
Imports System.Xml
Imports System.IO
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Data
Imports System.Data.Odbc
Imports System.Configuration
Imports Interop.QBFC8
Imports WindowsApplication1.MYOB
Imports WindowsApplication1.QuickBooksAPI.Account
Imports WindowsApplication1.QuickBooksAPI.APCredit
Imports WindowsApplication1.QuickBooksAPI
Imports WindowsApplication1.QuickBooksAPI.Structs
Imports WindowsApplication1.My
Imports WindowsApplication1.QuickBooksAPI.Items
Imports WindowsApplication1.QuickBooksAPI.BillAdd
Imports WindowsApplication1.Models
Imports WindowsApplication1.ValsaVex.Data

Partial Public Class Download
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Calls fileUtility.Download with the same two arguments until it returns something other than
    ''' "200", so one call fetches at most one file per round and the loop ends on the first other
    ''' value.
    ''' </summary>
    Public Sub GetFiles(ByVal paramServLocation As String, ByVal paramLocalFileLocation As String)
        ' Starting at "200" guarantees at least one Download call.
        Dim strRetVal As String = "200"

        While strRetVal = "200" 'keep gettin files until there are no new files
            strRetVal = fileUtility.Download(paramServLocation, paramLocalFileLocation)

        End While
    End Sub

    ''' <summary>
    ''' Downloads the four file kinds in a fixed order, moving the bar from 10 to 50, then runs the
    ''' import for the configured system, which takes the bar the rest of the way to 100.
    ''' </summary>
    Protected Sub DownloadFiles()
        UpdateStatusMessage("Getting Files...")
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

            ' A FinancialType that is neither myob nor quickbooks imports nothing, yet the status
            ' has already said the download completed.
            Select Case FinancialType

                Case IntegrationType.myob
                    MYOBIntegrationProcess()

                Case IntegrationType.quickbooks
                    QuickBooksIntegrationProcess()

            End Select

        Catch exQB As QuickBooksAPI.QuickBooksException
            ' QuickBooksException is caught before OdbcException and Exception; the order matters
            ' because the final Exception clause would otherwise catch everything.
            UpdateStatusMessage(exQB.Message)

            Log(exQB.StackTrace)

            ' Only an InformationException carried as the inner exception gets the warning box;
            ' any other QuickBooks error goes to ShowErrorOptions with its stack trace.
            If TypeOf exQB.InnerException Is InformationException Then
                MessageBox.Show(exQB.InnerException.Message, "Warning ", MessageBoxButtons.OK, MessageBoxIcon.Warning, _
                                MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            Else
                ShowErrorOptions(exQB.StackTrace)
            End If

        Catch exOdbc As OdbcException
            Dim strError As String
            ' For ODBC errors the message built by GetADONETError is logged instead of a stack
            ' trace, though ShowErrorOptions still receives the stack trace.
            strError = GetADONETError(exOdbc)
            UpdateStatusMessage(strError)
            Log(strError)

            ShowErrorOptions(exOdbc.StackTrace)

        Catch ex As Exception
            UpdateStatusMessage("Error:" & ex.Message)

            Log(ex.StackTrace)

            ' The inner exception is checked first because the QuickBooks import steps wrap their
            ' failures in a plain Exception; a bare InformationException is also shown as a
            ' warning.
            If TypeOf ex.InnerException Is InformationException Then
                MessageBox.Show(ex.InnerException.Message, "Warning ", MessageBoxButtons.OK, MessageBoxIcon.Warning, _
                                MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            ElseIf TypeOf ex Is InformationException Then
                MessageBox.Show(ex.Message, "Warning ", MessageBoxButtons.OK, MessageBoxIcon.Warning, _
                                MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            Else
                ShowErrorOptions(ex.StackTrace)
            End If

        Finally
            ' Runs after success and after every caught error, so the connection for the chosen
            ' system is closed even when opening it failed part way, and the integrate button is
            ' always re-enabled.
            Select Case FinancialType
                Case IntegrationType.myob
                    CloseMyob()
                Case IntegrationType.quickbooks
                    QuickBooksAPI.Utility.CloseConnection()
            End Select
            EnableIntegrateButtonInvoke(True)

        End Try

        ' Since every exception is caught above, the report is shown after both successful and
        ' failed runs, unless a handler itself throws.
        InvokeShowReport()

    End Sub

#Region "Myob Implement"

    Private Sub MYOBIntegrationProcess()
        ' If MYOB cannot be opened, nothing is imported, though the Finally in DownloadFiles still
        ' calls CloseMyob.
        If Not OpenMyob() Then Exit Sub

        UpdateStatusMessage("Connected Successfully to MYOB.")
        ' The linked accounts table must have at least one row, because the undeposited funds
        ' lookup below reads Rows(0); an empty table throws and the run ends in DownloadFiles.
        DtLinkedAccounts = SelectMyob("SELECT * FROM LinkedAccounts")

        ' Single quotes in the terms ID are doubled so they stay inside the SQL string literal.
        dtdefaultTerms = SelectMyob("SELECT * FROM Terms where TermsID = '" & paramDefaultTerms.ToString.Replace("'", "''") & "'")

        Dim ProductID As String = GetMYOBProductID()

        ' The comparison ignores case. multiLocation is set False only for these product IDs and
        ' otherwise keeps its current value.
        If ProductID.ToLower = "accounting" Or _
           ProductID.ToLower = "accounting plus" Or _
           ProductID.ToLower = "accounting_plus" Or _
           ProductID.ToLower = "standard" Or _
           ProductID.ToLower = "plus" Then
            multiLocation = False
        End If

        ' The account lookup also reads Rows(0), so an UndepositedFundsID with no matching account
        ' throws here before any file is imported.
        strAccountsUndepositedFundsAccountNumber = SelectMyob("SELECT AccountNumber FROM Accounts where AccountID = '" & DtLinkedAccounts.Rows(0).Item("UndepositedFundsID").ToString.Replace("'", "''") & "'").Rows(0).Item("AccountNumber").ToString
        ' Hyphens are stripped from the account number, so "1-1200" becomes "11200".
        strAccountsUndepositedFundsAccountNumber = strAccountsUndepositedFundsAccountNumber.Replace("-", "")

        ' Imports run purchases, sales, payments, customers, which differs from the download
        ' order; any folder that does not exist is skipped without a message.
        If System.IO.Directory.Exists(LocalDrive & System.Configuration.ConfigurationManager.AppSettings("LocalPurchasesFile") & "\") Then

            Dim fileNames() As String = Directory.GetFiles(LocalDrive & System.Configuration.ConfigurationManager.AppSettings("LocalPurchasesFile") & "\", "*.xml")
            For Each fileName As String In fileNames

                UpdateStatusMessage("Proccessing " & New IO.FileInfo(fileName).FullName)
                ImportStep1_Purchases(fileName)
            Next
        End If
        UpdateProgressBar(60)

        If System.IO.Directory.Exists(LocalDrive & System.Configuration.ConfigurationManager.AppSettings("LocalSalesFile") & "\") Then

            Dim fileNames() As String = Directory.GetFiles(LocalDrive & System.Configuration.ConfigurationManager.AppSettings("LocalSalesFile") & "\", "*.xml")

            For Each fileName As String In fileNames
                UpdateStatusMessage("Proccessing " & New IO.FileInfo(fileName).FullName)
                ' The match is on the upper-cased full path, so it ignores case and also matches
                ' folder names. SALES_CARRIER is tested before SALES_CASH, and a file matching
                ' neither goes to the general sales import.
                If fileName.ToUpper.Contains("SALES_CARRIER") Then
                    ImportStep2_SalesCarrier(fileName)
                ElseIf fileName.ToUpper.Contains("SALES_CASH") Then
                    ImportStep2_SalesCash(fileName)
                Else
                    ImportStep2_Sales(fileName)
                End If
            Next

        End If
        UpdateProgressBar(70)

        If System.IO.Directory.Exists(LocalDrive & System.Configuration.ConfigurationManager.AppSettings("LocalPaymentsFile") & "\") Then

            Dim fileNames() As String = Directory.GetFiles(LocalDrive & System.Configuration.ConfigurationManager.AppSettings("LocalPaymentsFile") & "\", "*.xml")
            For Each fileName As String In fileNames
                UpdateStatusMessage("Proccessing " & New IO.FileInfo(fileName).FullName)
                ImportStep3_Payments(fileName)
            Next
        End If
        UpdateProgressBar(90)

        If System.IO.Directory.Exists(LocalDrive & System.Configuration.ConfigurationManager.AppSettings("LocalCustomersFile") & "\") Then

            ' Customers are read from .txt files, unlike the .xml files of the other kinds.
            Dim fileNames() As String = Directory.GetFiles(LocalDrive & System.Configuration.ConfigurationManager.AppSettings("LocalCustomersFile") & "\", "*.txt")

            For Each fileName As String In fileNames
                UpdateStatusMessage("Proccessing " & New IO.FileInfo(fileName).FullName)
                ImportStep4_Customers(fileName)
            Next

        End If
        UpdateStatusMessage("Files Imported Successfully..")
        UpdateProgressBar(100)

    End Sub

#End Region

#Region "QuickBooks Implement"
    Private Sub QuickBooksIntegrationProcess()

        ' A new CustomerCreditPayment is created before the connection opens, so each QuickBooks
        ' run starts with an empty one.
        dtCustomerCRPayments = New CustomerCreditPayment()

        ' If opening the connection throws, no file is read, and the Finally in DownloadFiles
        ' still calls CloseConnection.
        QuickBooksAPI.Utility.OpenConnection()

        UpdateStatusMessage("Connected Successfully to QuickBooks.")

        If System.IO.Directory.Exists(LocalDrive & System.Configuration.ConfigurationManager.AppSettings("LocalPurchasesFile") & "\") Then

            Dim fileNames() As String = Directory.GetFiles(LocalDrive & System.Configuration.ConfigurationManager.AppSettings("LocalPurchasesFile") & "\", "*.xml")
            For Each fileName As String In fileNames

                UpdateStatusMessage("Proccessing " & New IO.FileInfo(fileName).FullName)
                QuickBooksImport_Step1_Purchases(fileName)
            Next
        End If
        UpdateProgressBar(50)

        If System.IO.Directory.Exists(LocalDrive & System.Configuration.ConfigurationManager.AppSettings("LocalSalesFile") & "\") Then

            ' Unlike the MYOB path, every sales file goes to the customer invoice import whatever
            ' its name.
            Dim fileNames() As String = Directory.GetFiles(LocalDrive & System.Configuration.ConfigurationManager.AppSettings("LocalSalesFile") & "\", "*.xml")

            For Each fileName As String In fileNames
                UpdateStatusMessage("Proccessing " & New IO.FileInfo(fileName).FullName)

                QuickBooksImport_Step2_CustomerInvoice(fileName)

            Next

        End If
        UpdateProgressBar(60)

        If System.IO.Directory.Exists(LocalDrive & System.Configuration.ConfigurationManager.AppSettings("LocalPaymentsFile") & "\") Then

            Dim fileNames() As String = Directory.GetFiles(LocalDrive & System.Configuration.ConfigurationManager.AppSettings("LocalPaymentsFile") & "\", "*.xml")
            For Each fileName As String In fileNames
                UpdateStatusMessage("Proccessing " & New IO.FileInfo(fileName).FullName)
                QuickBooksImport_Step3_Payments(fileName)
            Next
        End If
        UpdateProgressBar(70)

        If System.IO.Directory.Exists(LocalDrive & System.Configuration.ConfigurationManager.AppSettings("LocalCustomersFile") & "\") Then

            Dim fileNames() As String = Directory.GetFiles(LocalDrive & System.Configuration.ConfigurationManager.AppSettings("LocalCustomersFile") & "\", "*.txt")

            For Each fileName As String In fileNames
                UpdateStatusMessage("Proccessing " & New IO.FileInfo(fileName).FullName)
                QuickBooksImport_Step4_Customers(fileName)
            Next

        End If
        UpdateProgressBar(80)

        ' Only the QuickBooks path imports transfers. DownloadFiles fetches none, so this reads
        ' whatever files are already in the folder.
        If System.IO.Directory.Exists(LocalDrive & System.Configuration.ConfigurationManager.AppSettings("LocalTransfersFile") & "\") Then

            Dim fileNames() As String = Directory.GetFiles(LocalDrive & System.Configuration.ConfigurationManager.AppSettings("LocalTransfersFile") & "\", "*.xml")

            For Each fileName As String In fileNames
                UpdateStatusMessage("Proccessing " & New IO.FileInfo(fileName).FullName)
                QuickBooksImport_Step5_Transfers(fileName)
            Next

        End If

        UpdateProgressBar(90)

        UpdateStatusMessage("Files Imported Successfully..")
        UpdateProgressBar(100)

    End Sub
    ''' <summary>
    ''' Reads one purchases file and applies it in stages: period check, vendor and class creation,
    ''' item check, tax codes, then one batched request of bills and credits. The file is moved only
    ''' when all of that succeeds; any failure is rethrown wrapped with the file name and the file
    ''' stays where it is.
    ''' </summary>
    Public Sub QuickBooksImport_Step1_Purchases(ByVal FileName As String)

        '###########################################################
        Dim needToDeleted As Boolean = False

        ' The two name lists hold only names that QuickBooks does not have yet and that are not
        ' already listed, so each missing vendor or class is inserted once per file.
        Dim vendorNameCollection As New List(Of String)
        Dim classNameCollection As New List(Of String)
        Dim itemNameCollection As New ArrayList

        Dim PObject As ValsaVex.Data.Purchases = Nothing


        Try
            ' If the file yields no object or no purchase collection, nothing is imported,
            ' needToDeleted stays False, and the file is still moved.
            PObject = DirectCast(ValsaVex.Data.Controllers.GetValsaVexDataObject(FileName, GetType(ValsaVex.Data.Purchases)), ValsaVex.Data.Purchases)

            If PObject IsNot Nothing AndAlso PObject.PurchaseCollection IsNot Nothing Then

                '<Dim>
                Dim pRecord As ValsaVex.Data.Purchase
                Dim pAmt As ValsaVex.Data.PurchaseAmts
                Dim className As String
                Dim vendName As String
                Dim response As IResponse
                Dim itemCode As String
                Dim pRecordStep4 As ValsaVex.Data.Purchase
                Dim pRecordAmtStep4 As ValsaVex.Data.PurchaseAmts
                Dim taxCodeRef As IQBBaseRef
                Dim pRecordStep5 As ValsaVex.Data.Purchase
                Dim rec As Dictionary(Of String, Decimal)
                Dim pRecordAmtStep5 As ValsaVex.Data.PurchaseAmts
                Dim supplier As String
                Dim aFile As IO.FileInfo
                '</Dim>

                '<Check Date Period>
                Dim closingDate As Date = QuickBooksAPI.Preferences.GetAccountingPrefsClosingDate()
                For Each pRecord In PObject.PurchaseCollection
                    ' CompareTo >= 0 means the closing date is on or after the record's day, so
                    ' records dated on or before it are rejected (when a closing date is set). The
                    ' whole file is checked before any vendor, class or bill is written, so one
                    ' early record stops the file untouched.
                    If closingDate > Date.MinValue AndAlso closingDate.CompareTo(pRecord.Date.Date) >= 0 Then
                        Throw New InformationException(String.Format("Supplier invoice #{0} has a date that is on or before the closing date of the company data file. This invoice will NOT be imported and should be processed manually", pRecord.Invoiceno))
                    End If
                Next
                '</Check Date Period>

                '<Collect Vendor Name & Class name>
                For Each pRecord In PObject.PurchaseCollection

                    ' Check if vendor name is empty
                    If pRecord.SupplierCode Is Nothing OrElse String.IsNullOrEmpty(pRecord.SupplierCode) Then
                        ' The substitute name is then handled like any other, so an "Unknown
                        ' Supplier" vendor is created if it is missing, and every blank supplier
                        ' code lands in the same per-supplier total when bills are built.
                        pRecord.SupplierCode = "Unknown Supplier"
                    End If

                    ' Check if vendor name is already existed
                    If Not Vendor.Existed(pRecord.SupplierCode) AndAlso Not vendorNameCollection.Contains(pRecord.SupplierCode) Then
                        vendorNameCollection.Add(pRecord.SupplierCode)
                    End If

                    ' Check if class name is already existed
                    If pRecord.Location <> String.Empty AndAlso Not ClassList.Existed(pRecord.Location) AndAlso Not classNameCollection.Contains(pRecord.Location) Then
                        ' Records with an empty Location add no class.
                        classNameCollection.Add(pRecord.Location)
                    End If

                    ' Check all PurchaseAmts 
                    If pRecord.PurchaseAmtsCollection IsNot Nothing Then
                        For Each pAmt In pRecord.PurchaseAmtsCollection

                            ' Check if vendor is empty
                            If pAmt.SupplierCode Is Nothing OrElse String.IsNullOrEmpty(pAmt.SupplierCode) Then
                                ' Each amount line gets the same blank-supplier default as its
                                ' record, because bills are grouped by the line's SupplierCode,
                                ' not the record's.
                                pAmt.SupplierCode = "Unknown Supplier"
                            End If

                            ' Check if vendor name is already existed
                            If Not Vendor.Existed(pAmt.SupplierCode) AndAlso Not vendorNameCollection.Contains(pAmt.SupplierCode) Then
                                vendorNameCollection.Add(pAmt.SupplierCode)
                            End If

                            ' Check if class name is already existed
                            If pAmt.Location <> String.Empty AndAlso Not ClassList.Existed(pAmt.Location) AndAlso Not classNameCollection.Contains(pAmt.Location) Then
                                classNameCollection.Add(pAmt.Location)
                            End If

                        Next
                    End If
                Next
                '</Collect Vendor Name & Class name>

                '<Insert Vendor>
                If vendorNameCollection.Count > 0 Then
                    For Each vendName In vendorNameCollection
                        ' Vendor inserts run before class inserts, so a later class failure does
                        ' not undo vendors already created.
                        Vendor.Insert(vendName)
                    Next
                End If
                '</Insert Vendor>

                '<Insert Class list>
                If classNameCollection.Count > 0 Then
                    For Each className In classNameCollection
                        response = ClassList.Insert(className)
                        ' A nonzero status from any class insert throws QuickBooksException, which
                        ' the outer catch wraps; vendors and earlier classes inserted for this
                        ' file remain.
                        If response.StatusCode <> 0 Then
                            Throw New QuickBooksException("Error occurred during insert class. " & vbNewLine & String.Format("[{0}] {1}", response.StatusCode, response.StatusMessage))
                        End If
                    Next
                End If
                '</Insert Class list>

                '<Collect Item name And check if item already exist>
                If PObject IsNot Nothing AndAlso PObject.PurchaseCollection IsNot Nothing Then
                    For Each pRecordStep4 In PObject.PurchaseCollection
                        If pRecordStep4.PurchaseAmtsCollection IsNot Nothing Then
                            For Each pRecordAmtStep4 In pRecordStep4.PurchaseAmtsCollection
                                ' A blank ItemCode is replaced by paramMiscStock and written back
                                ' to the line, so the tax step and bill building see the misc
                                ' stock code.
                                itemCode = paramMiscStock
                                If pRecordAmtStep4.ItemCode <> String.Empty Then
                                    itemCode = pRecordAmtStep4.ItemCode
                                Else
                                    pRecordAmtStep4.ItemCode = itemCode
                                End If

                                ' Only codes QuickBooks does not already have are collected, and
                                ' the list goes to CheckException before any tax code or bill work
                                ' starts.
                                If itemCode <> String.Empty AndAlso Not itemNameCollection.Contains(itemCode) _
                                    AndAlso Not Items.Existed(itemCode) Then
                                    itemNameCollection.Add(itemCode)
                                End If
                            Next
                        End If
                    Next
                End If
                CheckException(itemNameCollection)
                '</Collect Item name And check if item already exist>

                '<Apply default tax if account is empty>
                If PObject IsNot Nothing AndAlso PObject.PurchaseCollection IsNot Nothing Then
                    For Each pRecordStep5 In PObject.PurchaseCollection
                        If pRecordStep5.PurchaseAmtsCollection IsNot Nothing Then
                            For Each pRecordAmtStep5 In pRecordStep5.PurchaseAmtsCollection
                                'Check item has GST
                                If pRecordAmtStep5.GST <> 0 _
                                    AndAlso paramDefaultPurchaseTax <> String.Empty Then
                                    pRecordAmtStep5.TaxCode = paramDefaultPurchaseTax
                                ElseIf paramDefaultPurchaseTaxFree <> String.Empty Then
                                    pRecordAmtStep5.TaxCode = paramDefaultPurchaseTaxFree
                                End If

                                'Use the item's purchase tax code
                                If pRecordAmtStep5.ItemCode <> String.Empty Then
                                    ' The item's own purchase tax code overrides the default for
                                    ' every item except the misc stock code; a misc stock line
                                    ' only looks it up when no tax code was set above. The
                                    ' override applies only when the item's code has a nonempty
                                    ' full name.
                                    If pRecordAmtStep5.ItemCode <> paramMiscStock OrElse pRecordAmtStep5.TaxCode = String.Empty Then
                                        taxCodeRef = Items.GetItemsPurchTaxCodeRef(pRecordAmtStep5.ItemCode)
                                        If taxCodeRef IsNot Nothing AndAlso taxCodeRef.FullName.GetValue() <> String.Empty Then
                                            pRecordAmtStep5.TaxCode = taxCodeRef.FullName.GetValue()
                                            pRecordAmtStep5.TaxCodeId = taxCodeRef.ListID.GetValue()
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
                '</Apply default tax if account is empty> 

                '<Create new bill>
                Dim myMsgSetRq As IMsgSetRequest = Utility.CreateEmptyMsgSet()

                ' Every bill and credit for the file goes into this one message set, so nothing is
                ' written until DoRequests sends them together.
                For Each pRecordStep6 As ValsaVex.Data.Purchase In PObject.PurchaseCollection
                    If pRecordStep6.PurchaseAmtsCollection IsNot Nothing Then
                        'Get sum($) of 1 vendor
                        rec = New Dictionary(Of String, Decimal)
                        ' Subtotals are summed per supplier within one purchase. Example: lines
                        ' for supplier A of 100 and -30 and for B of -20 give A = 70, a bill, and
                        ' B = -20, a vendor credit; a supplier whose lines total exactly 0 gets
                        ' neither.
                        For Each pAmt In pRecordStep6.PurchaseAmtsCollection
                            If Not rec.ContainsKey(pAmt.SupplierCode) Then
                                rec.Add(pAmt.SupplierCode, pAmt.Subtotal)
                            Else
                                rec(pAmt.SupplierCode) += pAmt.Subtotal
                            End If
                        Next

                        For Each supplier In rec.Keys
                            ' A missing date becomes the file's last write date. When a closing
                            ' date is set, a record dated Date.MinValue was already rejected by
                            ' the period check, so this fallback only takes effect when no closing
                            ' date is set.
                            If IsNothing(pRecordStep6.Date) OrElse pRecordStep6.Date = Date.MinValue Then
                                aFile = New IO.FileInfo(FileName)
                                If aFile IsNot Nothing Then
                                    pRecordStep6.Date = aFile.LastWriteTime.Date
                                Else
                                    pRecordStep6.Date = Date.Today.Date
                                End If

                            End If

                            If rec(supplier) > 0 Then
                                '-> Bill add
                                BuildBillAddRq(myMsgSetRq, pRecordStep6, supplier)

                            ElseIf rec(supplier) < 0 Then
                                '-> Credit add
                                VendorCreditAdd.BuildVendorCreditAddRq(myMsgSetRq, pRecordStep6, supplier)

                            End If
                        Next

                    End If
                Next

                Dim errorMessage As String = String.Empty


                ' Each response in the list is checked, and every nonzero status adds a
                ' "[code]message" line to errorMessage.
                Dim responseSet As IResponseList = Utility.DoRequests(myMsgSetRq)
                If responseSet IsNot Nothing AndAlso responseSet.Count > 0 Then
                    For i As Integer = 0 To responseSet.Count - 1
                        If responseSet.GetAt(i).StatusCode <> 0 Then
                            needToDeleted = True
                            errorMessage += String.Format("[{0}]{1}", responseSet.GetAt(i).StatusCode, responseSet.GetAt(i).StatusMessage) & vbNewLine
                        End If
                    Next
                End If

                '<Delete Bill if one bill error>
                If needToDeleted Then
                    ' When any request failed, the TxnID of each one that succeeded is passed to
                    ' TxnDel.Deleted with the matching type, based on whether the response detail
                    ' is a BillRet or a VendorCreditRet.
                    For i As Integer = 0 To responseSet.Count - 1
                        If responseSet.GetAt(i).StatusCode = 0 Then
                            Dim txnID As String = String.Empty
                            Select Case responseSet.GetAt(i).Detail.Type.GetAsString()
                                Case "BillRet"
                                    txnID = (DirectCast(responseSet.GetAt(i).Detail, IBillRet)).TxnID.GetValue()
                                    TxnDel.Deleted(txnID, ENTxnDelType.tdtBill)
                                Case "VendorCreditRet"
                                    txnID = (DirectCast(responseSet.GetAt(i).Detail, IVendorCreditRet)).TxnID.GetValue()
                                    TxnDel.Deleted(txnID, ENTxnDelType.tdtVendorCredit)
                            End Select

                        End If
                    Next
                End If
                '</Delete Bill if one bill error>

                If needToDeleted Then
                    Log(errorMessage)
                    UpdateStatusMessage(errorMessage)
                    ' The combined status messages are logged, shown, and then thrown, so the file
                    ' is not moved and DownloadFiles reports it as a warning.
                    Throw New InformationException("Error occurred during create a bill/vendor credit. " & vbNewLine & errorMessage)

                End If

                '</Create new bill>

            End If

            ' Reached only when no request failed, since a failure throws above; the file is moved
            ' only after all its bills and credits were accepted or when it held no purchases.
            If Not needToDeleted Then
                MoveFile(FileName)
            End If


        Catch ex2 As Exception
            ' The status line shows the full exception text, including its stack trace.
            UpdateStatusMessage(ex2.ToString())
            ' The original exception is kept as InnerException, because DownloadFiles checks
            ' InnerException for InformationException. That is how a closing-date or bill failure
            ' in this file reaches the user as a warning and not as error options.
            Throw New Exception("Error Occurred during processing of file " + FileName, ex2)
        End Try

    End Sub
#End Region

End Class
