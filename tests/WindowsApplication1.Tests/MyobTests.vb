Imports System.Data.Odbc

''' <summary>
''' MYOB imports as Integrate runs them (DownloadFiles: files fetched from the ValsaVex stand-in,
''' then MYOBIntegrationProcess) against a fresh stand-in company file.
''' </summary>
Public Class MyobTests

    ''' <summary>
    ''' _folder is the test's own folder: it is LocalFiles, it holds the company file _company, and
    ''' its "server" subfolder is the root the file service serves.
    ''' </summary>
    Private _folder, _company As String

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test starts with a fresh folder, company
    ''' file and these settings.
    ''' </summary>
    Public Sub New()
        _folder = NewFolder()
        _company = NewMyobCompany(_folder)
        SetSetting("IntegrationType", "MYOB")
        SetSetting("strDatabase", _company)
        SetSetting("LocalFiles", _folder & "\")
    End Sub

    ''' <summary>
    ''' One purchase with a positive and a negative line, plus two customer records, are downloaded
    ''' and imported in one run with no dialog.
    ''' </summary>
    <Fact>
    Public Sub PurchasesAndCustomersLandInMyob()
        Serve("purchases/p1.xml", Doc(Elem("Purchase", "Invoiceno=PI-1001;Date=2024-03-15",
            Elem("PurchaseAmts", "SupplierCode=Beta Wholesale;SupplierId=102;LocationCode=S2;Location=Store 2;ItemCode=WIDGET-A;ItemDescription=Widget A;Subtotal=100;GST=10;Total=110"),
            Elem("PurchaseAmts", "SupplierCode=Beta Wholesale;SupplierId=102;LocationCode=S2;Location=Store 2;ItemCode=GADGET-1;ItemDescription=Gadget back;Subtotal=-20;GST=-2;Total=-22"))))
        Serve("customers/c1.txt",
            "C,3003,Mr,John,Smith,12 High St,Springfield,NSW,2000,0299990000,0299991111,Smith Tools,,,john@example.com,N,,Unit 4,0400000000,,,,,,,,,,,False,,,,,,,Y," & vbCrLf &
            "C,3004,Ms,Mary,Jones,5 Low Rd,Shelbyville,VIC,3000,,,,,,,N,,,,,,,,,,,,,,True,,,,,,,N," & vbCrLf)

        Using watcher As New DialogWatcher(), form = Integrate()
            Assert.Empty(watcher.Texts)
        End Using

        ' The line totalling 110 imports as quantity 1 at price 110, and the one totalling -22 as
        ' quantity -1 at price 22 with total -22. Only the purchase's first line carries supplier,
        ' date, invoice and card; supplier ID 102 becomes card 0102 and the date turns
        ' day/month/year.
        Assert.Equal({"Beta Wholesale|15/03/2024|PI-1001|WIDGET-A|1|110|110|S2|0102", "|||GADGET-1|-1|22|-22|S2|"},
                     Query("select CoLastName,PurchaseDate,SuppliersNumber,ItemNumber,Quantity,IncTaxPrice,IncTaxTotal,Job,CardID from Import_Item_Purchases"))
        ' The two lines share one supplier and one job, and each is imported once.
        Assert.Equal({"0102|Beta Wholesale"}, Query("select CardID,CoLastName from Import_Supplier_Cards"))
        Assert.Equal({"S2|Store 2"}, Query("select JobNumber,JobName from Import_Jobs"))
        ' A record with a company name uses it as CoLastName and the person as contact; one
        ' without uses the person's name for both. A missing second address line stays empty.
        Assert.Equal({"Smith Tools|3003|N|Unit 4|John Smith", "Mary Jones|3004|Y||Mary Jones"},
                     Query("select CoLastName,CardID,CardStatus,Address1AddressLine2,Address1ContactName from Import_Customer_Cards"))
        ' Service folders are lower case but the local ones are capitalized; each imported file
        ' ends in its folder's Audit subfolder.
        AssertAudited("Purchases/p1.xml", "Customers/c1.txt")
    End Sub

    ' The sales import keeps a ten-character invoice number as nine characters (ReFormatInvoiceNo
    ' drops one); the payment must go to that invoice.
    <Fact>
    Public Sub PaymentOfALongInvoiceNumberClosesItsSale()
        Serve("sales/s1.xml", Doc(Elem("Invoice", "Invoiceno=INV-500001;CustomerCode=1001;OrderNo=;SaleDate=2024-03-15;SaleLocation=Head Office;SaleLocationCode=HO",
            Elem("Customer", "CoName=Smith Hardware;Name=;Surname="),
            Elem("InvoiceAmts", "ItemCode=WIDGET-A;ItemDescription=Widget A;SalesSubtotal=100;SalesTotal=110"))))
        Serve("payments/pay1.xml", Doc(Elem("Payment", "Invoiceno=INV-500001;CustomerCode=1001;CustomerName=Smith Hardware;Date=2024-03-20;Subtotal=100;GST=10;Total=110;Type=EFTPOS;Location=Head Office;LocationCode=HO")))

        Using watcher As New DialogWatcher(), form = Integrate()
            Assert.Empty(watcher.Texts)
        End Using

        ' INV-500001 becomes INV500001 in both the transaction ID and the invoice number, so the
        ' dash is the character dropped.
        Assert.Equal({"INV500001|INV500001"}, Query("select TransactionID,InvoiceNumber from Import_Receive_Payments"))
        ' Outstanding balance 0 and status C show that the 110 payment closed the 110 sale.
        Assert.Equal({"INV500001|0|C"}, Query("select InvoiceNumber,OutstandingBalance,InvoiceStatusID from Sales where SaleID > 1"))
    End Sub

    ' A driver error outside MYOB's import errors (here: no import table) keeps what ran, but the
    ' run fails and the file stays to be imported again.
    <Fact>
    Public Sub PaymentTheDriverRefusesFailsTheRunAndStays()
        ' The table is dropped through the same ODBC driver the program uses, before anything
        ' runs.
        Using conn As New OdbcConnection("Driver={MYOB ODBC};Database=" & _company)
            conn.Open()
            Call New OdbcCommand("DROP TABLE Import_Receive_Payments", conn).ExecuteNonQuery()
        End Using
        Serve("payments/pay1.xml", Doc(Elem("Payment", "Invoiceno=INV-4001;CustomerCode=1001;CustomerName=Smith Hardware;Date=2024-03-20;Subtotal=200;GST=20;Total=220;Type=EFTPOS;Location=Head Office;LocationCode=HO")))

        Using watcher As New DialogWatcher(DialogResult.No), form = Integrate()
            Assert.Equal({"Integration Failed. Do you want to send Error Report to ValsaVex? "}, watcher.Texts)
            Assert.Contains("[SQLite]no such table: Import_Receive_Payments (1)", form.txtStatusBox.Text)
        End Using
        ' The failed file stays in the local Payments folder rather than moving to Audit, so the
        ' next run imports it again.
        Assert.True(File.Exists(Path.Combine(_folder, "Payments", "pay1.xml")))
    End Sub

    <Fact>
    Public Sub SalesOfEachKindAndAPaymentLandInMyob()
        Serve("sales/s1.xml", Doc(Elem("Invoice", "Invoiceno=INV-5001;CustomerCode=2002;OrderNo=PO-77;SaleDate=2024-03-15;SaleLocation=Store 2;SaleLocationCode=S2",
            Elem("Customer", "CoName=;Name=Mary;Surname=Jones"),
            Elem("InvoiceAmts", "ItemCode=WIDGET-A;ItemDescription=Widget A;SalesSubtotal=100;SalesTotal=110"),
            Elem("InvoiceAmts", "ItemCode=WIDGET-B;ItemDescription=Widget B;SalesSubtotal=50;SalesTotal=55"))))
        Serve("sales/SALES_CASH_1.xml", Doc(Elem("Invoice", "Invoiceno=777;CustomerCode=0;OrderNo=;SaleDate=2024-03-16;SaleLocation=Head Office;SaleLocationCode=HO",
            Elem("Customer", "CoName=;Name=;Surname="),
            Elem("InvoiceAmts", "ItemCode=GADGET-1;ItemDescription=Gadget;SalesSubtotal=30;SalesTotal=33"))))
        Serve("sales/SALES_CARRIER_1.xml", Doc(Elem("Invoice", "Invoiceno=C-1;CustomerCode=CARR1;SaleDate=2024-03-17;SaleLocation=Head Office;SaleLocationCode=HO",
            Elem("RebateAmts", "ItemCode=REBATE;ItemDescription=Rebate;SalesSubtotal=10;SalesTotal=11"),
            Elem("CommissionAmts", "ItemCode=COMMISSION;ItemDescription=Commission;SalesSubtotal=20;SalesTotal=22"))))
        Serve("payments/pay1.xml", Doc(Elem("Payment", "Invoiceno=INV-5001;CustomerCode=2002;CustomerName=Mary Jones;Date=2024-03-20;Subtotal=150;GST=15;Total=165;Type=EFTPOS;Location=Store 2;LocationCode=S2")))

        Using watcher As New DialogWatcher(), form = Integrate()
            Assert.Empty(watcher.Texts)
        End Using

        ' The cash file's invoice 777 is padded to eight characters, 00000777, under Cash Sale
        ' with card 0. The carrier's C-1 becomes 00000C-1 with CARR1 as both name and card, and
        ' its rebate and commission lines each give one row. INV-5001, already eight characters,
        ' stays as is under Name and Surname joined.
        Assert.Equal({"Cash Sale|00000777|16/03/2024|GADGET-1|33|0|HO", "CARR1|00000C-1|17/03/2024|COMMISSION|22|CARR1|HO", "CARR1|00000C-1|17/03/2024|REBATE|11|CARR1|HO",
                      "Mary Jones|INV-5001|15/03/2024|WIDGET-A|110|2002|S2", "Mary Jones|INV-5001|15/03/2024|WIDGET-B|55|2002|S2"},
                     Query("select CoLastName,InvoiceNumber,SaleDate,ItemNumber,IncTaxTotal,CardID,Job from Import_Item_Sales order by InvoiceNumber,ItemNumber"))
        ' Each customer card appears once, even where a sale has several lines.
        Assert.Equal({"0|Cash Sale", "2002|Mary Jones", "CARR1|CARR1"}, Query("select distinct CardID,CoLastName from Import_Customer_Cards order by CardID"))
        Assert.Equal({"S2|Store 2"}, Query("select JobNumber,JobName from Import_Jobs"))
        Assert.Equal({"Mary Jones|11120|INV-5001|20/03/2024|165|2002"}, Query("select CoLastName,DepositAccount,InvoiceNumber,ReceiptDate,AmountApplied,CardID from Import_Receive_Payments"))
        ' The cash sale totals 33 and the carrier sale 11 + 22 = 33, both still open. The
        ' company's INV-4001 is untouched at 220, and INV-5001's 110 + 55 = 165 is closed by the
        ' 165 payment.
        Assert.Equal({"00000777|33|33|O", "00000C-1|33|33|O", "INV-4001|220|220|O", "INV-5001|165|0|C"}, Query("select InvoiceNumber,TotalAmount,OutstandingBalance,InvoiceStatusID from Sales order by InvoiceNumber"))
        AssertAudited("Sales/s1.xml", "Sales/SALES_CASH_1.xml", "Sales/SALES_CARRIER_1.xml", "Payments/pay1.xml")
    End Sub

    <Fact>
    Public Sub SalesKeepTheBalanceDueDayOfTheirTerms()
        ' Query also runs this update: Fill executes it, and the empty result is dropped.
        Query("update Terms set ImportPaymentIsDue=3, BalanceDueDays=15 where TermsID=1")
        Serve("sales/s1.xml", Doc(Elem("Invoice", "Invoiceno=INV-5001;CustomerCode=1001;OrderNo=;SaleDate=2024-03-15;SaleLocation=Head Office;SaleLocationCode=HO",
            Elem("Customer", "CoName=Smith Hardware;Name=;Surname="),
            Elem("InvoiceAmts", "ItemCode=WIDGET-A;ItemDescription=Widget A;SalesSubtotal=100;SalesTotal=110"))))
        Serve("sales/SALES_CASH_1.xml", Doc(Elem("Invoice", "Invoiceno=777;CustomerCode=0;OrderNo=;SaleDate=2024-03-16;SaleLocation=Head Office;SaleLocationCode=HO",
            Elem("Customer", "CoName=;Name=;Surname="),
            Elem("InvoiceAmts", "ItemCode=GADGET-1;ItemDescription=Gadget;SalesSubtotal=30;SalesTotal=33"))))
        Serve("sales/SALES_CARRIER_1.xml", Doc(Elem("Invoice", "Invoiceno=C-1;CustomerCode=CARR1;SaleDate=2024-03-17;SaleLocation=Head Office;SaleLocationCode=HO",
            Elem("CommissionAmts", "ItemCode=COMMISSION;ItemDescription=Commission;SalesSubtotal=20;SalesTotal=22"))))

        Using watcher As New DialogWatcher(), form = Integrate()
            Assert.Empty(watcher.Texts)
        End Using

        ' With the terms set to 15 balance due days, every kind of sale, cash and carrier
        ' included, carries 15.
        Assert.Equal({"00000777|15", "00000C-1|15", "INV-5001|15"}, Query("select InvoiceNumber,BalanceDueDays from Import_Item_Sales order by InvoiceNumber"))
    End Sub

    <Fact>
    Public Sub CashSaleNumbered10101IsLeftOutAndTheOthersLand()
        Dim customer = Elem("Customer", "CoName=;Name=;Surname=")
        Dim line = Elem("InvoiceAmts", "ItemCode=GADGET-1;ItemDescription=Gadget;SalesSubtotal=30;SalesTotal=33")
        Serve("sales/SALES_CASH_1.xml", Doc(
            Elem("Invoice", "Invoiceno=777;CustomerCode=0;OrderNo=;SaleDate=2024-03-16;SaleLocation=Head Office;SaleLocationCode=HO", customer, line),
            Elem("Invoice", "Invoiceno=10101;CustomerCode=0;OrderNo=;SaleDate=2024-03-16;SaleLocation=Head Office;SaleLocationCode=HO", customer, line),
            Elem("Invoice", "Invoiceno=778;CustomerCode=0;OrderNo=;SaleDate=2024-03-16;SaleLocation=Head Office;SaleLocationCode=HO", customer, line)))

        Using watcher As New DialogWatcher(), form = Integrate()
            Assert.Empty(watcher.Texts)
        End Using

        ' The 10101 invoice is left out without a dialog, and the file still moves to Audit.
        Assert.Equal({"00000777", "00000778"}, Query("select InvoiceNumber from Import_Item_Sales order by InvoiceNumber"))
        AssertAudited("Sales/SALES_CASH_1.xml")
    End Sub

    <Fact>
    Public Sub CarrierRebatesWithoutItemCodeOrBelowZeroLand()
        Serve("sales/SALES_CARRIER_1.xml", Doc(
            Elem("Invoice", "Invoiceno=C-1;CustomerCode=CARR1;SaleDate=2024-03-17;SaleLocation=Head Office;SaleLocationCode=HO",
                 Elem("RebateAmts", "ItemCode=;ItemDescription=Rebate;SalesSubtotal=10;SalesTotal=11")),
            Elem("Invoice", "Invoiceno=C-2;CustomerCode=CARR1;SaleDate=2024-03-17;SaleLocation=Head Office;SaleLocationCode=HO",
                 Elem("RebateAmts", "ItemCode=REBATE;ItemDescription=Rebate back;SalesSubtotal=-10;SalesTotal=-11"))))

        Using watcher As New DialogWatcher(), form = Integrate()
            Assert.Empty(watcher.Texts)
        End Using

        ' A rebate with no item code imports as item MISC; a negative rebate keeps its code and
        ' imports as quantity -1 with total -11.
        Assert.Equal({"00000C-1|MISC|1|11", "00000C-2|REBATE|-1|-11"}, Query("select InvoiceNumber,ItemNumber,Quantity,IncTaxTotal from Import_Item_Sales order by InvoiceNumber"))
        AssertAudited("Sales/SALES_CARRIER_1.xml")
    End Sub

    <Fact>
    Public Sub MissingItemStopsTheFileWithItsMessage()
        Serve("sales/s1.xml", Doc(Elem("Invoice", "Invoiceno=INV-5001;CustomerCode=1001;OrderNo=;SaleDate=2024-03-15;SaleLocation=Head Office;SaleLocationCode=HO",
            Elem("Customer", "CoName=Smith Hardware;Name=;Surname="),
            Elem("InvoiceAmts", "ItemCode=NOPE;ItemDescription=Nope;SalesSubtotal=10;SalesTotal=11"))))

        Using watcher As New DialogWatcher(), form = Integrate()
            ' The missing code is named in brackets in the one dialog shown.
            Assert.Equal({"[NOPE], Item(s) not found in MYOB Items List, Please enter the item(s) in to Myob."}, watcher.Texts)
        End Using

        ' Nothing of the sale is imported, and the file stays in the local Sales folder.
        Assert.Empty(Query("select * from Import_Item_Sales"))
        Assert.True(File.Exists(Path.Combine(_folder, "Sales", "s1.xml")))
    End Sub

    ''' <summary>
    ''' Of two invoices, the second is dated in a locked period, and error 10001 rolls back the
    ''' whole batch: neither lands, Sales keeps only INV-4001 and the file stays. The SQL Tester
    ''' then shows the statements sent, and running the last one alone repeats the error.
    ''' </summary>
    <Fact>
    Public Sub LockedSaleRollsBackTheBatchAndShowsInSqlTester()
        Dim customer = Elem("Customer", "CoName=Smith Hardware;Name=;Surname=")
        Serve("sales/s1.xml", Doc(
            Elem("Invoice", "Invoiceno=INV-5001;CustomerCode=1001;OrderNo=;SaleDate=2024-03-15;SaleLocation=Head Office;SaleLocationCode=HO", customer,
                 Elem("InvoiceAmts", "ItemCode=WIDGET-A;ItemDescription=Widget A;SalesSubtotal=100;SalesTotal=110")),
            Elem("Invoice", "Invoiceno=INV-5002;CustomerCode=1001;OrderNo=;SaleDate=2023-12-01;SaleLocation=Head Office;SaleLocationCode=HO", customer,
                 Elem("InvoiceAmts", "ItemCode=WIDGET-B;ItemDescription=Widget B;SalesSubtotal=50;SalesTotal=55"))))

        Using watcher As New DialogWatcher(DialogResult.No), form = Integrate()
            Assert.Equal({"Integration Failed. Do you want to send Error Report to ValsaVex? "}, watcher.Texts)
            Assert.Contains("Error: 10001 The sale is dated in a locked period.", form.txtStatusBox.Text)
            Assert.Empty(Query("select * from Import_Item_Sales"))
            Assert.Equal({"INV-4001"}, Query("select InvoiceNumber from Sales"))
            Assert.True(File.Exists(Path.Combine(_folder, "Sales", "s1.xml")))

            ' Tools > SQL Tester: the failing SQL, its Insert message, and a query in the grid.
            CallPrivate(form, "SQLTesterToolStripMenuItem_Click", form, EventArgs.Empty)
            Using tester = Application.OpenForms.OfType(Of SQLTester)().Single()
                ' LastIndexOf finds the last INSERT in the box, the one that failed, whose date
                ' appears as day/month/year; with no INSERT, -1 would make Substring throw.
                Dim failing = tester.txtSql.Text.LastIndexOf("INSERT")
                Assert.Contains("'INV-5002','01/12/2023'", tester.txtSql.Text.Substring(failing))
                tester.txtSql.Text = tester.txtSql.Text.Substring(failing)
                CallPrivate(tester, "btnInsert_Click", tester, EventArgs.Empty)
                ' The newest dialog is the insert error, recorded after the earlier question.
                Assert.Equal("Error: 10001 The sale is dated in a locked period.", watcher.Texts.Last())
                tester.txtSql.Text = "select ItemNumber from Items where ItemIsInventoried='Y'"
                CallPrivate(tester, "btnQuery_Click", tester, EventArgs.Empty)
                ' The grid's DataSource is a DataTable, and a new company has three inventoried
                ' items.
                Assert.Equal(3, CType(tester.DataGridView1.DataSource, DataTable).Rows.Count)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub IntegrateRefusesWhileMyobRuns()
        Dim myob = Path.Combine(_folder, "MyobExe")
        File.Copy("/bin/sleep", myob)
        ' A copy of /bin/sleep named MyobExe runs for 60 seconds, so a process of that name exists
        ' while Integrate is clicked. The click writes only the close-software message and returns
        ' with Integrate enabled.
        Dim running = Process.Start(myob, "60")
        Try
            Using form As New Download()
                form.Show()
                CallPrivate(form, "Integrate_Click", form, EventArgs.Empty)
                Assert.Equal("Please make sure everyone has closed out your accounting software and try again." & vbCrLf, form.txtStatusBox.Text)
                Assert.True(form.btnIntegrate.Enabled)
            End Using
        Finally
            StopProcess(running)
        End Try
    End Sub

    ''' <summary>
    ''' Each path is relative to _folder: for Sales/s1.xml, Sales/Audit/s1.xml must exist and
    ''' Sales/s1.xml must be gone.
    ''' </summary>
    Private Sub AssertAudited(ParamArray files As String())
        For Each f In files
            Dim local = Path.Combine(_folder, Path.GetDirectoryName(f))
            Assert.True(File.Exists(Path.Combine(local, "Audit", Path.GetFileName(f))), f & " not in Audit")
            Assert.False(File.Exists(Path.Combine(_folder, f)), f & " left in place")
        Next
    End Sub

    ''' <summary>Puts a file where the ValsaVex stand-in serves it (folder/name under its root).</summary>
    Private Sub Serve(ByVal name As String, ByVal text As String)
        ' The folder part of name is the service folder the download asks for, and the file part
        ' is the name the service reports.
        Dim file = Path.Combine(_folder, "server", name)
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        IO.File.WriteAllText(file, text)
    End Sub

    ''' <summary>Runs Integrate's worker (DownloadFiles) on the test thread against the served files.</summary>
    Private Function Integrate() As Download
        ' The service runs only while DownloadFiles runs and is stopped in Finally even if it
        ' throws; the caller owns and disposes the returned form.
        Dim service = StartFileService(Path.Combine(_folder, "server"), "demo", "demo")
        Try
            Dim form As New Download()
            form.Show()
            CallPrivate(form, "DownloadFiles")
            Return form
        Finally
            StopProcess(service)
        End Try
    End Function

    ''' <summary>An XML file of the given records.</summary>
    Private Shared Function Doc(ParamArray records As String()) As String
        Return "<valsavex>" & String.Concat(records) & "</valsavex>"
    End Function

    ''' <summary>Element name holding the fields "A=1;B=2" as &lt;A&gt;1&lt;/A&gt;&lt;B&gt;2&lt;/B&gt;, then the child elements.</summary>
    Private Shared Function Elem(ByVal name As String, ByVal fields As String, ParamArray children As String()) As String
        ' Each field keeps kv(1), the text between its first and any second "=", so values must
        ' not contain "=", ";" or markup. An empty value gives an empty element: Elem("Customer",
        ' "CoName=;Name=Mary") yields <Customer><CoName></CoName><Name>Mary</Name></Customer>.
        Dim tags = fields.Split(";"c).Select(Function(f) f.Split("="c)).Select(Function(kv) "<" & kv(0) & ">" & kv(1) & "</" & kv(0) & ">")
        Return "<" & name & ">" & String.Concat(tags) & String.Concat(children) & "</" & name & ">"
    End Function

    ''' <summary>The rows of a query on the company file, each as its values joined with "|".</summary>
    Private Function Query(ByVal sql As String) As String()
        ' Fill opens and closes the connection itself. Joining ItemArray with "|" turns DBNull
        ' into an empty string, as in "|||GADGET-1". Rows come in the driver's order unless the
        ' SQL orders them.
        Dim table As New DataTable
        Using conn As New OdbcConnection("Driver={MYOB ODBC};Database=" & _company)
            Call New OdbcDataAdapter(sql, conn).Fill(table)
        End Using
        Return table.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray()
    End Function

End Class
