Imports System.IO.File
Imports System.Xml
Imports System.Text
Imports System.Data.OleDb
Imports System.Reflection
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports System.Math
Imports System.IO


Partial Public Class Download
    Inherits System.Windows.Forms.Form

#Region "Import Sale Transaction to MYOB Invoice Carrier"
    ''' <summary>
    ''' Builds one multi-row INSERT into Import_Item_Sales per Invoice element and sends them all
    ''' together, after every invoice in the file has been built. Returns True when the file has no
    ''' invoices or when InsertMyob reports success; in both cases the file is moved. When
    ''' InsertMyob returns anything else, the result stays False and the file stays where it is.
    ''' </summary>
    Function ImportStep2_SalesCarrier(ByVal fileName As String) As Boolean

        ' Reused as the loop variable by both passes over salesnodes: first the item-code check,
        ' then the statement build.
        Dim salesnode As XmlNode
        Dim salesnodes As XmlNodeList
        Dim XmlDoc As XmlDocument

        ' Collects item codes that the first pass could not find. ArrayList.Contains compares with
        ' String.Equals, so the duplicate test is exact and case-sensitive. "ABC" and "abc" would
        ' both be recorded.
        Dim coll As ArrayList
        ' These are Object rather than String. CStr is applied each time one of them is put into
        ' SQL text, and coll stores them unconverted.
        Dim RebateItemCode, CommissionItemCode, AddDedItemCode As Object

        ' Used only for the row-count test in the first pass. The build pass does its own lookups
        ' into separate tables such as xRebate and xCommission.
        Dim addDedItems, rebateItems, commissionItems As DataTable

        ' Receives exactly one INSERT statement per invoice. The whole list goes to InsertMyob in
        ' a single call after the build loop ends.
        Dim MysqlAll As New Generic.List(Of String)
        ' Recreated for every invoice, so rows belonging to different invoices never share a
        ' statement.
        Dim mysqlInv As StringBuilder

        Dim card As String

        ' True until the first row of the current invoice is written. The first row appends the
        ' column list and "VALUES (". Each later row appends only a separating comma.
        Dim FirstItemFlag As Boolean
        Dim invNumber As String
        ' Holds the SalesTotal text of the section being processed. It becomes a Double only when
        ' the negation below applies. Arithmetic and comparisons on it rely on late-bound
        ' conversion.
        Dim totalSale As Object
        ' Filled from GetTaxCode for each row. The same value goes into both the TaxCode and
        ' FreightTaxCode columns.
        Dim taxCode As Object
        Dim location As String
        ' Read from SaleLocation. Its only use is as the second argument to InsertJob.
        Dim custCarrierCode As String
        Dim dateSale As String
        Dim itemnumber As Object
        ' Holds the Quantity of the row being built, +1 or -1. It also serves as the sign
        ' multiplier for the ExTaxTotal, IncTaxTotal and GSTAmount values.
        Dim countitem As Integer
        ' Looked up once per invoice, before any section is processed. Every row of that invoice
        ' reads its payment columns from the first row of this table.
        Dim retTerms As DataTable
        ' Shared by the AddDed section, the Bonus section and the fallback row. Each of them
        ' reloads it from the XML before use, so no value carries over between sections.
        Dim salesTotal As Object
        Dim salesCommissionTotal As Object
        Dim salesRebateTotal As Object

        ' The result stays False unless one of the two Return True statements is reached. An
        ' exception leaves the function through the rethrow, not by returning a value.
        ImportStep2_SalesCarrier = False
        ' Any exception is logged, then rethrown wrapped with the file name. This includes an
        ' InformationException for a missing item or bad terms, and a missing XML element. The
        ' file is then not moved, and no statement from this file reaches InsertMyob.
        Try
            ' Load reads the file from the given path. Malformed XML or an unreadable file throws
            ' here, is caught below, and the file stays where it is.
            XmlDoc = New XmlDocument
            XmlDoc.Load(fileName)

            ' A file with no Invoice elements is moved without any database lookup.
            If XmlDoc.SelectNodes("/valsavex/Invoice").Count = 0 Then
                MoveFile(fileName)
                Return True
            End If

            ' The same Invoice list is walked twice. The first walk only validates item codes and
            ' the second builds the SQL, so a missing rebate, commission or add/ded item stops the
            ' file before any statement is built.
            salesnodes = XmlDoc.SelectNodes("/valsavex/Invoice")
            coll = New ArrayList


            ' This first pass only checks that each item code exists. CheckException therefore
            ' receives every missing code in the file at once, instead of the import stopping at
            ' the first one. coll holds each missing code once, however many invoices use it.
            For Each salesnode In salesnodes
                ' When the invoice has its own top-level ItemCode element, that code is checked
                ' here in place of the section's code.
                If Not salesnode.SelectSingleNode("RebateAmts/ItemCode") Is Nothing AndAlso Not salesnode.SelectSingleNode("RebateAmts/ItemCode").InnerText Is Nothing Then
                    ' Turning "&  " into "& " lets a code exported with two spaces after an
                    ' ampersand match the stored item number.
                    RebateItemCode = salesnode.SelectSingleNode("RebateAmts/ItemCode").InnerText.Replace("&  ", "& ")
                    ' Only the rebate check substitutes paramMiscStock for an empty code. An empty
                    ' commission or add/ded code is looked up as empty text.
                    If RebateItemCode = "" Then RebateItemCode = paramMiscStock
                    ' SelectNodes("ItemCode") looks only at direct children of the Invoice
                    ' element, so an ItemCode nested inside a section does not trigger this
                    ' override.
                    If salesnode.SelectNodes("ItemCode").Count > 0 Then
                        RebateItemCode = salesnode.SelectSingleNode("ItemCode").InnerText.Replace("&  ", "& ")
                    End If
                    ' Quotes in the code are doubled before it is placed in the quoted literal.
                    ' The query only tells whether a matching item row exists; the row contents
                    ' are not read in this pass.
                    rebateItems = SelectMyob("SELECT * FROM ITEMS where ItemNumber = '" & CStr(RebateItemCode).Replace("'", "''") & "'")
                    ' Example: code "X" missing in two invoices. The first invoice adds "X" to
                    ' coll and the second finds it already there, so "X" is listed once.
                    If rebateItems.Rows.Count = 0 Then
                        If Not coll.Contains(RebateItemCode) Then
                            coll.Add(RebateItemCode)
                        End If
                    End If
                End If
                ' Same rule as the rebate check, except that an empty code keeps its empty value
                ' instead of becoming paramMiscStock.
                If Not salesnode.SelectSingleNode("CommissionAmts/ItemCode") Is Nothing AndAlso Not salesnode.SelectSingleNode("CommissionAmts/ItemCode").InnerText Is Nothing Then
                    CommissionItemCode = salesnode.SelectSingleNode("CommissionAmts/ItemCode").InnerText.Replace("&  ", "& ")
                    If salesnode.SelectNodes("ItemCode").Count > 0 Then
                        CommissionItemCode = salesnode.SelectSingleNode("ItemCode").InnerText.Replace("&  ", "& ")
                    End If
                    ' Each present section runs its own lookup. An invoice with all three sections
                    ' and an invoice-level ItemCode therefore looks up that same code three times.
                    commissionItems = SelectMyob("SELECT * FROM ITEMS where ItemNumber = '" & CStr(CommissionItemCode).Replace("'", "''") & "'")
                    If commissionItems.Rows.Count = 0 Then
                        If Not coll.Contains(CommissionItemCode) Then
                            coll.Add(CommissionItemCode)
                        End If
                    End If
                End If
                ' Add/ded check, built the same way as the commission check above.
                If Not salesnode.SelectSingleNode("AddDedAmts/ItemCode") Is Nothing AndAlso Not salesnode.SelectSingleNode("AddDedAmts/ItemCode").InnerText Is Nothing Then
                    AddDedItemCode = salesnode.SelectSingleNode("AddDedAmts/ItemCode").InnerText.Replace("&  ", "& ")
                    If salesnode.SelectNodes("ItemCode").Count > 0 Then
                        AddDedItemCode = salesnode.SelectSingleNode("ItemCode").InnerText.Replace("&  ", "& ")
                    End If
                    ' A failed lookup adds the code to coll only if it is not already there, as in
                    ' the two checks above.
                    addDedItems = SelectMyob("SELECT * FROM ITEMS where ItemNumber = '" & CStr(AddDedItemCode).Replace("'", "''") & "'")
                    If addDedItems.Rows.Count = 0 Then
                        If Not coll.Contains(AddDedItemCode) Then
                            coll.Add(AddDedItemCode)
                        End If
                    End If
                End If
            Next
            ' BonusAmts codes are not checked in the pass above. A missing bonus item is reported
            ' only by the exception thrown while its row is being built below.
            CheckException(coll)

            ' Build pass. Each invoice gives one statement with one to four rows from its
            ' sections, or one fallback row when it has no sections.
            For Each salesnode In salesnodes
                mysqlInv = New StringBuilder
                ' Every call below that starts with a dot appends to this invoice's builder.
                With mysqlInv

                    ' Reset for each invoice, so every statement starts with its own column list.
                    FirstItemFlag = True
                    ' CustomerCode, Invoiceno, SaleDate, SaleLocationCode and SaleLocation must
                    ' all be present. A missing element throws, and the whole file fails.
                    card = salesnode.SelectSingleNode("CustomerCode").InnerText
                    ' The reformatted number is used in every row and also in the status message
                    ' below.
                    invNumber = salesnode.SelectSingleNode("Invoiceno").InnerText
                    invNumber = ReFormatInvoiceNo(invNumber)
                    ' Kept as text. It is converted to a Date separately for each row written.
                    dateSale = salesnode.SelectSingleNode("SaleDate").InnerText

                    ' This value goes into the Job column of every row and is also the first
                    ' argument to InsertJob.
                    location = salesnode.SelectSingleNode("SaleLocationCode").InnerText
                    custCarrierCode = salesnode.SelectSingleNode("SaleLocation").InnerText

                    ' An empty CustomerCode is booked to "Unknown Carrier". That name is exactly
                    ' 15 characters, so it passes the length check below.
                    If card = "" Then

                        ' The message shows the reformatted invoice number, not the raw Invoiceno
                        ' text.
                        UpdateStatusMessage("There is no carrier assigned to the transaction " & invNumber & " in ValsaVex.  This transaction has been allocated to the 'Unknown Carrier' customer account")
                        card = "Unknown Carrier"
                    End If
                    ' Card IDs longer than 15 characters stop the whole file instead of being
                    ' shortened.
                    If card.Length > 15 Then
                        ' Thrown inside the Try, so the caller receives it wrapped in the generic
                        ' file error, and this message appears only in the status message and the
                        ' inner exception.
                        Throw New Exception(String.Format("CartID -'{0}' exceed the maximum (15) characters", card))
                    End If
                    ' Looks up the card and supplies an insert for a new card with fixed defaults:
                    ' PaymentIsDue 3, GST tax code, using the customer's tax code. Rows(0) is read
                    ' next, so this call must return at least one row.
                    Dim cust As DataTable = InsertSaleCustomer("select * from customers where CARDIDENTIFICATION='" & card.Replace("'", "''") & "'", "insert into Import_Customer_Cards (CardId,CoLastName,PaymentIsDue,DiscountDays,BalanceDueDays,PercentDiscount,PercentMonthlyCharge,TaxCode,UseCustomersTaxCode,InvoiceDelivery)values ('" & card.Replace("'", "''") & "','" & card.Replace("'", "''") & "','3','1','1','0','0','GST','Y','P')")

                    ' An empty TermsId on the customer card falls back to paramDefaultTerms.
                    If cust.Rows(0)("TermsId").ToString = "" Then
                        ' paramDefaultTerms is placed into the literal through ToString without
                        ' quote doubling.
                        retTerms = SelectMyob("select * from Terms where TermsId='" & paramDefaultTerms.ToString & "'")
                    Else
                        ' The card's own TermsId is used whenever it is not empty. A TermsId that
                        ' matches no Terms row is reported only when a row is being written.
                        retTerms = SelectMyob("select * from Terms where TermsId='" & cust.Rows(0)("TermsId").ToString & "'")
                    End If

                    ' Sections are handled in a fixed order: Rebate, Commission, AddDed, Bonus.
                    ' Each gives at most one row, and all rows share the invoice number, card,
                    ' date and job.
                    If salesnode.SelectNodes("RebateAmts").Count > 0 Then
                        ' Kept as XML text until the comparison below converts it. The Rebate
                        ' section must have both SalesSubtotal and SalesTotal, or the lookup
                        ' returns Nothing and reading InnerText throws.
                        salesRebateTotal = salesnode.SelectSingleNode("RebateAmts/SalesSubtotal").InnerText
                        ' totalSale is replaced by each section in turn, so it always holds the
                        ' current section's SalesTotal.
                        totalSale = salesnode.SelectSingleNode("RebateAmts/SalesTotal").InnerText

                        ' A section produces a row only when its SalesSubtotal is not zero (below
                        ' zero it is a credit line). The value is still XML text, so this
                        ' late-bound comparison converts it to a number, and empty or non-numeric
                        ' text throws here.
                        If salesRebateTotal <> 0 Then
                            ' Whichever section writes first opens the statement. If Rebate is
                            ' zero and Commission is not, Commission writes the column list.
                            If FirstItemFlag Then
                                ' The first row of an invoice writes the column list and opens
                                ' VALUES. Each later row only adds a comma before its own
                                ' parenthesised tuple. With two rows the text becomes "INSERT ...
                                ' VALUES (('...'),('...'))", and the outer parenthesis is closed
                                ' by the Append(")") after all sections. Values are positional,
                                ' matching the column list in order. A column added or moved here
                                ' has to be added at the same place in all five row blocks, and
                                ' the Location column exists only when multiLocation is set.
                                .AppendLine("INSERT INTO Import_Item_Sales (CoLastName,InvoiceNumber,SaleDate,CustomersNumber,ItemNumber,Quantity,Description,TaxCode,ExTaxPrice,IncTaxPrice,Discount,ExTaxTotal,IncTaxTotal,Memo,GSTAmount,CardID,FreightTaxCode,FreightExTaxAmount,FreightIncTaxAmount," + IIf(multiLocation, "Location,", "") + "PaymentIsDue,SaleStatus,DeliveryStatus,PercentDiscount,DiscountDays,BalanceDueDays,Job,FreightNonGSTLCTAmount,FreightGSTAmount,FreightLCTAmount,PercentMonthlyCharge,AmountPaid)")
                                ' Opens the outer parenthesis that the final Append(")") after all
                                ' sections closes. Each row then adds its own inner parenthesised
                                ' tuple.
                                .Append("VALUES (")
                                FirstItemFlag = False
                            Else
                                ' Rows after the first are separated by commas inside the outer
                                ' VALUES parenthesis.
                                .Append(",")
                            End If
                            ' Starts the tuple and the first quoted value. Every later value is
                            ' separated by "','", and the tuple ends with "')".
                            .Append("('")
                            ' Every text value sits inside single quotes, so quotes in card names,
                            ' invoice numbers, item codes and descriptions are doubled.
                            .Append(card.Replace("'", "''"))
                            .Append("','")
                            .Append(invNumber.Replace("'", "''"))
                            .Append("','")
                            ' SaleDate is parsed under the current culture and rewritten in
                            ' strMyobDateFormat. Text that does not parse as a date throws.
                            .Append(CType(dateSale, Date).ToString(strMyobDateFormat))
                            .Append("','")
                            ' CustomersNumber is always written as an empty string.
                            .Append("")
                            .Append("','")
                            ' An empty rebate item code is written as paramMiscStock.
                            itemnumber = salesnode.SelectSingleNode("RebateAmts/ItemCode").InnerText.Replace("&  ", "& ")
                            ' Loaded first for paramMiscStock so that an empty rebate code still
                            ' has an item row. A non-empty code replaces this table on the next
                            ' branch. Later steps read Rows(0) from whichever table remains, for
                            ' the tax code and the inventoried flag.
                            Dim xRebate As DataTable = SelectMyob("select * from Items where ItemNumber='" & paramMiscStock.Replace("'", "''") & "'")
                            ' The row uses the RebateAmts/ItemCode text itself. The invoice-level
                            ' ItemCode override applies only to the first-pass check.
                            If itemnumber <> "" Then
                                xRebate = SelectMyob("select * from Items where ItemNumber='" & CStr(itemnumber).Replace("'", "''") & "'")
                                If xRebate.Rows.Count = 0 Then
                                    ' Reached when a non-empty rebate code has no item row. Such a
                                    ' code was already in coll for the first pass unless the
                                    ' invoice-level ItemCode override replaced it there.
                                    Throw New InformationException(" " + itemnumber + "  Item not found in MYOB Items List, Please enter the item in to Myob.")
                                End If
                                .Append(CStr(itemnumber).Replace("'", "''"))
                            Else
                                If xRebate.Rows.Count = 0 Then
                                    ' Reached only when the code is empty and paramMiscStock
                                    ' itself has no item row.
                                    Throw New InformationException(paramMiscStock & " Item not found in MYOB Items List, Please enter the item in to Myob.")
                                End If
                                ' paramMiscStock is appended as it stands, without the quote
                                ' doubling used for other codes.
                                .Append(paramMiscStock)
                            End If
                            .Append("','")


                            'counnt item
                            Dim itemPrice = salesnode.SelectSingleNode("RebateAmts/SalesTotal").InnerText
                            ' Quantity carries the sign of the line: +1 when SalesTotal is above
                            ' zero, otherwise -1, so a zero total counts as -1. The prices are
                            ' written as positive values and the totals are multiplied by this
                            ' value. Example: SalesSubtotal 100 and SalesTotal -110 give Quantity
                            ' -1, ExTaxPrice 100, IncTaxPrice 110, ExTaxTotal -100, IncTaxTotal
                            ' -110 and GSTAmount -10.
                            countitem = IIf(CDbl(itemPrice) > 0, 1, -1)
                            ' The Integer is appended as "1" or "-1" inside the quoted Quantity
                            ' value.
                            .Append(countitem)

                            .Append("','")
                            ' ItemDescription must be present in the section. Its quotes are
                            ' doubled like the other text values.
                            .Append(salesnode.SelectSingleNode("RebateAmts/ItemDescription").InnerText.Replace("'", "''"))
                            .Append("','")
                            ' The tax code is taken from the item's SellTaxCodeID, so items with
                            ' different tax settings in one invoice get different TaxCode values.
                            taxCode = GetTaxCode(xRebate.Rows(0).Item("SellTaxCodeID").ToString())
                            .Append(taxCode)
                            .Append("','")
                            ' Example: "-100" is compared as -100, converted with CDbl, and
                            ' multiplied by -1 to give 100.0. A positive value stays unconverted
                            ' text.
                            If salesRebateTotal < 0 Then salesRebateTotal = CDbl(salesRebateTotal) * -1
                            ' Same as the previous line, for the inc-tax total. Together they make
                            ' both prices non-negative before the sign is reapplied through
                            ' countitem.
                            If totalSale < 0 Then totalSale = CDbl(totalSale) * -1
                            ' ExTaxPrice and IncTaxPrice are appended as read from the XML, unless
                            ' negated. The totals and GSTAmount go through CDbl and ToString, so
                            ' they follow the current culture's number format.
                            .Append(salesRebateTotal)
                            .Append("','")
                            .Append(totalSale)
                            .Append("','")
                            ' Discount is always written as 0.
                            .Append("0")
                            .Append("','")
                            ' ExTaxTotal is the positive subtotal multiplied by countitem.
                            ' Example: 100 with Quantity -1 gives "-100".
                            .Append((CDbl(salesRebateTotal) * countitem).ToString())
                            .Append("','")
                            .Append((CDbl(totalSale) * countitem).ToString())
                            .Append("','")
                            ' Memo is the card ID prefixed with "Carrier ".
                            .Append("Carrier " & card.Replace("'", "''"))
                            .Append("','")
                            ' GSTAmount is the difference between the signed inc-tax and ex-tax
                            ' totals. Example: 110 and 100 with Quantity 1 give 10.
                            .Append(((CDbl(totalSale) * countitem) - (CDbl(salesRebateTotal) * countitem)).ToString())
                            .Append("','")
                            ' CardID repeats the value written to CoLastName.
                            .Append(card.Replace("'", "''"))
                            .Append("','")
                            ' FreightTaxCode takes the item's tax code, while both freight amounts
                            ' are written as zero.
                            .Append(taxCode)
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            ' Only inventoried items get paramLocation. Other items get an empty
                            ' value, so the column count still matches the Location column.
                            If multiLocation Then
                                ' Compared exactly with "Y". Any other value, including an empty
                                ' one, leaves Location empty.
                                If xRebate.Rows(0).Item("ItemIsInventoried").ToString() = "Y" Then
                                    .Append(paramLocation)
                                    .Append("','")
                                Else
                                    ' Writes only the separator, which gives an empty Location
                                    ' value and keeps the positional columns aligned.
                                    .Append("','")
                                End If
                            End If

                            ' retTerms is the same for every section of the invoice. The message
                            ' names the default terms even when the customer's own TermsId found
                            ' no row.
                            If retTerms.Rows.Count = 0 Then
                                ' This test runs separately in every row block. An invoice with
                                ' zero-subtotal sections and no row written never reaches it.
                                Throw New InformationException("Incorrect default payment termse specified.  Please change your default payment terms in the Map settings.' ", "")
                            Else
                                ' PaymentIsDue comes straight from the terms row. The same column
                                ' also drives the DiscountDays and BalanceDueDays choices below.
                                .Append(retTerms.Rows(0).Item("ImportPaymentIsDue").ToString())
                                .Append("','")
                                ' SaleStatus is always "I" and DeliveryStatus is always "A".
                                .Append("I")
                                .Append("','")
                                .Append("A")
                                .Append("','")
                                ' PercentDiscount is written as the terms row gives it.
                                .Append(retTerms.Rows(0).Item("EarlyPaymentDiscountPercent").ToString())
                                .Append("','")
                                ' And does not short-circuit, so every comparison here runs, and
                                ' DiscountDays and ImportPaymentIsDue must hold numeric text.
                                ' DiscountDate is written only when DiscountDays is 0 and
                                ' ImportPaymentIsDue is 3 or 5; otherwise DiscountDays is written
                                ' as 1.
                                If retTerms.Rows(0).Item("DiscountDays").ToString = 0 And (retTerms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString = 3 Or retTerms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString = 5) Then
                                    .Append(retTerms.Rows(0).Item("DiscountDate").ToString)
                                    .Append("','")
                                Else
                                    .Append("1")
                                    .Append("','")
                                End If
                                ' Example: BalanceDueDays "EOM" with IMPORTPAYMENTISDUE "3" writes
                                ' 28. "30" with "5" writes 30. Any value with "2" writes 1. An
                                ' empty BalanceDueDays fails the outer test, so it also writes 1.
                                If retTerms.Rows(0).Item("BalanceDueDays").ToString <> "" And (retTerms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString = "3" Or retTerms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString = "5") Then
                                    If retTerms.Rows(0).Item("BalanceDueDays").ToString = "EOM" Then
                                        .Append("28")
                                    ElseIf retTerms.Rows(0).Item("BalanceDueDays").ToString = "" Then
                                        .Append("1")
                                    Else
                                        .Append(retTerms.Rows(0).Item("BalanceDueDays").ToString)
                                    End If
                                Else
                                    .Append("1")
                                End If
                            End If
                            .Append("','")
                            ' InsertJob runs once per row written, so an invoice with several
                            ' sections calls it several times with the same location and carrier
                            ' code. The Job column receives the location.
                            InsertJob(location, custCarrierCode)
                            ' The Job column gets the sale location, with quotes doubled.
                            .Append(location.Replace("'", "''"))
                            .Append("','")
                            ' The five zeros that follow fill FreightNonGSTLCTAmount,
                            ' FreightGSTAmount, FreightLCTAmount, PercentMonthlyCharge and
                            ' AmountPaid, in that order.
                            .Append("0")
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append("0")
                            ' Closes this row's tuple. The next row starts with a comma, and the
                            ' statement's outer parenthesis is closed after all sections.
                            .Append("')")
                        End If
                    End If

                    'COMMISION

                    If salesnode.SelectNodes("CommissionAmts").Count > 0 Then
                        ' Commission rows follow the same column layout and sign rules as the
                        ' rebate row. The differences are in how the item code is chosen.
                        salesCommissionTotal = salesnode.SelectSingleNode("CommissionAmts/SalesSubtotal").InnerText
                        totalSale = salesnode.SelectSingleNode("CommissionAmts/SalesTotal").InnerText

                        ' A commission subtotal of zero writes no row but still counts as a
                        ' present section for the fallback test.
                        If salesCommissionTotal <> 0 Then
                            If FirstItemFlag Then
                                .AppendLine("INSERT INTO Import_Item_Sales (CoLastName,InvoiceNumber,SaleDate,CustomersNumber,ItemNumber,Quantity,Description,TaxCode,ExTaxPrice,IncTaxPrice,Discount,ExTaxTotal,IncTaxTotal,Memo,GSTAmount,CardID,FreightTaxCode,FreightExTaxAmount,FreightIncTaxAmount," + IIf(multiLocation, "Location,", "") + "PaymentIsDue,SaleStatus,DeliveryStatus,PercentDiscount,DiscountDays,BalanceDueDays,Job,FreightNonGSTLCTAmount,FreightGSTAmount,FreightLCTAmount,PercentMonthlyCharge,AmountPaid)")
                                .Append("VALUES (")
                                FirstItemFlag = False
                            Else
                                .Append(",")
                            End If
                            .Append("('")
                            .Append(card.Replace("'", "''"))
                            .Append("','")
                            .Append(invNumber.Replace("'", "''"))
                            .Append("','")
                            .Append(CType(dateSale, Date).ToString(strMyobDateFormat))
                            .Append("','")
                            .Append("")
                            .Append("','")
                            ' The section's own code is used with no paramMiscStock fallback. An
                            ' empty code is looked up as empty text and throws if no such item
                            ' exists.
                            itemnumber = salesnode.SelectSingleNode("CommissionAmts/ItemCode").InnerText.Replace("&  ", "& ")
                            Dim xCommission As DataTable = SelectMyob("select * from Items where ItemNumber='" & CStr(itemnumber).Replace("'", "''") & "'")
                            If xCommission.Rows.Count = 0 Then
                                ' Reached when the section code has no item row, as can happen if
                                ' the first pass checked an invoice-level ItemCode instead.
                                Throw New InformationException(itemnumber + "  stock item is missing from MYOB.  Please create it within MYOB ")
                            End If
                            .Append(CStr(itemnumber).Replace("'", "''"))
                            .Append("','")


                            'counnt item
                            Dim itemPrice = salesnode.SelectSingleNode("CommissionAmts/SalesTotal").InnerText
                            ' Same sign rule as the rebate row: a SalesTotal above zero gives
                            ' Quantity +1, otherwise -1.
                            countitem = IIf(CDbl(itemPrice) > 0, 1, -1)
                            .Append(countitem)

                            .Append("','")
                            .Append(salesnode.SelectSingleNode("CommissionAmts/ItemDescription").InnerText.Replace("'", "''"))
                            .Append("','")
                            taxCode = GetTaxCode(xCommission.Rows(0).Item("SellTaxCodeID").ToString())
                            .Append(taxCode)
                            .Append("','")
                            ' Same negation as the rebate row: a negative subtotal or total
                            ' becomes a positive Double, and a positive one stays as text.
                            If salesCommissionTotal < 0 Then salesCommissionTotal = CDbl(salesCommissionTotal) * -1
                            If totalSale < 0 Then totalSale = CDbl(totalSale) * -1
                            .Append(salesCommissionTotal)
                            .Append("','")
                            .Append(totalSale)
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append((CDbl(salesCommissionTotal) * countitem).ToString())
                            .Append("','")
                            .Append((CDbl(totalSale) * countitem).ToString())
                            .Append("','")
                            .Append("Carrier " & card.Replace("'", "''"))
                            .Append("','")
                            ' GSTAmount again equals the signed inc-tax total minus the signed
                            ' ex-tax total. Example: 55 and 50 with Quantity -1 give -5.
                            .Append(((CDbl(totalSale) * countitem) - (CDbl(salesCommissionTotal) * countitem)).ToString())
                            .Append("','")

                            .Append(card.Replace("'", "''"))
                            .Append("','")
                            .Append(taxCode)
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            If multiLocation Then
                                If xCommission.Rows(0).Item("ItemIsInventoried").ToString() = "Y" Then
                                    .Append(paramLocation)
                                    .Append("','")
                                Else
                                    .Append("','")
                                End If
                            End If
                            ' The retTerms row is shared, so a missing terms row fails at
                            ' whichever section writes first.
                            If retTerms.Rows.Count = 0 Then
                                Throw New InformationException("Incorrect default payment termse specified.  Please change your default payment terms in the Map settings.' ", "")
                            Else
                                .Append(retTerms.Rows(0).Item("ImportPaymentIsDue").ToString())
                                .Append("','")
                                .Append("I")
                                .Append("','")
                                .Append("A")
                                .Append("','")
                                .Append(retTerms.Rows(0).Item("EarlyPaymentDiscountPercent").ToString())
                                .Append("','")

                                If retTerms.Rows(0).Item("DiscountDays").ToString = 0 And (retTerms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString = 3 Or retTerms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString = 5) Then
                                    .Append(retTerms.Rows(0).Item("DiscountDate").ToString)
                                    .Append("','")
                                Else
                                    .Append("1")
                                    .Append("','")
                                End If
                                If retTerms.Rows(0).Item("BalanceDueDays").ToString <> "" And (retTerms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString = "3" Or retTerms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString = "5") Then
                                    If retTerms.Rows(0).Item("BalanceDueDays").ToString = "EOM" Then
                                        .Append("28")
                                    ElseIf retTerms.Rows(0).Item("BalanceDueDays").ToString = "" Then
                                        .Append("1")
                                    Else
                                        .Append(retTerms.Rows(0).Item("BalanceDueDays").ToString)
                                    End If
                                Else
                                    .Append("1")
                                End If
                            End If
                            .Append("','")

                            'INSERT JOB 
                            InsertJob(location, custCarrierCode)
                            .Append(location.Replace("'", "''"))
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append("0")
                            .Append("')")
                        End If
                    End If

                    ' The AddDed section reuses salesTotal for its subtotal. Its value is read
                    ' fresh here, so nothing remains from an earlier section.
                    If salesnode.SelectNodes("AddDedAmts").Count > 0 Then
                        salesTotal = salesnode.SelectSingleNode("AddDedAmts/SalesSubtotal").InnerText
                        totalSale = salesnode.SelectSingleNode("AddDedAmts/SalesTotal").InnerText

                        ' Example: SalesSubtotal "0.00" compares equal to 0, so this section
                        ' writes no row but still blocks the fallback row.
                        If salesTotal <> 0 Then
                            If FirstItemFlag Then
                                .AppendLine("INSERT INTO Import_Item_Sales (CoLastName,InvoiceNumber,SaleDate,CustomersNumber,ItemNumber,Quantity,Description,TaxCode,ExTaxPrice,IncTaxPrice,Discount,ExTaxTotal,IncTaxTotal,Memo,GSTAmount,CardID,FreightTaxCode,FreightExTaxAmount,FreightIncTaxAmount," + IIf(multiLocation, "Location,", "") + "PaymentIsDue,SaleStatus,DeliveryStatus,PercentDiscount,DiscountDays,BalanceDueDays,Job,FreightNonGSTLCTAmount,FreightGSTAmount,FreightLCTAmount,PercentMonthlyCharge,AmountPaid)")
                                .Append("VALUES (")
                                FirstItemFlag = False
                            Else
                                .Append(",")
                            End If
                            .Append("('")
                            .Append(card.Replace("'", "''"))
                            .Append("','")
                            .Append(invNumber.Replace("'", "''"))
                            .Append("','")
                            .Append(CType(dateSale, Date).ToString(strMyobDateFormat))

                            .Append("','")
                            .Append("")
                            .Append("','")
                            ' As with Commission, only the section's own code is written, after
                            ' the same "&  " replacement.
                            itemnumber = salesnode.SelectSingleNode("AddDedAmts/ItemCode").InnerText.Replace("&  ", "& ")
                            Dim xAddDed As DataTable = SelectMyob("select * from Items where ItemNumber='" & CStr(itemnumber).Replace("'", "''") & "'")
                            If xAddDed.Rows.Count = 0 Then
                                ' This form passes a second, empty argument to
                                ' InformationException, like the terms errors.
                                Throw New InformationException(itemnumber + "  stock item is missing from MYOB.  Please create it within MYOB ", "")
                            End If
                            .Append(CStr(itemnumber).Replace("'", "''"))
                            .Append("','")


                            Dim itemPrice = salesnode.SelectSingleNode("AddDedAmts/SalesTotal").InnerText
                            ' Same sign rule: a SalesTotal above zero gives Quantity +1, otherwise
                            ' -1.
                            countitem = IIf(CDbl(itemPrice) > 0, 1, -1)
                            .Append(countitem)
                            .Append("','")
                            .Append(salesnode.SelectSingleNode("AddDedAmts/ItemDescription").InnerText.Replace("'", "''"))
                            .Append("','")
                            taxCode = GetTaxCode(xAddDed.Rows(0).Item("SellTaxCodeID").ToString())
                            .Append(taxCode)
                            .Append("','")
                            ' Both amounts become non-negative here. The sign returns through
                            ' countitem in the totals and GSTAmount.
                            If salesTotal < 0 Then salesTotal = CDbl(salesTotal) * -1
                            If totalSale < 0 Then totalSale = CDbl(totalSale) * -1
                            .Append(salesTotal)
                            .Append("','")
                            .Append(totalSale)
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append((CDbl(salesTotal) * countitem).ToString())
                            .Append("','")
                            .Append((CDbl(totalSale) * countitem).ToString())
                            .Append("','")

                            .Append("Carrier " & card.Replace("'", "''"))
                            .Append("','")
                            .Append(((CDbl(totalSale) * countitem) - (CDbl(salesTotal) * countitem)).ToString())
                            .Append("','")

                            .Append(card.Replace("'", "''"))
                            .Append("','")
                            .Append(taxCode)
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            If multiLocation Then
                                If xAddDed.Rows(0).Item("ItemIsInventoried").ToString() = "Y" Then
                                    .Append(paramLocation)
                                    .Append("','")
                                Else
                                    .Append("','")
                                End If
                            End If

                            ' Same terms check and payment columns as the rows above. This row is
                            ' built with the same column layout.
                            If retTerms.Rows.Count = 0 Then
                                Throw New InformationException("Incorrect default payment termse specified.  Please change your default payment terms in the Map settings.' ", "")
                            Else
                                .Append(retTerms.Rows(0).Item("ImportPaymentIsDue").ToString())
                                .Append("','")
                                .Append("I")
                                .Append("','")
                                .Append("A")
                                .Append("','")
                                .Append(retTerms.Rows(0).Item("EarlyPaymentDiscountPercent").ToString())
                                .Append("','")
                                If retTerms.Rows(0).Item("DiscountDays").ToString = 0 And (retTerms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString = 3 Or retTerms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString = 5) Then
                                    .Append(retTerms.Rows(0).Item("DiscountDate").ToString)
                                    .Append("','")
                                Else
                                    .Append("1")
                                    .Append("','")
                                End If
                                If retTerms.Rows(0).Item("BalanceDueDays").ToString <> "" And (retTerms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString = "3" Or retTerms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString = "5") Then
                                    If retTerms.Rows(0).Item("BalanceDueDays").ToString = "EOM" Then
                                        .Append("28")
                                    ElseIf retTerms.Rows(0).Item("BalanceDueDays").ToString = "" Then
                                        .Append("1")
                                    Else
                                        .Append(retTerms.Rows(0).Item("BalanceDueDays").ToString)
                                    End If
                                Else
                                    .Append("1")
                                End If
                            End If
                            .Append("','")
                            ' The fourth possible InsertJob call for the invoice, made only when
                            ' this add/ded row is written.
                            InsertJob(location, custCarrierCode)
                            .Append(location.Replace("'", "''"))
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append("0")
                            .Append("')")
                        End If
                    End If

                    ' The Bonus section was not part of the first-pass check, so this block is the
                    ' only place its item code is validated.
                    If salesnode.SelectNodes("BonusAmts").Count > 0 Then
                        salesTotal = salesnode.SelectSingleNode("BonusAmts/SalesSubtotal").InnerText
                        totalSale = salesnode.SelectSingleNode("BonusAmts/SalesTotal").InnerText

                        ' As in the other sections, a zero subtotal writes no row but still counts
                        ' as a present section.
                        If salesTotal <> 0 Then
                            If FirstItemFlag Then
                                .AppendLine("INSERT INTO Import_Item_Sales (CoLastName,InvoiceNumber,SaleDate,CustomersNumber,ItemNumber,Quantity,Description,TaxCode,ExTaxPrice,IncTaxPrice,Discount,ExTaxTotal,IncTaxTotal,Memo,GSTAmount,CardID,FreightTaxCode,FreightExTaxAmount,FreightIncTaxAmount," + IIf(multiLocation, "Location,", "") + "PaymentIsDue,SaleStatus,DeliveryStatus,PercentDiscount,DiscountDays,BalanceDueDays,Job,FreightNonGSTLCTAmount,FreightGSTAmount,FreightLCTAmount,PercentMonthlyCharge,AmountPaid)")
                                .Append("VALUES (")
                                FirstItemFlag = False
                            Else
                                .Append(",")
                            End If
                            .Append("('")
                            .Append(card.Replace("'", "''"))
                            .Append("','")
                            .Append(invNumber.Replace("'", "''"))
                            .Append("','")
                            .Append(CType(dateSale, Date).ToString(strMyobDateFormat))

                            .Append("','")
                            .Append("")
                            .Append("','")
                            ' This code is used exactly as read, without the "&  " replacement
                            ' applied to the other sections.
                            itemnumber = salesnode.SelectSingleNode("BonusAmts/ItemCode").InnerText

                            ' A bonus code that differs from the stored item number only by the
                            ' double space after "&" is not found.
                            Dim xBonus As DataTable = SelectMyob("select * from Items where ItemNumber='" & CStr(itemnumber).Replace("'", "''") & "'")
                            If xBonus.Rows.Count = 0 Then
                                ' Because the first pass does not check bonus codes, this is the
                                ' only error for a missing bonus item. The file stops at the first
                                ' such invoice.
                                Throw New InformationException(itemnumber + "  stock item is missing from MYOB. Please create it within MYOB ", "")
                            End If
                            .Append(CStr(itemnumber).Replace("'", "''"))
                            .Append("','")

                            Dim itemPrice = salesnode.SelectSingleNode("BonusAmts/SalesTotal").InnerText
                            ' Same sign rule: a SalesTotal above zero gives Quantity +1, otherwise
                            ' -1.
                            countitem = IIf(CDbl(itemPrice) > 0, 1, -1)
                            .Append(countitem)
                            .Append("','")
                            .Append(salesnode.SelectSingleNode("BonusAmts/ItemDescription").InnerText.Replace("'", "''"))
                            .Append("','")
                            taxCode = GetTaxCode(xBonus.Rows(0).Item("SellTaxCodeID").ToString())
                            .Append(taxCode)
                            .Append("','")
                            ' The same negation as the other sections, applied to the bonus
                            ' amounts.
                            If salesTotal < 0 Then salesTotal = CDbl(salesTotal) * -1
                            If totalSale < 0 Then totalSale = CDbl(totalSale) * -1
                            .Append(salesTotal)
                            .Append("','")
                            .Append(totalSale)
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append((CDbl(salesTotal) * countitem).ToString())
                            .Append("','")
                            .Append((CDbl(totalSale) * countitem).ToString())
                            .Append("','")

                            .Append("Carrier " & card.Replace("'", "''"))
                            .Append("','")
                            .Append(((CDbl(totalSale) * countitem) - (CDbl(salesTotal) * countitem)).ToString())
                            .Append("','")

                            .Append(card.Replace("'", "''"))
                            .Append("','")
                            .Append(taxCode)
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append("0")
                            .Append("','")

                            If multiLocation Then
                                If xBonus.Rows(0).Item("ItemIsInventoried").ToString() = "Y" Then
                                    .Append(paramLocation)
                                    .Append("','")
                                Else
                                    .Append("','")
                                End If
                            End If
                            ' Bonus rows read the same shared terms row as every other row of the
                            ' invoice.
                            If retTerms.Rows.Count = 0 Then
                                Throw New InformationException("Incorrect default payment termse specified.  Please change your default payment terms in the Map settings.' ", "")
                            Else
                                .Append(retTerms.Rows(0).Item("ImportPaymentIsDue").ToString())
                                .Append("','")
                                .Append("I")
                                .Append("','")
                                .Append("A")
                                .Append("','")
                                .Append(retTerms.Rows(0).Item("EarlyPaymentDiscountPercent").ToString())
                                .Append("','")
                                If retTerms.Rows(0).Item("DiscountDays").ToString = 0 And (retTerms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString = 3 Or retTerms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString = 5) Then
                                    .Append(retTerms.Rows(0).Item("DiscountDate").ToString)
                                    .Append("','")
                                Else
                                    .Append("1")
                                    .Append("','")
                                End If
                                If retTerms.Rows(0).Item("BalanceDueDays").ToString <> "" And (retTerms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString = "3" Or retTerms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString = "5") Then
                                    If retTerms.Rows(0).Item("BalanceDueDays").ToString = "EOM" Then
                                        .Append("28")
                                    ElseIf retTerms.Rows(0).Item("BalanceDueDays").ToString = "" Then
                                        .Append("1")
                                    Else
                                        .Append(retTerms.Rows(0).Item("BalanceDueDays").ToString)
                                    End If
                                Else
                                    .Append("1")
                                End If
                            End If
                            .Append("','")
                            ' Jobs are requested as each row is built. An error later in the file
                            ' leaves jobs that were already requested in place, and no sales are
                            ' inserted.
                            InsertJob(location, custCarrierCode)
                            .Append(location.Replace("'", "''"))
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append("0")
                            .Append("')")
                        End If
                    End If
                    ' The fallback row applies only when none of the four sections exists at all.
                    ' A section that is present but has a subtotal of zero still suppresses it.
                    If salesnode.SelectNodes("RebateAmts").Count = 0 And salesnode.SelectNodes("CommissionAmts").Count = 0 And salesnode.SelectNodes("AddDedAmts").Count = 0 And salesnode.SelectNodes("BonusAmts").Count = 0 Then
                        ' Both prices come from TotalSale, so the ex-tax and inc-tax values match
                        ' and GSTAmount is 0. Example: TotalSale 50 gives ExTaxPrice 50,
                        ' IncTaxPrice 50 and GSTAmount 0. The row uses paramMiscStock and an empty
                        ' description.
                        salesTotal = salesnode.SelectSingleNode("TotalSale").InnerText
                        ' The same TotalSale text is loaded into both variables, which is why the
                        ' ex-tax and inc-tax columns match.
                        totalSale = salesnode.SelectSingleNode("TotalSale").InnerText

                        ' Only a TotalSale above zero writes the fallback row. Zero or negative
                        ' totals write nothing for this invoice.
                        If salesTotal > 0 Then
                            If FirstItemFlag Then
                                .AppendLine("INSERT INTO Import_Item_Sales (CoLastName,InvoiceNumber,SaleDate,CustomersNumber,ItemNumber,Quantity,Description,TaxCode,ExTaxPrice,IncTaxPrice,Discount,ExTaxTotal,IncTaxTotal,Memo,GSTAmount,CardID,FreightTaxCode,FreightExTaxAmount,FreightIncTaxAmount," + IIf(multiLocation, "Location,", "") + "PaymentIsDue,SaleStatus,DeliveryStatus,PercentDiscount,DiscountDays,BalanceDueDays,Job,FreightNonGSTLCTAmount,FreightGSTAmount,FreightLCTAmount,PercentMonthlyCharge,AmountPaid)")
                                .Append("VALUES (")
                                FirstItemFlag = False
                            Else
                                .Append(",")
                            End If
                            .Append("('")
                            .Append(card.Replace("'", "''"))
                            .Append("','")
                            .Append(invNumber.Replace("'", "''"))
                            .Append("','")
                            .Append(CType(dateSale, Date).ToString(strMyobDateFormat))
                            .Append("','")
                            .Append("")
                            .Append("','")
                            ' The fallback row always books to paramMiscStock.
                            itemnumber = paramMiscStock
                            Dim xMiscStock As DataTable = SelectMyob("select * from Items where ItemNumber='" & CStr(itemnumber).Replace("'", "''") & "'")
                            If xMiscStock.Rows.Count = 0 Then
                                Throw New InformationException(itemnumber + "  stock item is missing from MYOB.  Please create it within MYOB ")
                            End If
                            .Append(CStr(itemnumber).Replace("'", "''"))
                            .Append("','")


                            ' Fixed at 1, so the fallback row always has Quantity 1.
                            Dim itemPrice = 1

                            ' Always evaluates to 1, because itemPrice is fixed at 1.
                            countitem = IIf(CDbl(itemPrice) > 0, 1, -1)
                            .Append(countitem)
                            .Append("','")
                            ' Description is always empty for the fallback row.
                            .Append("")
                            .Append("','")
                            taxCode = GetTaxCode(xMiscStock.Rows(0).Item("SellTaxCodeID").ToString())
                            .Append(taxCode)
                            .Append("','")
                            ' The row is written only when TotalSale is above zero, so these two
                            ' negations leave the values as read.
                            If salesTotal < 0 Then salesTotal = CDbl(salesTotal) * -1
                            If totalSale < 0 Then totalSale = CDbl(totalSale) * -1
                            .Append(salesTotal)
                            .Append("','")
                            .Append(totalSale)
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append((CDbl(salesTotal) * countitem).ToString())
                            .Append("','")
                            .Append((CDbl(totalSale) * countitem).ToString())
                            .Append("','")

                            .Append("Carrier " & card.Replace("'", "''"))
                            .Append("','")
                            ' The two totals are equal, so this always writes 0.
                            .Append(((CDbl(totalSale) * countitem) - (CDbl(salesTotal) * countitem)).ToString())
                            .Append("','")

                            .Append(card.Replace("'", "''"))
                            .Append("','")
                            .Append(taxCode)
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            If multiLocation Then
                                If xMiscStock.Rows(0).Item("ItemIsInventoried").ToString() = "Y" Then
                                    .Append(paramLocation)
                                    .Append("','")
                                Else
                                    .Append("','")
                                End If
                            End If
                            If retTerms.Rows.Count = 0 Then
                                ' Unlike the other terms errors, this one is raised with only the
                                ' message argument.
                                Throw New InformationException("Incorrect default payment termse specified.  Please change your default payment terms in the Map settings.' ")
                            Else
                                .Append(retTerms.Rows(0).Item("ImportPaymentIsDue").ToString())
                                .Append("','")
                                .Append("I")
                                .Append("','")
                                .Append("A")
                                .Append("','")
                                .Append(retTerms.Rows(0).Item("EarlyPaymentDiscountPercent").ToString())
                                .Append("','")
                                If retTerms.Rows(0).Item("DiscountDays").ToString = 0 And (retTerms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString = 3 Or retTerms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString = 5) Then
                                    .Append(retTerms.Rows(0).Item("DiscountDate").ToString)
                                    .Append("','")
                                Else
                                    .Append("1")
                                    .Append("','")
                                End If
                                If retTerms.Rows(0).Item("BalanceDueDays").ToString <> "" And (retTerms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString = "3" Or retTerms.Rows(0).Item("IMPORTPAYMENTISDUE").ToString = "5") Then
                                    If retTerms.Rows(0).Item("BalanceDueDays").ToString = "EOM" Then
                                        .Append("28")
                                    ElseIf retTerms.Rows(0).Item("BalanceDueDays").ToString = "" Then
                                        .Append("1")
                                    Else
                                        .Append(retTerms.Rows(0).Item("BalanceDueDays").ToString)
                                    End If
                                Else
                                    .Append("1")
                                End If
                            End If
                            .Append("','")
                            ' Called only when the fallback row is actually written.
                            InsertJob(location, custCarrierCode)
                            .Append(location.Replace("'", "''"))
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append("0")
                            .Append("','")
                            .Append("0")
                            .Append("')")
                        End If
                    End If
                    ' Closes the VALUES list opened by the first row of this invoice.
                    .Append(")")
                End With


                ' One statement per invoice. Nothing is sent until every invoice in the file has
                ' been built.
                MysqlAll.Add(mysqlInv.ToString)
            Next
            ' Customer cards and jobs were requested while the statements were being built, before
            ' this insert. This function does not undo them if the insert fails.
            If InsertMyob(MysqlAll) = True Then
                ' Reached only after InsertMyob reports success, so a file whose insert fails
                ' stays in place and is processed again in full next time.
                MoveFile(fileName)
                Return True
            End If

        Catch ex As Exception
            ' The full exception text goes to the status message before it is wrapped and
            ' rethrown.
            UpdateStatusMessage(ex.ToString)
            ' The generic message carries the file name, and the original exception is kept as
            ' InnerException. Callers must look there to tell an item or terms error from a parse
            ' failure.
            Throw New Exception("Error Occurred during processing of file " & fileName, ex)
        End Try
    End Function
#End Region

End Class
