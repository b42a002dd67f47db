Imports System.Xml

''' <summary>
''' QuickBooks imports against the QBFC stand-in: each test lays files in the folders the settings
''' name, runs the form's QuickBooksIntegrationProcess as Integrate does (then closes the session as
''' its Finally does) and reads the saved company file back.
''' </summary>
Public Class QuickBooksTests

    ''' <summary>
    ''' The three lines name two suppliers through their own SupplierCode. Acme's 100 and 50 sum to
    ''' 150 and post as a Bill. Beta's single -20 line posts as a VendorCredit whose amount comes
    ''' out positive, 20.00. Both documents keep the purchase's Invoiceno as RefNumber.
    ''' </summary>
    <Fact>
    Public Sub PurchasesPostOneBillOrVendorCreditPerSupplier()
        Dim folder = NewRun()
        Put(folder, "Purchases", "p.xml", "<Purchase><Invoiceno>PI-1</Invoiceno><SupplierCode>Acme</SupplierCode><Date>2024-03-15</Date><Location>Head Office</Location>" &
            PurchaseLine("Acme", "WIDGET-A", "100", "10") & PurchaseLine("Acme", "", "50", "0") & PurchaseLine("Beta", "GADGET-1", "-20", "-2") & "</Purchase>")
        Using form As New Download()
            ' Integrate returns whatever the run threw, so Null means the import finished without
            ' an exception.
            Assert.Null(Integrate(form))
        End Using
        Dim qb = Company(folder)
        ' Each supplier named on a line becomes a vendor, so there are two even though the
        ' purchase header names only Acme.
        Assert.Equal(2, qb.SelectNodes("/QBCompany/Vendor[@Name='Acme' or @Name='Beta']").Count)
        ' The purchase's Location is added as a class.
        Assert.NotNull(qb.SelectSingleNode("/QBCompany/Class[@Name='Head Office']"))
        ' Acme's lines make one bill; the blank item code became MISC, tax-free for its zero GST.
        Dim bill = qb.SelectSingleNode("/QBCompany/Bill[@Vendor='Acme' and @RefNumber='PI-1']")
        Assert.Equal("150.00", Value(bill, "@Total"))
        ' Bills post against the Accounts Payable account.
        Assert.Equal("Accounts Payable", Value(bill, "@APAccount"))
        Assert.Equal("WIDGET-A GST 100.00|MISC FRE 50.00", Lines(bill, "@Item", "@SalesTaxCode", "@Amount"))
        Dim credit = qb.SelectSingleNode("/QBCompany/VendorCredit[@Vendor='Beta' and @RefNumber='PI-1']")
        ' The credit's single line carries the class Head Office, the Location that both the
        ' header and the line give.
        Assert.Equal("GADGET-1 GST 20.00 Head Office", Lines(credit, "@Item", "@SalesTaxCode", "@Amount", "@Class"))
        ' A posted file ends up in an Audit folder under its kind's folder.
        Assert.True(File.Exists(Path.Combine(folder, "Purchases", "Audit", "p.xml")))
    End Sub

    ''' <summary>
    ''' INV-1 nets 100 - 10 = 90 and posts as an Invoice. INV-2's only line is -30, so it posts as a
    ''' CreditMemo of 30.00. The customers, the rep and both classes all come from the file.
    ''' </summary>
    <Fact>
    Public Sub SalesPostInvoicesAndCreditMemosWithNewCustomersRepsAndClasses()
        Dim folder = NewRun()
        Put(folder, "Sales", "SALES_CARRIER_1.xml",
            "<Invoice><Invoiceno>INV-1</Invoiceno><OrderNo>PO-7</OrderNo><SaleDate>2024-03-15</SaleDate><SaleLocation>Head Office</SaleLocation><SalesRep>Jane Rep</SalesRep>" &
            "<Customer><CustomerCode>1001</CustomerCode><CoName>Smith Hardware</CoName><Name>John</Name><Surname>Smith</Surname></Customer>" &
            SaleLine("InvoiceAmts", "WIDGET-A", "100", "10") & SaleLine("RebateAmts", "", "-10", "-1") & "</Invoice>" &
            "<Invoice><Invoiceno>INV-2</Invoiceno><SaleDate>2024-03-16</SaleDate><SaleLocation>Store 2</SaleLocation>" &
            "<Customer><CustomerCode>2002</CustomerCode><Name>Mary</Name><Surname>Jones</Surname></Customer>" &
            SaleLine("InvoiceAmts", "GADGET-1", "-30", "-3") & "</Invoice>")
        Using form As New Download()
            Assert.Null(Integrate(form))
        End Using
        Dim qb = Company(folder)
        ' The carrier file keeps its rebate (blank code: the REBATE item): 100 - 10 = 90.
        Dim invoice = qb.SelectSingleNode("/QBCompany/Invoice[@RefNumber='INV-1']")
        ' With a CoName, the customer is named "CoName (CustomerCode)". OrderNo becomes PONumber,
        ' the terms are Net 30, and the unpaid invoice's BalanceRemaining equals its Total.
        Assert.Equal("Smith Hardware (1001) 90.00 90.00 PO-7 Net 30", Value(invoice, "@Customer", "@Total", "@BalanceRemaining", "@PONumber", "@Terms"))
        ' The sale line posts quantity 1 and the rebate line quantity -1, each with its signed
        ' subtotal as amount.
        Assert.Equal("WIDGET-A 1 100.00|REBATE -1 -10.00", Lines(invoice, "@Item", "@Quantity", "@Amount"))
        ' The invoice refers to its rep only by ListID, so the rep record is found through that
        ' id.
        Dim rep = qb.SelectSingleNode("/QBCompany/SalesRep[@ListID='" & Value(invoice, "@SalesRepListID") & "']")
        ' From "Jane Rep", the rep's name is the initials JR and its entity is the full name,
        ' which is also added as an Employee.
        Assert.Equal("JR Jane Rep", Value(rep, "@Name", "@Entity"))
        Assert.NotNull(qb.SelectSingleNode("/QBCompany/Employee[@Name='Jane Rep']"))
        Dim memo = qb.SelectSingleNode("/QBCompany/CreditMemo[@RefNumber='INV-2']")
        ' Without a CoName, the name is "Name Surname (code)"; the memo's class is its
        ' SaleLocation, Store 2.
        Assert.Equal("Mary Jones (2002) 30.00 Store 2", Value(memo, "@Customer", "@Total", "@Class"))
        ' Each distinct SaleLocation becomes one class, so the two locations make exactly two.
        Assert.Equal(2, qb.SelectNodes("/QBCompany/Class[@Name='Head Office' or @Name='Store 2']").Count)
        Assert.True(File.Exists(Path.Combine(folder, "Sales", "Audit", "SALES_CARRIER_1.xml")))
    End Sub

    ''' <summary>
    ''' Put writes the file as UTF-8 with a matching declaration. The test then forces the process's
    ''' default encoding to code page 1252 and checks that the accented letters still arrive intact.
    ''' </summary>
    <Fact>
    Public Sub AccentedNamesInAUtf8SalesFileKeepTheirLettersUnderTheAnsiCodePage()
        Dim folder = NewRun()
        Put(folder, "Sales", "s.xml", "<Invoice><Invoiceno>INV-3</Invoiceno><SaleDate>2024-03-15</SaleDate><SaleLocation>Head Office</SaleLocation>" &
            "<Customer><CustomerCode>3003</CustomerCode><CoName>Café Zoë</CoName></Customer>" & SaleLine("InvoiceAmts", "WIDGET-A", "100", "10") & "</Invoice>")
        ' Windows' default encoding is its ANSI code page (1252 here); Mono's is UTF-8.
        Dim defaultEncoding = GetType(Text.Encoding).GetField("defaultEncoding", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic)
        ' The current default is kept so the Finally can restore it; otherwise every later test in
        ' the process would run under 1252.
        Dim saved = Text.Encoding.Default
        defaultEncoding.SetValue(Nothing, Text.Encoding.GetEncoding(1252))
        Try
            Using form As New Download()
                Assert.Null(Integrate(form))
            End Using
        Finally
            ' Restored even when the run or an assertion throws.
            defaultEncoding.SetValue(Nothing, saved)
        End Try
        ' The name must match letter for letter: decoding the UTF-8 bytes as 1252 would turn é and
        ' ë into two characters each.
        Assert.Equal("Café Zoë (3003)", Value(Company(folder).SelectSingleNode("/QBCompany/Invoice[@RefNumber='INV-3']"), "@Customer"))
    End Sub

    ''' <summary>
    ''' The sale is dated on the closing date at 14:30. The time of day does not lift it past that
    ''' date, so the whole file is refused.
    ''' </summary>
    <Fact>
    Public Sub ASaleOnTheClosingDateStopsItsFileUntouched()
        Dim folder = NewRun()
        Put(folder, "Sales", "s.xml", "<Invoice><Invoiceno>INV-1</Invoiceno><SaleDate>2024-01-31T14:30:00</SaleDate><Customer><CustomerCode>1001</CustomerCode><Name>John</Name></Customer>" &
            SaleLine("InvoiceAmts", "WIDGET-A", "100", "10") & "</Invoice>")
        ' Neither the new customer nor the invoice may be written.
        AssertClosingDateRefused(folder, "Sales", "s.xml", "Invoice #INV-1", "/QBCompany/Customer | /QBCompany/Invoice")
    End Sub

    <Fact>
    Public Sub SalesOfAnItemWithoutASalesTaxCodePostTheLineWithoutOne()
        Dim folder = NewRun()
        ' FREIGHT is seeded as a Service item with no SalesTaxCode attribute.
        Seed(folder, "<Item Name='FREIGHT' ItemType='Service' />")
        Put(folder, "Sales", "SALES_CARRIER_1.xml",
            "<Invoice><Invoiceno>INV-1</Invoiceno><SaleDate>2024-03-15</SaleDate><SaleLocation>Head Office</SaleLocation>" &
            "<Customer><CustomerCode>1001</CustomerCode><CoName>Smith Hardware</CoName></Customer>" & SaleLine("InvoiceAmts", "FREIGHT", "40", "4") & "</Invoice>")
        Using form As New Download()
            Assert.Null(Integrate(form))
        End Using
        ' The line posts with no tax code, so Value contributes an empty part; that is why
        ' "FREIGHT  40.00" has two spaces.
        Assert.Equal("FREIGHT  40.00", Lines(Company(folder).SelectSingleNode("/QBCompany/Invoice[@RefNumber='INV-1']"), "@Item", "@SalesTaxCode", "@Amount"))
    End Sub

    ''' <summary>
    ''' Each invoice is imported in its own run, with its own form and session. The second run can
    ''' therefore find the rep only through the company file that the first run saved.
    ''' </summary>
    <Fact>
    Public Sub ARepOfThreeNamesMadeByOneSaleIsFoundByTheNext()
        Dim folder = NewRun()
        For Each invoiceNo In {"INV-1", "INV-2"}
            Put(folder, "Sales", "SALES_CARRIER_" & invoiceNo & ".xml",
                "<Invoice><Invoiceno>" & invoiceNo & "</Invoiceno><SaleDate>2024-03-15</SaleDate><SaleLocation>Head Office</SaleLocation><SalesRep>Mary Ann Smith</SalesRep>" &
                "<Customer><CustomerCode>1001</CustomerCode><CoName>Smith Hardware</CoName></Customer>" & SaleLine("InvoiceAmts", "WIDGET-A", "100", "10") & "</Invoice>")
            Using form As New Download()
                Assert.Null(Integrate(form))
            End Using
        Next
        Dim qb = Company(folder)
        ' The Employee keeps all three words of the name.
        Assert.Equal("Mary Ann Smith", Value(qb.SelectSingleNode("/QBCompany/Employee"), "@Name"))
        ' Both invoices carry the same rep ListID, so the second run reused the rep instead of
        ' adding another.
        Assert.Equal(Value(qb.SelectSingleNode("/QBCompany/Invoice[@RefNumber='INV-1']"), "@SalesRepListID"), Value(qb.SelectSingleNode("/QBCompany/Invoice[@RefNumber='INV-2']"), "@SalesRepListID"))
    End Sub

    ''' <summary>
    ''' The seed has INV-1 open for 90 and INV-0 already paid. The five payments cover each case: 50
    ''' is applied to INV-1; 15 against the paid INV-0 and 20 against the unknown INV-9 are left
    ''' unused; -10 is refunded to a new customer; and 5 of type "btc" becomes a credit memo.
    ''' </summary>
    <Fact>
    Public Sub PaymentsApplyRefundAndCreditAndTheUnappliedOnesMakeTheReport()
        Dim folder = NewRun()
        Seed(folder, "<Customer Name='Smith Hardware (1001)' /><Invoice TxnID='T-1' RefNumber='INV-1' Customer='Smith Hardware (1001)' Total='90.00' BalanceRemaining='90.00' />" &
             "<Invoice TxnID='T-0' RefNumber='INV-0' Customer='Smith Hardware (1001)' Total='10.00' BalanceRemaining='0.00' />")
        Put(folder, "Payments", "pay.xml",
            Payment("INV-1", "1001", "Smith Hardware", "50", "EFTPOS") & Payment("INV-0", "1001", "Smith Hardware", "15", "EFTPOS") &
            Payment("INV-9", "1001", "Smith Hardware", "20", "Cash") & Payment("REF-1", "2002", "Mary Jones", "-10", "Cash") &
            Payment("INV-1", "1001", "Smith Hardware", "5", "btc", "<TaxCode>FRE</TaxCode>"))
        Using form As New Download()
            Assert.Null(Integrate(form))
            Dim qb = Company(folder)
            ' 90 - 50 = 40.00 stays open; the later btc payment does not lower this balance.
            Assert.Equal("40.00", Value(qb.SelectSingleNode("/QBCompany/Invoice[@RefNumber='INV-1']"), "@BalanceRemaining"))
            Dim paid = qb.SelectSingleNode("/QBCompany/ReceivePayment[@RefNumber='INV-1']")
            ' All 50 fits within the 90 balance, so nothing is unused. The money goes to
            ' Undeposited Funds, with the file's Type as the payment method.
            Assert.Equal("50.00 0.00 EFTPOS Undeposited Funds", Value(paid, "@TotalAmount", "@UnusedPayment", "@PaymentMethod", "@DepositToAccount"))
            ' The one applied line points at the seeded invoice's TxnID.
            Assert.Equal("T-1 50.00", Lines(paid, "@TxnID", "@Amount"))
            ' A payment whose invoice has no balance left, or does not exist, is recorded with its
            ' whole amount unused.
            Assert.Equal("15.00 20.00", Value(qb.SelectSingleNode("/QBCompany/ReceivePayment[@RefNumber='INV-0']"), "@UnusedPayment") & " " &
                                        Value(qb.SelectSingleNode("/QBCompany/ReceivePayment[@RefNumber='INV-9']"), "@UnusedPayment"))
            Dim check = qb.SelectSingleNode("/QBCompany/Check[@RefNumber='REF-1']")
            ' The negative payment is paid out as a Check of 10.00 from the Cheque Account, to the
            ' customer named "CustomerName (code)".
            Assert.Equal("Cheque Account Mary Jones (2002) 10.00", Value(check, "@Account", "@PayeeEntity", "@Total"))
            ' Type "btc" becomes the item BTC, and the TaxCode element sets its tax code.
            Assert.Equal("BTC FRE 5.00", Lines(qb.SelectSingleNode("/QBCompany/CreditMemo[@RefNumber='INV-1']"), "@Item", "@SalesTaxCode", "@Amount"))
            Assert.True(File.Exists(Path.Combine(folder, "Payments", "Audit", "pay.xml")))

            ' The report lists the payments that found no open invoice.
            form.showReport()
            ' Every open Form1 is closed before the Download form is disposed, since the tests
            ' share forms and run one at a time.
            Application.OpenForms.OfType(Of Form1)().ToList().ForEach(Sub(f) f.Close())
        End Using
        ' The report is written into the run folder, which is LocalFiles: one CustomerCredits .cpx
        ' file and a PDF whose text is read back with pdftotext.
        Assert.Single(Directory.GetFiles(folder, "CustomerCredits*.cpx"))
        Dim text = PdfText(Directory.GetFiles(folder, "CustomerCredits_*.pdf").Single())
        ' Both unapplied payments are listed with their reasons. The refund, which posted as a
        ' cheque, is not listed.
        Assert.Contains("INV-0", text)
        Assert.Contains("INV-9", text)
        Assert.Contains("already paid", text)
        Assert.Contains("not found", text)
        Assert.DoesNotContain("REF-1", text)
    End Sub

    <Fact>
    Public Sub APaymentOnTheClosingDateStopsItsFileUntouched()
        Dim folder = NewRun()
        ' Payment always dates 2024-03-20, so that date is replaced with the closing date.
        Put(folder, "Payments", "pay.xml", Payment("INV-1", "1001", "Smith Hardware", "50", "EFTPOS").Replace("2024-03-20", "2024-01-31"))
        AssertClosingDateRefused(folder, "Payments", "pay.xml", "Payment for invoice #INV-1", "/QBCompany/Customer | /QBCompany/ReceivePayment")
    End Sub

    ''' <summary>
    ''' Smith Hardware (1001) is seeded with EditSequence 5. The first row matches it and updates
    ''' it; the second row adds Mary Jones.
    ''' </summary>
    <Fact>
    Public Sub CustomersAreUpdatedWhenTheyExistAndAddedWhenNot()
        Dim folder = NewRun()
        Seed(folder, "<Customer ListID='C-1' EditSequence='5' Name='Smith Hardware (1001)' Phone='111' />")
        Put(folder, "Customers", "c.txt",
            "C,1001,Mr,John,Smith,12 High St,Springfield,NSW,2000,0299990000,,Smith Hardware,0299992222,,john@example.com,N,,Unit 4,,,,,,,,,,,,False,,,,,,,," & vbCrLf &
            "C,2002,Ms,Mary,Jones,5 Low Rd,Shelbyville,VIC,3000,,,,,,,N,,,,,,,,,,,,,,True,,,,,,,," & vbCrLf)
        Using form As New Download()
            Assert.Null(Integrate(form))
        End Using
        Dim qb = Company(folder)
        ' The update sends the company phone as Phone (an add prefers the home phone).
        Dim smith = qb.SelectSingleNode("/QBCompany/Customer[@ListID='C-1']")
        ' The update fills Phone from the company phone, 0299992222, not the home phone,
        ' 0299990000, and fills BillAddr4 and Email from the row.
        Assert.Equal("Smith Hardware (1001) 0299992222 Unit 4 john@example.com", Value(smith, "@Name", "@Phone", "@BillAddr4", "@Email"))
        ' A changed EditSequence shows the record was modified in place.
        Assert.NotEqual("5", Value(smith, "@EditSequence"))
        ' Mary's row has True where Smith's has False, and she comes out inactive. Her code is
        ' kept as AccountNumber, and with no company name she is named "Name Surname (code)".
        Assert.Equal("False 2002", Value(qb.SelectSingleNode("/QBCompany/Customer[@Name='Mary Jones (2002)']"), "@IsActive", "@AccountNumber"))
        ' There are two customers in all, so the update did not add a second Smith.
        Assert.Equal(2, qb.SelectNodes("/QBCompany/Customer").Count)
        Assert.True(File.Exists(Path.Combine(folder, "Customers", "Audit", "c.txt")))
    End Sub

    ''' <summary>
    ''' One transfer of 250.00 from Head Office to Store 2 posts as a single journal entry with an
    ''' equal debit and credit.
    ''' </summary>
    <Fact>
    Public Sub TransfersPostBalancedJournalEntriesBetweenLocationClasses()
        Dim folder = NewRun()
        Put(folder, "Transfers", "t.xml",
            "<Transfer><Date>2024-03-18</Date><Cost>250.00</Cost><ConsNo>CONS-2024-000123</ConsNo><FromLocation>Head Office</FromLocation><ToLocation>Store 2</ToLocation></Transfer>")
        Using form As New Download()
            Assert.Null(Integrate(form))
        End Using
        ' CONS-2024-000123 has 16 characters, so its 5 leftmost, "CONS-", are dropped to leave
        ' 2024-000123.
        Dim qb = Company(folder)
        ' A reference longer than QuickBooks' 11 characters keeps its rightmost ones.
        Dim entry = qb.SelectSingleNode("/QBCompany/JournalEntry[@RefNumber='2024-000123']")
        ' Both lines use Inventory for 250.00: the debit carries the ToLocation class and the
        ' credit the FromLocation class.
        Assert.Equal("Inventory 250.00 Store 2|Inventory 250.00 Head Office", Lines(entry, "@Account", "@Amount", "@Class"))
        ' Child order is checked too: the debit line comes before the credit.
        Assert.Equal("Debit Credit", String.Join(" ", entry.ChildNodes.Cast(Of XmlNode).Select(Function(n) n.Name)))
        ' Only the two locations become classes.
        Assert.Equal(2, qb.SelectNodes("/QBCompany/Class").Count)
        Assert.True(File.Exists(Path.Combine(folder, "Transfers", "Audit", "t.xml")))
    End Sub

    <Fact>
    Public Sub ATransfersFileWithNoTransfersIsMovedWithNothingPosted()
        Dim folder = NewRun()
        ' Empty content still becomes a valsavex root with no Transfer elements, a well-formed
        ' file with nothing to post.
        Put(folder, "Transfers", "t.xml", "")
        Using form As New Download()
            Assert.Null(Integrate(form))
        End Using
        ' Nothing is posted, not even the classes.
        Assert.Null(Company(folder).SelectSingleNode("/QBCompany/Class | /QBCompany/JournalEntry"))
        ' The file is still moved to Audit.
        Assert.True(File.Exists(Path.Combine(folder, "Transfers", "Audit", "t.xml")))
    End Sub

    <Fact>
    Public Sub ATransferOnTheClosingDateStopsItsFileUntouched()
        Dim folder = NewRun()
        Put(folder, "Transfers", "t.xml",
            "<Transfer><Date>2024-01-31</Date><Cost>250.00</Cost><ConsNo>CONS-1</ConsNo><FromLocation>Head Office</FromLocation><ToLocation>Store 2</ToLocation></Transfer>")
        ' In the message, a transfer is named "The Transfer #ConsNo".
        AssertClosingDateRefused(folder, "Transfers", "t.xml", "The Transfer #CONS-1", "/QBCompany/Class | /QBCompany/JournalEntry")
    End Sub

    ''' <summary>
    ''' The first payment is valid and the second names a tax code the company lacks. The second
    ''' one's failure must also undo the first.
    ''' </summary>
    <Fact>
    Public Sub AFailingPaymentRollsBackTheOthersInItsFile()
        Dim folder = NewRun()
        Seed(folder, "<Customer Name='Smith Hardware (1001)' /><Invoice TxnID='T-1' RefNumber='INV-1' Customer='Smith Hardware (1001)' Total='90.00' BalanceRemaining='90.00' />")
        ' The BTC credit memo names a tax code the company lacks.
        Put(folder, "Payments", "pay.xml", Payment("INV-1", "1001", "Smith Hardware", "50", "EFTPOS") &
            Payment("INV-2", "1001", "Smith Hardware", "5", "btc", "<TaxCode>XX</TaxCode>"))
        Dim ex As Exception
        Using form As New Download()
            ex = Integrate(form)
        End Using
        ' The failure surfaces wrapped, with an InformationException as its inner exception.
        Assert.IsType(Of InformationException)(ex.InnerException)
        ' The message names the failing record and then, after a line break, the bracketed code.
        Assert.Contains("Invoice #INV-2" & vbCrLf & "[3140]", ex.InnerException.Message)
        Dim qb = Company(folder)
        ' No payment or credit memo remains, so the INV-1 payment that came first was rolled back
        ' too.
        Assert.Equal(0, qb.SelectNodes("/QBCompany/ReceivePayment | /QBCompany/CreditMemo").Count)
        ' INV-1's balance stays at the seeded 90.00.
        Assert.Equal("90.00", Value(qb.SelectSingleNode("/QBCompany/Invoice"), "@BalanceRemaining"))
        ' A failed file stays where it was, outside Audit.
        Assert.True(File.Exists(Path.Combine(folder, "Payments", "pay.xml")))
    End Sub

    ''' <summary>
    ''' PI-1 is valid, but PI-OLD falls before the closing date, and that one record refuses the
    ''' whole file.
    ''' </summary>
    <Fact>
    Public Sub AnythingDatedBeforeTheClosingDateStopsItsFileUntouched()
        Dim folder = NewRun()
        Put(folder, "Purchases", "p.xml",
            "<Purchase><Invoiceno>PI-1</Invoiceno><SupplierCode>Acme</SupplierCode><Date>2024-03-15</Date>" & PurchaseLine("Acme", "WIDGET-A", "100", "10") & "</Purchase>" &
            "<Purchase><Invoiceno>PI-OLD</Invoiceno><SupplierCode>Acme</SupplierCode><Date>2024-01-15</Date>" & PurchaseLine("Acme", "WIDGET-A", "100", "10") & "</Purchase>")
        Dim ex As Exception
        Using form As New Download()
            ex = Integrate(form)
        End Using
        Assert.IsType(Of InformationException)(ex.InnerException)
        Assert.StartsWith("Supplier invoice #PI-OLD has a date that is on or before the closing date", ex.InnerException.Message)
        ' Not even PI-1's vendor or bill is written, although PI-1 comes first in the file.
        Assert.Null(Company(folder).SelectSingleNode("/QBCompany/Vendor | /QBCompany/Bill"))
        Assert.True(File.Exists(Path.Combine(folder, "Purchases", "p.xml")))
    End Sub

    <Fact>
    Public Sub APurchaseOnTheClosingDateStopsItsFileUntouched()
        Dim folder = NewRun()
        Put(folder, "Purchases", "p.xml",
            "<Purchase><Invoiceno>PI-1</Invoiceno><SupplierCode>Acme</SupplierCode><Date>2024-01-31</Date>" & PurchaseLine("Acme", "WIDGET-A", "100", "10") & "</Purchase>")
        AssertClosingDateRefused(folder, "Purchases", "p.xml", "Supplier invoice #PI-1", "/QBCompany/Vendor | /QBCompany/Bill")
    End Sub

#Region "Helpers"

    ''' <summary>QuickBooks settings on a fresh copy of the seed company in a new folder (LocalFiles).</summary>
    Private Shared Function NewRun() As String
        ' NewFolder restores the shipped App.config, so settings from an earlier test do not leak
        ' in.
        Dim folder = NewFolder()
        SetSetting("IntegrationType", "QuickBooks")
        ' strDatabase points at the folder's copy of the seed company, the same company.xml that
        ' Seed edits and Company reads.
        SetSetting("strDatabase", NewQuickBooksCompany(folder))
        ' LocalFiles gets a trailing backslash; Put places the per-kind folders directly under
        ' this folder.
        SetSetting("LocalFiles", folder & "\")
        Return folder
    End Function

    ''' <summary>Runs the QuickBooks import as DownloadFiles does; returns what it threw, if anything.</summary>
    Private Shared Function Integrate(ByVal form As Download) As Exception
        Try
            ' CallPrivate unwraps TargetInvocationException, so ex is what the method itself
            ' threw; the tests then inspect its InnerException.
            CallPrivate(form, "QuickBooksIntegrationProcess")
            Return Nothing
        Catch ex As Exception
            Return ex
        Finally
            ' The session is closed on success and failure alike, and the tests read company.xml
            ' only after this.
            QuickBooksAPI.Utility.CloseConnection()
        End Try
    End Function

    ''' <summary>
    ''' Runs the import and checks that it refused the file of a record dated on the closing date:
    ''' the message names the record, nothing that written selects is in the company, the file stays.
    ''' </summary>
    Private Shared Sub AssertClosingDateRefused(ByVal folder As String, ByVal kind As String, ByVal name As String, ByVal record As String, ByVal written As String)
        Dim ex As Exception
        Using form As New Download()
            ex = Integrate(form)
        End Using
        ' The null-conditionals make a run that threw nothing fail this assertion instead of
        ' throwing NullReferenceException.
        Assert.StartsWith(record & " has a date that is on or before the closing date", ex?.InnerException?.Message)
        ' written is an XPath union such as "/QBCompany/Vendor | /QBCompany/Bill"; any match means
        ' something was posted.
        Assert.Null(Company(folder).SelectSingleNode(written))
        ' The file must still be in its kind's folder, not moved to Audit.
        Assert.True(File.Exists(Path.Combine(folder, kind, name)))
    End Sub

    ''' <summary>Writes folder\kind\name; XML records are wrapped in the valsavex root.</summary>
    Private Shared Sub Put(ByVal folder As String, ByVal kind As String, ByVal name As String, ByVal content As String)
        Directory.CreateDirectory(Path.Combine(folder, kind))
        ' Only .xml names get the declaration and root; the customers' .txt file is written
        ' exactly as given.
        If name.EndsWith(".xml") Then content = "<?xml version=""1.0"" encoding=""utf-8""?><valsavex>" & content & "</valsavex>"
        File.WriteAllText(Path.Combine(folder, kind, name), content)
    End Sub

    ''' <summary>Adds records to the company file before the run.</summary>
    Private Shared Sub Seed(ByVal folder As String, ByVal records As String)
        Dim file = Path.Combine(folder, "company.xml")
        ' Records go just before the closing QBCompany tag, so Seed must run before the import,
        ' and the tag must appear literally.
        IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace("</QBCompany>", records & "</QBCompany>"))
    End Sub

    Private Shared Function PurchaseLine(ByVal supplier As String, ByVal item As String, ByVal subtotal As String, ByVal gst As String) As String
        ' The item code fills both ItemCode and the description, and every line is located at Head
        ' Office.
        Return String.Format("<PurchaseAmts><SupplierCode>{0}</SupplierCode><Location>Head Office</Location><ItemCode>{1}</ItemCode><ItemDescription>{1} bought</ItemDescription><Subtotal>{2}</Subtotal><GST>{3}</GST></PurchaseAmts>", supplier, item, subtotal, gst)
    End Function

    Private Shared Function SaleLine(ByVal kind As String, ByVal item As String, ByVal subtotal As String, ByVal gst As String) As String
        ' kind is the element name: InvoiceAmts for a sale line, RebateAmts for a rebate.
        Return String.Format("<{0}><ItemCode>{1}</ItemCode><ItemDescription>{1} sold</ItemDescription><SalesSubtotal>{2}</SalesSubtotal><SalesGST>{3}</SalesGST></{0}>", kind, item, subtotal, gst)
    End Function

    Private Shared Function Payment(ByVal invoice As String, ByVal code As String, ByVal name As String, ByVal total As String, ByVal type As String, Optional ByVal extra As String = "") As String
        ' Subtotal and Total get the same amount, the date is always 2024-03-20, and extra is
        ' appended inside the Payment element.
        Return String.Format("<Payment><Invoiceno>{0}</Invoiceno><CustomerCode>{1}</CustomerCode><CustomerName>{2}</CustomerName><Date>2024-03-20</Date><Subtotal>{3}</Subtotal><Total>{3}</Total><Type>{4}</Type><Location>Head Office</Location>{5}</Payment>", invoice, code, name, total, type, extra)
    End Function

    Private Shared Function Company(ByVal folder As String) As XmlDocument
        Dim doc As New XmlDocument
        ' The file is loaded fresh on each call, so it reflects what the run last saved.
        doc.Load(Path.Combine(folder, "company.xml"))
        Return doc
    End Function

    ''' <summary>The values the XPaths select under node, joined with spaces.</summary>
    Private Shared Function Value(ByVal node As XmlNode, ParamArray paths As String()) As String
        ' A path that selects nothing yields an empty part; for example, "@A" and "@B" with no @A
        ' give " B".
        Return String.Join(" ", paths.Select(Function(p) node.SelectSingleNode(p)?.Value))
    End Function

    ''' <summary>Value for each line of a transaction, joined with "|".</summary>
    Private Shared Function Lines(ByVal txn As XmlNode, ParamArray paths As String()) As String
        ' Each child node of the transaction is one line; for example, Acme's bill gives "WIDGET-A
        ' GST 100.00|MISC FRE 50.00".
        Return String.Join("|", txn.ChildNodes.Cast(Of XmlNode).Select(Function(l) Value(l, paths)))
    End Function

    Private Shared Function PdfText(ByVal pdf As String) As String
        ' Given "-" as the output file, pdftotext writes the text to standard output; pdftotext
        ' must be on the PATH.
        Dim info As New ProcessStartInfo("pdftotext", """" & pdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Process.Start(info)
            ' Output is read to the end before WaitForExit, so a full pipe cannot stall the child
            ' process.
            Dim text = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return text
        End Using
    End Function

#End Region

End Class
