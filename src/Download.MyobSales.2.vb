' Turns exported sales XML (valsavex/Invoice elements, each with InvoiceAmts lines) into INSERT
' statements for the Import_Item_Sales table, one statement per invoice, and hands the whole set
' to InsertMyob. Both import functions follow the same order. They load the file and move it at
' once if it has no invoices. Next they look up every line's item number and pass the distinct
' unknown ones to CheckException. Then they build the statements, and only after InsertMyob
' returns True do they call MoveFile. ImportStep2_Sales posts each row under the customer's own
' name and order number, while ImportStep2_SalesCash posts every row under paramCashSale with an
' empty order number. Both read item, terms and customer rows through SelectMyob and
' InsertSaleCustomer, and both rely on the form's settings such as paramMiscStock, multiLocation
' and strMyobDateFormat.
Imports System.Xml
Imports System.Text
Imports WindowsApplication1.DBClass
Imports WindowsApplication1.InvoicePost
Partial Public Class Download
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Imports account sales from one XML file. It returns True once the statements are inserted
    ''' and the file moved, or when the file has no invoices, and False if InsertMyob reports
    ''' failure; any error is rethrown wrapped in an exception naming the file.
    ''' </summary>
    Public Function ImportStep2_Sales(ByVal filename As String) As Boolean
        Dim myobstmts As New List(Of String)
        ' Tracks whether the next value row is the first in the current invoice's statement, so a
        ' comma goes only between rows; it is reset after every invoice.
        Dim blnFirst As Boolean = True
        Try
            Dim xmlDoc As New XmlDocument()
            xmlDoc.Load(filename)

            ' An export with no Invoice elements is moved as processed and counted as success, so
            ' it is not picked up again.
            If xmlDoc.SelectNodes("/valsavex/Invoice").Count() = 0 Then
                MoveFile(filename)
                Return (True)
            End If

            Dim strsql As New StringBuilder
            Dim xmlNodeList As XmlNodeList

            Dim xmlnodeInvoice As XmlNode
            Dim xmlnodeInvoices As XmlNodeList = xmlDoc.SelectNodes("/valsavex/Invoice")
            Dim missingItemList As New ArrayList
            Dim itemno As String
            Dim rs As DataTable

            ' This first pass only validates: every line's item number is looked up before any SQL
            ' is built, so all unknown items in the file can be reported together.
            For Each xmlnodeInvoice In xmlnodeInvoices
                xmlNodeList = xmlnodeInvoice.SelectNodes("InvoiceAmts")

                For Each invoicenode As XmlNode In xmlNodeList
                    ' A line with no ItemCode element, or with empty text, falls back to the
                    ' miscellaneous stock item. The same "&  " to "& " collapse is applied in the
                    ' second pass, so both passes look up identical numbers.
                    itemno = Me.paramMiscStock
                    If invoicenode.SelectNodes("ItemCode").Count > 0 Then
                        If Not invoicenode.SelectSingleNode("ItemCode").InnerText = String.Empty Then
                            itemno = invoicenode.SelectSingleNode("ItemCode").InnerText.Replace("&  ", "& ")
                        Else
                            itemno = Me.paramMiscStock
                        End If
                    Else
                        itemno = Me.paramMiscStock
                    End If

                    rs = SelectMyob("SELECT * FROM ITEMS where ItemNumber = '" & EscapeSql(itemno) & "'")
                    If rs.Rows.Count = 0 Then
                        ' The list keeps each missing number once; for example, three lines of an
                        ' unknown "ABC" add it a single time.
                        If Not missingItemList.Contains(itemno) Then
                            missingItemList.Add(itemno)
                        End If
                    End If
                Next
            Next
            ' Receives the distinct unknown item numbers, possibly an empty list, before any
            ' statement is built.
            CheckException(missingItemList)

            ' The second pass builds one multi-row INSERT per invoice; an invoice with no
            ' InvoiceAmts lines adds no statement.
            For Each xmlnodeInvoice In xmlnodeInvoices
                xmlNodeList = xmlnodeInvoice.SelectNodes("InvoiceAmts")
                If xmlNodeList.Count > 0 Then
                    ' The Location column appears only when multiLocation is set, and each value
                    ' row appends a Location value under the same test, so the column and value
                    ' counts stay equal.
                    strsql.AppendLine("INSERT INTO Import_Item_Sales (CoLastName,InvoiceNumber,SaleDate,CustomersNumber,ItemNumber,Quantity,Description,TaxCode,ExTaxPrice,IncTaxPrice,Discount,ExTaxTotal,IncTaxTotal,Memo,GSTAmount,CardID,RecordID,FreightTaxCode,FreightExTaxAmount,FreightIncTaxAmount," + IIf(Me.multiLocation, "Location,", "") + "PaymentIsDue,SaleStatus,DeliveryStatus,PercentDiscount,DiscountDays,BalanceDueDays,Job,FreightNonGSTLCTAmount,FreightGSTAmount,FreightLCTAmount,PercentMonthlyCharge,AmountPaid)")

                    ' This opening parenthesis wraps all of the invoice's value rows and is closed
                    ' after the loop, giving VALUES ((...),(...)).
                    strsql.Append("VALUES (")

                    For Each xmlNode As XmlNode In xmlNodeList

                        If blnFirst Then
                            blnFirst = False
                        Else
                            strsql.Append(",")
                        End If

                        ' Invoice-level fields and the customer and terms lookups below are read
                        ' again for each line, so every row of an invoice carries the same
                        ' customer, date, order number and terms.
                        Dim Cardid As String = xmlnodeInvoice.SelectSingleNode("CustomerCode").InnerText
                        Dim custlast As String = xmlnodeInvoice.SelectSingleNode("Customer/CoName").InnerText
                        Dim custfirst As String = xmlnodeInvoice.SelectSingleNode("Customer/Name").InnerText
                        Dim custlast2 As String = xmlnodeInvoice.SelectSingleNode("Customer/Surname").InnerText

                        Dim invoiceno As String = xmlnodeInvoice.SelectSingleNode("Invoiceno").InnerText
                        Dim invoicedate As String = xmlnodeInvoice.SelectSingleNode("SaleDate").InnerText
                        Dim ordernumber As String = xmlnodeInvoice.SelectSingleNode("OrderNo").InnerText
                        Dim itemnumber As String = Me.paramMiscStock
                        ' Unlike the first pass, an empty ItemCode keeps the empty string here;
                        ' the else branch further down then writes the miscellaneous stock item.
                        If (xmlNode.SelectNodes("ItemCode").Count > 0) Then
                            itemnumber = xmlNode.SelectSingleNode("ItemCode").InnerText.Replace("&  ", "& ")
                        End If

                        Dim itemPrice As String = xmlNode.SelectSingleNode("SalesTotal").InnerText
                        Dim desc As Object = xmlNode.SelectSingleNode("ItemDescription").InnerText
                        Dim extaxprice As Object = xmlNode.SelectSingleNode("SalesSubtotal").InnerText
                        Dim inctaxprice As Object = xmlNode.SelectSingleNode("SalesTotal").InnerText

                        ' Prices arrive as text and are compared and converted late-bound; the
                        ' stored unit prices are made positive while the sign moves into the
                        ' quantity below.
                        If extaxprice < 0 Then extaxprice = CDbl(extaxprice) * -1
                        If inctaxprice < 0 Then inctaxprice = CDbl(inctaxprice) * -1

                        Dim job As String = xmlnodeInvoice.SelectSingleNode("SaleLocationCode").InnerText
                        Dim branchname As String = xmlnodeInvoice.SelectSingleNode("SaleLocation").InnerText

                        strsql.Append("('")
                        Dim Lastname As String
                        ' The company name is used when present; otherwise first name and surname
                        ' are joined, so an empty CoName with Name "Jo" and Surname "Lee" gives
                        ' "Jo Lee".
                        If custlast <> "" Then
                            Lastname = custlast
                        Else
                            Lastname = custfirst & " " & custlast2
                        End If

                        ' InsertSaleCustomer receives both a lookup on CARDIDENTIFICATION and an
                        ' insert into Import_Customer_Cards with fixed default terms. The first
                        ' row of the table it returns supplies TermsId and CardRecordId for the
                        ' value row.
                        Dim rsdefault As DataTable = InsertSaleCustomer("select * from customers where CARDIDENTIFICATION='" & EscapeSql(Cardid) & "'", "insert into Import_Customer_Cards (CardId,CoLastName,PaymentIsDue,DiscountDays,BalanceDueDays,PercentDiscount,PercentMonthlyCharge,TaxCode,UseCustomersTaxCode,InvoiceDelivery)values ('" & EscapeSql(Cardid) & "','" & EscapeSql(Lastname) & "','3','1','1','0','0','GST','Y','P')")
                        ' This miscellaneous stock row is what the tax code and inventoried check
                        ' use when the line's item number is empty.
                        Dim rs2 As DataTable = SelectMyob("select * from Items where ItemNumber='" & Me.paramMiscStock & "'")

                        Dim rsterms As DataTable
                        ' A customer with no TermsId falls back to paramDefaultTerms; the terms
                        ' row then drives the payment, discount and balance-due columns.
                        If rsdefault.Rows(0).Item("TermsId").ToString = "" Then
                            rsterms = SelectMyob("select * from Terms where TermsId='" & Me.paramDefaultTerms.ToString & "'")
                        Else
                            rsterms = SelectMyob("select * from Terms where TermsId='" & rsdefault.Rows(0).Item("TermsId").ToString & "'")
                        End If

                        strsql.Append(EscapeSql(Lastname))
                        strsql.Append("','")

                        invoiceno = ReFormatInvoiceNo(invoiceno)
                        strsql.Append(EscapeSql(invoiceno))
                        strsql.Append("','")
                        ' The sale date text is parsed by CDate under the current culture and
                        ' rewritten in strMyobDateFormat.
                        strsql.Append(CDate(invoicedate).ToString(Me.strMyobDateFormat))
                        strsql.Append("','")
                        strsql.Append(EscapeSql(ordernumber))
                        strsql.Append("','")
                        If itemnumber <> "" Then
                            ' Item numbers were checked in the first pass, but the row is fetched
                            ' again because its SellTaxCodeID and ItemIsInventoried are needed
                            ' below.
                            rs2 = SelectMyob("select * from Items where ItemNumber='" + EscapeSql(itemnumber) + "'")
                            If rs2.Rows.Count = 0 Then
                                Throw New InformationException(" " & itemnumber & "  Item not found in MYOB Items List, Please enter the item in to Myob.")
                            End If
                            strsql.Append(EscapeSql(itemnumber))
                        Else
                            If rs2.Rows.Count = 0 Then
                                Throw New InformationException(Me.paramMiscStock & " Item not found in MYOB Items List, Please enter the item in to Myob.")
                            End If
                            strsql.Append(Me.paramMiscStock)
                        End If
                        strsql.Append("','")
                        Dim qty As Integer = 0
                        ' A positive SalesTotal gives quantity 1, and anything else, zero
                        ' included, gives -1. For example, SalesTotal -110 and SalesSubtotal -100
                        ' store ExTaxPrice 100, IncTaxPrice 110, quantity -1, ExTaxTotal -100,
                        ' IncTaxTotal -110 and GSTAmount -10.
                        qty = IIf(itemPrice > 0, 1, -1)
                        strsql.Append(qty.ToString)
                        strsql.Append("','")
                        strsql.Append(EscapeSql(desc))
                        strsql.Append("','")
                        Dim taxcode As Object = Me.GetTaxCode(rs2.Rows(0).Item("SellTaxCodeID").ToString) 'For items; where each item has  a defined tax code; also for misc items. 
                        strsql.Append(taxcode)
                        strsql.Append("','")
                        strsql.Append(extaxprice.ToString)
                        strsql.Append("','")
                        strsql.Append(inctaxprice.ToString)
                        strsql.Append("','")
                        ' The Discount column is always written as 0.
                        strsql.Append("0','")
                        strsql.Append((CDbl(extaxprice) * qty).ToString)
                        strsql.Append("','")
                        strsql.Append((CDbl(inctaxprice) * qty).ToString)
                        strsql.Append("','")
                        strsql.Append("Sale " & EscapeSql(custfirst))
                        strsql.Append("','")
                        ' GSTAmount is the difference of the two totals, so it carries the same
                        ' sign as the quantity.
                        strsql.Append((CDbl(inctaxprice) * qty - CDbl(extaxprice) * qty).ToString)
                        strsql.Append("','")
                        strsql.Append(EscapeSql(Cardid))
                        strsql.Append("','")
                        ' RecordID comes from the customer row returned by InsertSaleCustomer, not
                        ' from the XML.
                        strsql.Append(rsdefault.Rows(0).Item("CardRecordId").ToString)
                        strsql.Append("','")
                        ' The item's tax code is written a second time as FreightTaxCode.
                        strsql.Append(taxcode)
                        strsql.Append("','")
                        ' FreightExTaxAmount and FreightIncTaxAmount are both written as 0.
                        strsql.Append("0")
                        strsql.Append("','")
                        strsql.Append("0")
                        strsql.Append("','")
                        If Me.multiLocation = True Then
                            ' Only inventoried items get paramLocation; other items get an empty
                            ' Location value, which still fills the column added to the header.
                            If rs2.Rows(0).Item("ItemIsInventoried").ToString = "Y" Then
                                strsql.Append(Me.paramLocation)
                                strsql.Append("','")
                            Else
                                strsql.Append("','")
                            End If
                        End If

                        strsql.Append(rsterms.Rows(0).Item("ImportPaymentIsDue").ToString)
                        strsql.Append("','")
                        strsql.Append("I','")
                        strsql.Append("A','")
                        strsql.Append(rsterms.Rows(0).Item("EarlyPaymentDiscountPercent").ToString)
                        strsql.Append("','")
                        'For end of current month if discount days is zero and import payment is due =5 or 3
                        If CDbl(rsterms.Rows(0).Item("DiscountDays").ToString) = 0 And (CDbl(rsterms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString) = 5 Or CDbl(rsterms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString) = 3) Then
                            strsql.Append(rsterms.Rows(0).Item("DiscountDate").ToString)
                            strsql.Append("','")
                        Else
                            strsql.Append("1','")
                        End If
                        ' BalanceDueDays is taken from the terms only when payment-is-due is 3 or
                        ' 5 and the field is set, with "EOM" written as 28; otherwise the value is
                        ' 1. For example, "30" with payment-is-due 5 gives 30, and "30" with
                        ' payment-is-due 2 gives 1.
                        If rsterms.Rows(0).Item("BalanceDueDays").ToString <> "" And (rsterms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString = "3" Or rsterms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString = "5") Then
                            If rsterms.Rows(0).Item("BalanceDueDays").ToString = "EOM" Then
                                strsql.Append("28")
                            ElseIf rsterms.Rows(0).Item("BalanceDueDays").ToString = "" Then
                                strsql.Append("1")
                            Else
                                strsql.Append(rsterms.Rows(0).Item("BalanceDueDays").ToString)
                            End If
                        Else
                            strsql.Append("1")
                        End If
                        strsql.Append("','")
                        strsql.Append(EscapeSql(job))
                        strsql.Append("','")
                        ' InsertJob is called for every line with the location code and name, so
                        ' an invoice with four lines calls it four times for the same job.
                        InsertJob(job, branchname)
                        ' The remaining freight, monthly charge and amount paid columns are fixed
                        ' at 0, and the closing parenthesis ends this value row.
                        strsql.Append("0','") 'FreightNonGSTLCTAmount
                        strsql.Append("0','") 'FreightGSTAmount
                        strsql.Append("0','") 'FreightLCTAmount
                        strsql.Append("0','") 'PercentMonthlyCharge
                        strsql.Append("0')") 'AmountPaid
                    Next
                    ' Closes the wrapper parenthesis opened after VALUES.
                    strsql.Append(")")
                    myobstmts.Add(strsql.ToString)
                End If
                ' A fresh builder and a reset flag keep each invoice's statement separate.
                strsql = New StringBuilder
                blnFirst = True
            Next

            ' All statements for the file go to InsertMyob in one call; the file is moved only
            ' when it returns True, so a failed insert leaves it in place.
            If InsertMyob(myobstmts) Then
                MoveFile(filename)
                Return (True)
            Else
                Return False
            End If
        Catch ex As Exception
            ' The full exception text goes to the status display, then the error is rethrown with
            ' the file name, so the caller stops and the file is not moved.
            UpdateStatusMessage(ex.ToString)
            Throw New Exception("Error Occurred during processing of file " & filename, ex)
        End Try

    End Function

    ''' <summary>
    ''' Imports cash sales from one XML file in the same two passes as ImportStep2_Sales, but looks
    ''' up customer and terms data once per invoice and posts every row under paramCashSale.
    ''' </summary>
    Public Function ImportStep2_SalesCash(ByVal filename As String) As Boolean
        Dim myobstmts As New List(Of String)
        Try
            Dim xmlDoc As New XmlDocument()
            xmlDoc.Load(filename)
            ' As in the account-sale import, a file with no invoices is still filed away as done.
            If xmlDoc.SelectNodes("/valsavex/Invoice").Count() = 0 Then
                MoveFile(filename)
                Return True
            End If
            Dim xmlNodeList As XmlNodeList

            Dim xmlnodeInvoice As XmlNode
            Dim xmlnodeInvoices As XmlNodeList = xmlDoc.SelectNodes("/valsavex/Invoice")
            Dim missingItemList As New ArrayList
            Dim itemno As String
            Dim rs As DataTable
            ' The same validation pass as the account import, run before any statement is built.
            For Each xmlnodeInvoice In xmlnodeInvoices
                xmlNodeList = xmlnodeInvoice.SelectNodes("InvoiceAmts")
                For Each invoicenode As XmlNode In xmlNodeList
                    itemno = Me.paramMiscStock
                    If invoicenode.SelectNodes("ItemCode").Count > 0 Then
                        ' The emptiness test uses the collapsed text, the same value that is then
                        ' looked up.
                        If Not invoicenode.SelectSingleNode("ItemCode").InnerText.Replace("&  ", "& ") = String.Empty Then
                            itemno = invoicenode.SelectSingleNode("ItemCode").InnerText.Replace("&  ", "& ")

                        Else
                            itemno = Me.paramMiscStock
                        End If
                    Else
                        itemno = Me.paramMiscStock
                    End If
                    rs = SelectMyob("SELECT * FROM ITEMS where ItemNumber = '" & EscapeSql(itemno) & "'")
                    If rs.Rows.Count = 0 Then
                        If Not missingItemList.Contains(itemno) Then
                            missingItemList.Add(itemno)
                        End If
                    End If
                Next
            Next
            CheckException(missingItemList)

            For Each xmlnodeInvoice In xmlnodeInvoices
                ' Each invoice gets its own builder and comma flag, so nothing needs resetting at
                ' the end of the loop.
                Dim stItems As New StringBuilder
                If xmlnodeInvoice.SelectNodes("InvoiceAmts").Count = 0 Then Continue For
                stItems.AppendLine("INSERT INTO Import_Item_Sales (CoLastName,InvoiceNumber,SaleDate,CustomersNumber,ItemNumber,Quantity,Description,TaxCode,ExTaxPrice,IncTaxPrice,Discount,ExTaxTotal,IncTaxTotal,Memo,GSTAmount,CardID,RecordID,FreightTaxCode,FreightExTaxAmount,FreightIncTaxAmount," + IIf(Me.multiLocation, "Location,", "") + "PaymentIsDue,SaleStatus,DeliveryStatus,PercentDiscount,DiscountDays,BalanceDueDays,Job,FreightNonGSTLCTAmount,FreightGSTAmount,FreightLCTAmount,PercentMonthlyCharge,AmountPaid)")

                stItems.Append("VALUES (")

                Dim blnFirst As Boolean = True
                Dim invoiceno As String = xmlnodeInvoice.SelectSingleNode("Invoiceno").InnerText
                ' An invoice numbered 10101 is left out; the other invoices in the file go on.
                If invoiceno = "10101" Then Continue For
                invoiceno = ReFormatInvoiceNo(invoiceno)

                Dim Cardid As String = xmlnodeInvoice.SelectSingleNode("CustomerCode").InnerText
                Dim custlast As String = xmlnodeInvoice.SelectSingleNode("Customer/CoName").InnerText
                'Bug Id 221 Bug List 21/11/2017
                Dim invoicedate As String = xmlnodeInvoice.SelectSingleNode("SaleDate").InnerText
                Dim job As String = xmlnodeInvoice.SelectSingleNode("SaleLocationCode").InnerText
                Dim branchname As String = xmlnodeInvoice.SelectSingleNode("SaleLocation").InnerText

                ' The customer card inserted here is named paramCashSale rather than a customer
                ' name; its first returned row supplies TermsId and CardRecordId for all lines of
                ' this invoice.
                Dim rsdefault As DataTable = InsertSaleCustomer("select * from customers where CARDIDENTIFICATION='" & EscapeSql(Cardid) & "'", "insert into Import_Customer_Cards (CardId,CoLastName,PaymentIsDue,DiscountDays,BalanceDueDays,PercentDiscount,PercentMonthlyCharge,TaxCode,UseCustomersTaxCode,InvoiceDelivery)values ('" & EscapeSql(Cardid) & "','" & Me.paramCashSale & "','3','1','1','0','0','GST','Y','P')")
                Dim rs2 As DataTable = SelectMyob("select * from Items where ItemNumber='" & Me.paramMiscStock & "'")

                Dim rsterms As DataTable
                If rsdefault.Rows(0).Item("TermsId").ToString = "" Then
                    rsterms = SelectMyob("select * from Terms where TermsId='" & Me.paramDefaultTerms.ToString & "'")
                Else
                    rsterms = SelectMyob("select * from Terms where TermsId='" & rsdefault.Rows(0).Item("TermsId").ToString & "'")
                End If

                ' Lines are read after the invoice-level lookups, so those lookups run once per
                ' invoice however many lines it has.
                xmlNodeList = xmlnodeInvoice.SelectNodes("InvoiceAmts")

                For Each xmlNode As XmlNode In xmlNodeList

                    If blnFirst Then
                        blnFirst = False
                    Else
                        stItems.Append(",")
                    End If
                    Dim itemnumber As String = Me.paramMiscStock
                    If (xmlNode.SelectNodes("ItemCode").Count > 0) Then
                        itemnumber = xmlNode.SelectSingleNode("ItemCode").InnerText.Replace("&  ", "& ")
                    End If

                    Dim itemPrice As String = xmlNode.SelectSingleNode("SalesTotal").InnerText
                    Dim desc As Object = xmlNode.SelectSingleNode("ItemDescription").InnerText
                    Dim extaxprice As Object = xmlNode.SelectSingleNode("SalesSubtotal").InnerText
                    Dim inctaxprice As Object = xmlNode.SelectSingleNode("SalesTotal").InnerText

                    If extaxprice < 0 Then extaxprice = CDbl(extaxprice) * -1
                    If inctaxprice < 0 Then inctaxprice = CDbl(inctaxprice) * -1

                    stItems.Append("('")
                    ' Every row's CoLastName is paramCashSale and its OrderNo is left empty,
                    ' unlike the account import.
                    stItems.Append(Me.paramCashSale)
                    stItems.Append("','")
                    stItems.Append(EscapeSql(invoiceno))
                    stItems.Append("','")
                    stItems.Append(CDate(invoicedate).ToString(Me.strMyobDateFormat))
                    stItems.Append("','")
                    stItems.Append("") 'OrderNo
                    stItems.Append("','")
                    If itemnumber <> "" Then
                        rs2 = SelectMyob("select * from Items where ItemNumber='" + EscapeSql(itemnumber) + "'")
                        If rs2.Rows.Count = 0 Then
                            Throw New InformationException(itemnumber & " Item not found in MYOB Items List, Please enter the item in to Myob.")
                        End If
                        stItems.Append(EscapeSql(itemnumber))
                    Else
                        ' With an empty ItemCode, the miscellaneous stock row is fetched again and
                        ' the item is written as paramMiscStock.
                        rs2 = SelectMyob("select * from Items where ItemNumber='" & Me.paramMiscStock & "'")
                        If rs2.Rows.Count = 0 Then
                            Throw New InformationException(Me.paramMiscStock & " Item not found in MYOB Items List, Please enter the item in to Myob.")
                        End If
                        stItems.Append(Me.paramMiscStock)
                    End If
                    stItems.Append("','")
                    Dim qty As Integer = 0
                    ' The quantity sign follows SalesTotal as in the account import; for example,
                    ' SalesTotal 55 with SalesSubtotal 50 gives quantity 1, totals 50 and 55, and
                    ' GSTAmount 5.
                    qty = IIf(itemPrice > 0, 1, -1)
                    stItems.Append(qty.ToString)
                    stItems.Append("','")
                    stItems.Append(EscapeSql(desc))
                    stItems.Append("','")
                    Dim taxcode As Object = Me.GetTaxCode(rs2.Rows(0).Item("SellTaxCodeID").ToString) 'For items; where each item has  a defined tax code; also for misc items. 
                    stItems.Append(taxcode)
                    stItems.Append("','")
                    ' The object itself is appended, so the XML text is written unless it was
                    ' negated above, in which case the positive Double is written.
                    stItems.Append(extaxprice)
                    stItems.Append("','")
                    stItems.Append(inctaxprice)
                    stItems.Append("','")
                    stItems.Append("0','") 'discount entered in percent
                    stItems.Append((CDbl(extaxprice) * qty).ToString)
                    stItems.Append("','")
                    stItems.Append((CDbl(inctaxprice) * qty).ToString)
                    stItems.Append("','")
                    ' The memo uses the invoice's company name, not the first name used in the
                    ' account import.
                    stItems.Append("Sale " & EscapeSql(custlast))
                    stItems.Append("','")
                    stItems.Append((CDbl(inctaxprice) * qty - CDbl(extaxprice) * qty).ToString)
                    stItems.Append("','")
                    stItems.Append(EscapeSql(Cardid))
                    stItems.Append("','")
                    stItems.Append(rsdefault.Rows(0).Item("CardRecordId").ToString) 'Record ID
                    stItems.Append("','")
                    stItems.Append(taxcode)
                    stItems.Append("','")
                    stItems.Append("0")
                    stItems.Append("','")
                    stItems.Append("0")
                    stItems.Append("','")
                    ' The same Location rule as the account import, matching the optional header
                    ' column.
                    If Me.multiLocation = True Then
                        If rs2.Rows(0).Item("ItemIsInventoried").ToString = "Y" Then
                            stItems.Append(Me.paramLocation)
                            stItems.Append("','")
                        Else
                            stItems.Append("','")
                        End If
                    End If

                    stItems.Append(rsterms.Rows(0).Item("ImportPaymentIsDue").ToString)
                    stItems.Append("','")
                    stItems.Append("I','") '8. Sale Status
                    stItems.Append("A','") '15. Delivery Status  I,A
                    stItems.Append(rsterms.Rows(0).Item("EarlyPaymentDiscountPercent").ToString)
                    stItems.Append("','")
                    'For end of current month if discount days is zero and import payment is due =5 or 3
                    If CDbl(rsterms.Rows(0).Item("DiscountDays").ToString) = 0 And (CDbl(rsterms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString) = 5 Or CDbl(rsterms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString) = 3) Then
                        stItems.Append(rsterms.Rows(0).Item("DiscountDate").ToString)
                        stItems.Append("','")
                    Else
                        stItems.Append("1','")
                    End If
                    ' The same balance-due rule: "EOM" gives 28, a set value with payment-is-due 3
                    ' or 5 is copied, and every other case gives 1.
                    If rsterms.Rows(0).Item("BalanceDueDays").ToString <> "" And (rsterms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString = "3" Or rsterms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString = "5") Then
                        If rsterms.Rows(0).Item("BalanceDueDays").ToString = "EOM" Then
                            stItems.Append("28")
                        ElseIf rsterms.Rows(0).Item("BalanceDueDays").ToString = "" Then
                            stItems.Append("1")
                        Else
                            stItems.Append(rsterms.Rows(0).Item("BalanceDueDays").ToString)
                        End If
                    Else
                        stItems.Append("1")
                    End If
                    stItems.Append("','")
                    stItems.Append(EscapeSql(job))
                    stItems.Append("','")
                    ' InsertJob runs once per line here as well, with the invoice's location code
                    ' and name.
                    InsertJob(job, branchname)
                    stItems.Append("0','") 'FreightNonGSTLCTAmount
                    stItems.Append("0','") 'FreightGSTAmount
                    stItems.Append("0','") 'FreightLCTAmount
                    stItems.Append("0','") 'PercentMonthlyCharge
                    stItems.Append("0')") 'AmountPaid
                Next

                ' Closes the wrapper parenthesis and stores the finished statement for this
                ' invoice.
                stItems.Append(")")
                myobstmts.Add(stItems.ToString)
                stItems = Nothing
            Next
            ' When InsertMyob returns False, the If is skipped and the function ends returning the
            ' Boolean default False, leaving the file unmoved.
            If InsertMyob(myobstmts) Then
                MoveFile(filename)
                Return True
            End If
        Catch ex As Exception
            ' As in the account import, the error is shown and then rethrown with the file name.
            UpdateStatusMessage(ex.ToString)
            Throw New Exception("Error Occurred during processing of file " & filename, ex)
        End Try

    End Function
End Class
