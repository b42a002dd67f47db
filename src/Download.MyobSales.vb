Imports System.Data.SqlClient
Imports Interop.QBFC8
Imports System.Xml
Imports System.IO
Imports LumenWorks.Framework.IO.Csv
Imports System.Text

Partial Public Class Download
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads an XML export of invoices under /valsavex/Invoice. It turns each invoice that has
    ''' InvoiceAmts lines into one INSERT statement for Import_Item_Sales, with one VALUES tuple per
    ''' line, then sends all statements together through InsertMyob and moves the file with MoveFile
    ''' only when that returns True. Both functions run the same two passes: first every line's item
    ''' code, or paramMiscStock when absent, is looked up in ITEMS and the unknown codes go as one
    ''' de-duplicated list to CheckException; then the statements are built using customer, item and
    ''' Terms lookups. ImportStep2_Sales names the card from the invoice's company or person name
    ''' and repeats the customer and terms lookups for every line. ImportStep2_SalesCash uses
    ''' paramCashSale as the name, looks the customer up once per invoice and skips invoice number
    ''' 10101. A file with no invoices is moved and counts as success, and any exception is reported
    ''' through UpdateStatusMessage and rethrown wrapped with the file name.
    ''' </summary>
    Public Function ImportStep2_Sales(ByVal filename As String) As Boolean
        ' Statements are only collected here and sent to MYOB together at the end, so an exception
        ' while building any invoice means nothing from this file is inserted and the file is not
        ' moved.
        Dim myobstmts As New List(Of String)
        ' Tracks whether the next VALUES tuple is the first of the current invoice's statement; it
        ' is reset after each invoice so the comma separator never carries over into the next
        ' statement.
        Dim first As Boolean
        Try
            first = True
            Dim temp As DataTable
            Dim doc As XmlDocument = New XmlDocument()


            ' Load throws on a missing file or malformed XML; the Catch below reports that and
            ' rethrows it with the file name.
            doc.Load(filename)
            'REM Reading of the data
            If doc.SelectNodes("/valsavex/Invoice").Count = 0 Then
                ' An export without Invoice elements needs no MYOB work, so the file is moved out
                ' and the import counts as successful.
                MoveFile(filename)
                Return True
            End If
            Dim builder As StringBuilder = New StringBuilder()
            Dim myxml As XmlNodeList = doc.SelectNodes("/valsavex/Invoice")
            ' Holds each unknown item code once; a read-only first pass fills it so that every
            ' missing item is known before any statement is built.
            Dim itemscodelist As ArrayList = New ArrayList()
            For Each Invoice As XmlNode In myxml
                Dim xmlList As XmlNodeList = Invoice.SelectNodes("InvoiceAmts")
                For Each node As XmlNode In xmlList
                    Dim itemcode As String = paramMiscStock
                    ' In this pass an ItemCode element with empty text is treated like a missing
                    ' one and falls back to paramMiscStock.
                    If node.SelectNodes("ItemCode").Count > 0 AndAlso node.SelectSingleNode("ItemCode").InnerText <> String.Empty Then
                        ' An ampersand followed by two spaces is collapsed to one space, e.g. "A&
                        ' B" becomes "A& B"; the building pass applies the same change, so both
                        ' passes look up the same code.
                        itemcode = node.SelectSingleNode("ItemCode").InnerText.Replace("&  ", "& ")
                    End If
                    Dim dt As DataTable = SelectMyob("SELECT * FROM ITEMS where ItemNumber = '" & EscapeSql(itemcode) & "'")
                    If dt.Rows.Count = 0 Then
                        If Not itemscodelist.Contains(itemcode) Then
                            itemscodelist.Add(itemcode)
                        End If
                    End If
                Next
            Next
            ' The complete list of codes absent from ITEMS goes to CheckException before building
            ' starts, including when the list is empty.
            CheckException(itemscodelist)
            ' Second pass: each invoice node, named node here, yields at most one INSERT
            ' statement.
            For Each node As XmlNode In myxml
                Dim xmlList As XmlNodeList = node.SelectNodes("InvoiceAmts")

                ' Invoices without InvoiceAmts are skipped, so no statement with an empty VALUES
                ' list is produced.
                If xmlList.Count > 0 Then
                    ' Location is in the column list only when multiLocation is set; the per-line
                    ' code adds the matching Location slot under the same condition, which keeps
                    ' the column and value counts equal.
                    builder.AppendLine(("INSERT INTO Import_Item_Sales (CoLastName,InvoiceNumber,SaleDate,CustomersNumber,ItemNumber,Quantity,Description,TaxCode,ExTaxPrice," & _
                    "IncTaxPrice,Discount,ExTaxTotal,IncTaxTotal,Memo,GSTAmount,CardID,RecordID,FreightTaxCode,FreightExTaxAmount," & _
                    "FreightIncTaxAmount,") + IIf(multiLocation, "Location,", "") + _
                            ("PaymentIsDue,SaleStatus,DeliveryStatus,PercentDiscount,DiscountDays,BalanceDueDays,Job,FreightNonGSTLCTAmount,FreightGSTAmount," & _
                            "FreightLCTAmount,PercentMonthlyCharge,AmountPaid)"))
                    ' This opening parenthesis is closed after the invoice's last tuple.
                    builder.Append("VALUES (")
                    For Each Amt As XmlNode In xmlList
                        If first Then
                            first = False
                        Else
                            builder.Append(",")
                        End If

                        ' Invoice-level fields are read again for every line; SelectSingleNode
                        ' returns Nothing for a missing element, so a missing customer, invoice
                        ' number, date, order or location element throws and aborts the whole
                        ' file.
                        Dim code, coname, name, surname, Invno, salesdate, Orderno, itemcode, ItemPrice, saleslocationcode, Saleslocation As String
                        Dim itemdesc, Subtot, salestotal As Object
                        code = node.SelectSingleNode("CustomerCode").InnerText
                        coname = node.SelectSingleNode("Customer/CoName").InnerText
                        name = node.SelectSingleNode("Customer/Name").InnerText
                        surname = node.SelectSingleNode("Customer/Surname").InnerText
                        Invno = node.SelectSingleNode("Invoiceno").InnerText
                        salesdate = node.SelectSingleNode("SaleDate").InnerText
                        Orderno = node.SelectSingleNode("OrderNo").InnerText

                        itemcode = paramMiscStock
                        ' Unlike the first pass, an empty ItemCode element is kept here as an
                        ' empty string, which sends the item branch below to paramMiscStock.
                        If (Amt.SelectNodes("ItemCode").Count > 0) Then
                            itemcode = Amt.SelectSingleNode("ItemCode").InnerText.Replace("&  ", "& ")
                        End If


                        ' ItemPrice keeps the signed SalesTotal text and later sets the quantity's
                        ' sign, while Subtot and salestotal are made positive below.
                        ItemPrice = Amt.SelectSingleNode("SalesTotal").InnerText
                        itemdesc = Amt.SelectSingleNode("ItemDescription").InnerText
                        Subtot = Amt.SelectSingleNode("SalesSubtotal").InnerText
                        salestotal = Amt.SelectSingleNode("SalesTotal").InnerText

                        ' Subtot holds text, so the comparison converts it to a number at run
                        ' time; negative amounts are flipped so prices are stored positive and the
                        ' sign travels in the quantity, e.g. "-10" becomes 10.
                        If (Subtot < 0) Then
                            Subtot = CDbl(Subtot) * -1
                        End If
                        If (salestotal < 0) Then
                            salestotal = CDbl(salestotal) * -1
                        End If

                        saleslocationcode = node.SelectSingleNode("SaleLocationCode").InnerText
                        Saleslocation = node.SelectSingleNode("SaleLocation").InnerText

                        builder.Append("('")


                        Dim lastname As String
                        ' The card name is the company name when present, otherwise name and
                        ' surname joined by a space, e.g. an empty CoName with "Jo" and "Lee"
                        ' gives "Jo Lee".
                        lastname = IIf(coname <> "", coname, name & " " & surname)
                        ' InsertSaleCustomer gets both the lookup by card identification and an
                        ' insert into Import_Customer_Cards with fixed values; the code below
                        ' reads row 0 of the returned table for TermsId and CardRecordId, so it
                        ' relies on at least one row coming back.
                        temp = InsertSaleCustomer("select * from customers where CARDIDENTIFICATION='" & EscapeSql(code) & "'", _
                                                  "insert into Import_Customer_Cards (CardId,CoLastName,PaymentIsDue,DiscountDays,BalanceDueDays," & _
                                            "PercentDiscount,PercentMonthlyCharge,TaxCode,UseCustomersTaxCode,InvoiceDelivery)" & _
                                            "values ('" & EscapeSql(code) & "','" & EscapeSql(lastname) & "','3','1','1','0','0','GST','Y','P')")

                        ' Preloads the misc-stock item so that tempdt already holds it when the
                        ' line's item code is empty and the else branch below runs.
                        Dim tempdt As DataTable = SelectMyob("select * from Items where ItemNumber='" & paramMiscStock & "'")
                        Dim termsdt As DataTable
                        ' A customer without TermsId falls back to paramDefaultTerms; either way
                        ' only the first row of termsdt is read for the payment, discount and
                        ' due-day values.
                        If temp.Rows(0)("TermsId").ToString() = "" Then
                            termsdt = SelectMyob("select * from Terms where TermsId='" & paramDefaultTerms.ToString() & "'")
                        Else
                            termsdt = SelectMyob("select * from Terms where TermsId='" & temp.Rows(0)("TermsId").ToString() & "'")
                        End If

                        builder.Append(EscapeSql(lastname))
                        builder.Append("','")
                        ' The invoice number passes through ReFormatInvoiceNo before escaping, and
                        ' the reformatted value is what goes into InvoiceNumber.
                        Invno = ReFormatInvoiceNo(Invno)
                        builder.Append(EscapeSql(Invno))
                        builder.Append("','")
                        ' CDate parses the exported date with the current culture and
                        ' strMyobDateFormat sets the text MYOB receives; an unparseable date
                        ' throws and aborts the file.
                        builder.Append(CDate(salesdate).ToString(strMyobDateFormat))
                        builder.Append("','")
                        ' The order number fills the CustomersNumber column.
                        builder.Append(EscapeSql(Orderno))
                        builder.Append("','")
                        ' A named item must exist in ITEMS or the import stops with an
                        ' InformationException naming it; tempdt then holds that item's row for
                        ' the tax code and inventory checks below.
                        If itemcode <> "" Then
                            tempdt = SelectMyob("select * from Items where ItemNumber='" & EscapeSql(itemcode) & "'")
                            If tempdt.Rows.Count = 0 Then
                                Throw New InformationException(" " & itemcode & "  Item not found in MYOB Items List, Please enter the item in to Myob.")
                            End If
                            builder.Append(EscapeSql(itemcode))
                        Else
                            If tempdt.Rows.Count = 0 Then
                                Throw New InformationException(paramMiscStock & " Item not found in MYOB Items List, Please enter the item in to Myob.")
                            End If
                            builder.Append(paramMiscStock)
                        End If

                        builder.Append("','")
                        Dim qty As Integer = 0
                        ' Quantity is 1 for a positive SalesTotal and -1 otherwise, zero included;
                        ' e.g. SalesSubtotal "-10" and SalesTotal "-11" give quantity -1, prices
                        ' 10 and 11, ExTaxTotal -10, IncTaxTotal -11 and GSTAmount -1.
                        qty = IIf(ItemPrice > 0, 1, -1)
                        builder.Append(qty.ToString())
                        builder.Append("','")
                        builder.Append(EscapeSql(itemdesc))
                        builder.Append("','")
                        ' The tax code comes from the item's SellTaxCodeID through GetTaxCode and
                        ' is written to both TaxCode and FreightTaxCode.
                        Dim taxcode As Object = GetTaxCode(tempdt.Rows(0)("SellTaxCodeID").ToString())

                        builder.Append(taxcode)
                        builder.Append("','")
                        builder.Append(Subtot.ToString())
                        builder.Append("','")
                        builder.Append(salestotal.ToString())
                        builder.Append("','")
                        ' Discount is always written as 0.
                        builder.Append("0','")
                        builder.Append((CDbl(Subtot) * qty).ToString())
                        builder.Append("','")
                        builder.Append((CDbl(salestotal) * qty).ToString())
                        builder.Append("','")
                        builder.Append("Sale " & EscapeSql(name))
                        builder.Append("','")
                        ' GSTAmount is the signed difference IncTaxTotal minus ExTaxTotal, so it
                        ' carries the quantity's sign.
                        builder.Append(((CDbl(salestotal) * qty) - (CDbl(Subtot) * qty)).ToString())
                        builder.Append("','")
                        builder.Append(EscapeSql(code))
                        builder.Append("','")
                        builder.Append(temp.Rows(0)("CardRecordId").ToString())
                        builder.Append("','")
                        builder.Append(taxcode)
                        ' FreightTaxCode
                        builder.Append("','")
                        builder.Append("0")
                        ' FreightExTaxAmount
                        builder.Append("','")
                        builder.Append("0")
                        ' FreightIncTaxAmount
                        builder.Append("','")
                        ' This value slot exists only under multiLocation, matching the column
                        ' list; inventoried items get paramLocation and other items an empty
                        ' location.
                        If multiLocation Then
                            If tempdt.Rows(0)("ItemIsInventoried").ToString() = "Y" Then
                                builder.Append(paramLocation)
                                builder.Append("','")
                            Else
                                builder.Append("','")
                            End If

                        End If

                        builder.Append(termsdt.Rows(0)("ImportPaymentIsDue").ToString())
                        ' Payment is due
                        builder.Append("','")
                        builder.Append("I','")
                        ' Sale status
                        builder.Append("A','")
                        ' Delivery status
                        builder.Append(termsdt.Rows(0)("EarlyPaymentDiscountPercent").ToString())
                        ' PercentDiscount
                        builder.Append("','")
                        ' These strings are compared to numbers through run-time conversion; when
                        ' DiscountDays is 0 and ImportPaymentIsDue is 3 or 5, DiscountDate is
                        ' written into the DiscountDays slot, otherwise 1. E.g. DiscountDays "0"
                        ' with ImportPaymentIsDue "5" writes DiscountDate, while DiscountDays "7"
                        ' writes 1.
                        If (termsdt.Rows(0)("DiscountDays").ToString() = 0) And (termsdt.Rows(0)("IMPORTPAYMENTISDUE").ToString() = 3 Or termsdt.Rows(0)("IMPORTPAYMENTISDUE").ToString() = 5) Then
                            builder.Append(termsdt.Rows(0)("DiscountDate").ToString())
                            builder.Append("','")
                        Else
                            builder.Append("1','")
                        End If


                        ' BalanceDueDays is copied only when it is non-empty and
                        ' ImportPaymentIsDue is 3 or 5, with "EOM" written as 28; e.g. "30" with
                        ' due type 3 writes 30, and any other due type writes 1.
                        If (termsdt.Rows(0)("BalanceDueDays").ToString() <> "") And (termsdt.Rows(0)("IMPORTPAYMENTISDUE").ToString() = "3" Or termsdt.Rows(0)("IMPORTPAYMENTISDUE").ToString() = "5") Then
                            If termsdt.Rows(0)("BalanceDueDays").ToString() = "EOM" Then
                                builder.Append("28")
                            ElseIf termsdt.Rows(0)("BalanceDueDays").ToString() = "" Then
                                builder.Append("1")
                            Else
                                builder.Append(termsdt.Rows(0)("BalanceDueDays").ToString())
                            End If
                        Else
                            builder.Append("1")
                        End If
                        builder.Append("','")
                        ' The sale location code is written into the Job column.
                        builder.Append(EscapeSql(saleslocationcode))
                        builder.Append("','")
                        ' InsertJob runs once per line with the location code and name, so an
                        ' invoice with several lines passes the same pair several times.
                        InsertJob(saleslocationcode, Saleslocation)
                        ' Job

                        builder.Append("0','")
                        ' FreightNonGSTLCTAmount
                        builder.Append("0','")
                        ' FreightGSTAmount
                        builder.Append("0','")
                        ' FreightLCTAmount
                        builder.Append("0','")
                        ' PercentMonthlyCharge
                        ' DiscountDays
                        builder.Append("0')")
                        ' AmountPaid
                    Next
                    ' Closes the parenthesis opened after VALUES, which completes this invoice's
                    ' statement.
                    builder.Append(")")
                    myobstmts.Add(builder.ToString())
                End If
                ' A fresh builder and a reset flag keep each invoice's statement separate from the
                ' next.
                builder = Nothing
                builder = New StringBuilder()
                first = True
            Next
            ' The file is moved only when InsertMyob reports success; on False it stays in place
            ' and False is returned.
            If InsertMyob(myobstmts) Then
                MoveFile(filename)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' The full exception text goes to the status display, then the exception is rethrown
            ' wrapped with the file name, so MoveFile is not reached for a failed file.
            UpdateStatusMessage(ex.ToString())
            Throw New Exception("Error Occurred during processing of file " & filename, ex)
        End Try

    End Function

    ''' <summary>
    ''' Cash-sale variant: it uses the same validation pass and column layout, but every line gets
    ''' paramCashSale as the card name and an empty CustomersNumber, the memo uses the company name,
    ''' and the customer and terms are looked up once per invoice instead of once per line.
    ''' </summary>
    Public Function ImportStep2_SalesCash(ByVal filename As String) As Boolean
        ' Stays False unless InsertMyob succeeds, so the only paths that return True are a
        ' successful insert and move or an empty file.
        Dim succ As Boolean
        Dim myobstmts As New List(Of String)

        Try
            Dim doc As XmlDocument = New XmlDocument()

            doc.Load(filename)
            'REM Reading of the data
            If doc.SelectNodes("/valsavex/Invoice").Count = 0 Then
                MoveFile(filename)
                Return True
            End If
            Dim myxml As XmlNodeList = doc.SelectNodes("/valsavex/Invoice")
            Dim itemscodelist As ArrayList = New ArrayList()
            For Each Invoice As XmlNode In myxml
                Dim xmlList As XmlNodeList = Invoice.SelectNodes("InvoiceAmts")
                For Each node As XmlNode In xmlList
                    Dim itemcode As String = paramMiscStock
                    ' Here the normalised text is tested for emptiness, so an empty ItemCode falls
                    ' back to paramMiscStock in this pass.
                    If node.SelectNodes("ItemCode").Count > 0 AndAlso node.SelectSingleNode("ItemCode").InnerText.Replace("&  ", "& ") <> String.Empty Then
                        itemcode = node.SelectSingleNode("ItemCode").InnerText.Replace("&  ", "& ")
                    End If
                    Dim dt As DataTable = SelectMyob("SELECT * FROM ITEMS where ItemNumber = '" & EscapeSql(itemcode) & "'")
                    If dt.Rows.Count = 0 Then
                        If Not itemscodelist.Contains(itemcode) Then
                            itemscodelist.Add(itemcode)
                        End If
                    End If
                Next
            Next
            CheckException(itemscodelist)

            ' Each invoice gets its own builder and first flag, so no reset is needed between
            ' iterations.
            For Each node As XmlNode In myxml
                Dim temp As DataTable
                Dim builder As StringBuilder = New StringBuilder()

                Dim code, coname, Invno, salesdate, itemcode, ItemPrice, saleslocationcode, Saleslocation As String
                Dim itemdesc, Subtot, salestotal As Object
                Dim tempdt As DataTable

                If node.SelectNodes("InvoiceAmts").Count <> 0 Then
                    builder.AppendLine(("INSERT INTO Import_Item_Sales (CoLastName,InvoiceNumber,SaleDate,CustomersNumber,ItemNumber,Quantity,Description,TaxCode,ExTaxPrice," & _
                    "IncTaxPrice,Discount,ExTaxTotal,IncTaxTotal,Memo,GSTAmount,CardID,RecordID,FreightTaxCode,FreightExTaxAmount," & _
                    "FreightIncTaxAmount,") + IIf(multiLocation, "Location,", "") + _
                            ("PaymentIsDue,SaleStatus,DeliveryStatus,PercentDiscount,DiscountDays,BalanceDueDays,Job,FreightNonGSTLCTAmount,FreightGSTAmount," & _
                            "FreightLCTAmount,PercentMonthlyCharge,AmountPaid)"))
                    builder.Append("VALUES (")
                    ' Local to this invoice, so the first tuple of each statement is written
                    ' without a leading comma.
                    Dim first As Boolean = True

                    Invno = node.SelectSingleNode("Invoiceno").InnerText
                    ' Invoice number 10101 is skipped entirely; the header already appended to
                    ' builder is dropped because this statement is never added to myobstmts.
                    If Invno = "10101" Then
                        Continue For
                    End If
                    ' Reformatting happens after the skip check, so the check compares the raw
                    ' exported number.
                    Invno = ReFormatInvoiceNo(Invno)
                    code = node.SelectSingleNode("CustomerCode").InnerText
                    coname = node.SelectSingleNode("Customer/CoName").InnerText

                    salesdate = node.SelectSingleNode("SaleDate").InnerText
                    saleslocationcode = node.SelectSingleNode("SaleLocationCode").InnerText
                    Saleslocation = node.SelectSingleNode("SaleLocation").InnerText

                    ' The lookup and insert run once per invoice, and a newly inserted card is
                    ' named paramCashSale rather than the customer's own name.
                    temp = InsertSaleCustomer("select * from customers where CARDIDENTIFICATION='" & EscapeSql(code) & "'", _
                                "insert into Import_Customer_Cards (CardId,CoLastName,PaymentIsDue,DiscountDays,BalanceDueDays," & _
                        "PercentDiscount,PercentMonthlyCharge,TaxCode,UseCustomersTaxCode,InvoiceDelivery)" & _
                        "values ('" & EscapeSql(code) & "','" & paramCashSale & "','3','1','1','0','0','GST','Y','P')")

                    ' Loads the misc-stock item so tempdt is set before the loop; the else branch
                    ' below loads the same item again.
                    tempdt = SelectMyob("select * from Items where ItemNumber='" & paramMiscStock & "'")
                    Dim termsdt As DataTable
                    If temp.Rows(0)("TermsId").ToString() = "" Then
                        termsdt = SelectMyob("select * from Terms where TermsId='" & paramDefaultTerms.ToString() & "'")
                    Else
                        termsdt = SelectMyob("select * from Terms where TermsId='" & temp.Rows(0)("TermsId").ToString() & "'")
                    End If


                    For Each Amt As XmlNode In node.SelectNodes("InvoiceAmts")
                        If first Then
                            first = False
                        Else
                            builder.Append(",")
                        End If


                        itemcode = paramMiscStock
                        If (Amt.SelectNodes("ItemCode").Count > 0) Then
                            itemcode = Amt.SelectSingleNode("ItemCode").InnerText.Replace("&  ", "& ")
                        End If


                        ItemPrice = Amt.SelectSingleNode("SalesTotal").InnerText
                        itemdesc = Amt.SelectSingleNode("ItemDescription").InnerText
                        Subtot = Amt.SelectSingleNode("SalesSubtotal").InnerText
                        salestotal = Amt.SelectSingleNode("SalesTotal").InnerText

                        ' Same sign handling as the credit-sale import: amounts are stored
                        ' positive and the sign is carried by the quantity.
                        If (Subtot < 0) Then
                            Subtot = CDbl(Subtot) * -1
                        End If
                        If (salestotal < 0) Then
                            salestotal = CDbl(salestotal) * -1
                        End If

                        builder.Append("('")
                        ' Every cash-sale line uses paramCashSale as CoLastName, whatever the
                        ' customer code is.
                        builder.Append(paramCashSale)

                        builder.Append("','")
                        builder.Append(EscapeSql(Invno))

                        builder.Append("','")
                        builder.Append(CDate(salesdate).ToString(strMyobDateFormat))

                        builder.Append("','")
                        ' CustomersNumber is written empty for cash sales.
                        builder.Append("")

                        builder.Append("','")
                        If itemcode <> "" Then
                            tempdt = SelectMyob("select * from Items where ItemNumber='" & EscapeSql(itemcode) & "'")
                            If tempdt.Rows.Count = 0 Then
                                Throw New InformationException(itemcode & " Item not found in MYOB Items List, Please enter the item in to Myob.")
                            End If
                            builder.Append(EscapeSql(itemcode))
                        Else
                            tempdt = SelectMyob("select * from Items where ItemNumber='" & paramMiscStock & "'")
                            If tempdt.Rows.Count = 0 Then
                                Throw New InformationException(paramMiscStock & " Item not found in MYOB Items List, Please enter the item in to Myob.")
                            End If
                            builder.Append(paramMiscStock)
                        End If

                        builder.Append("','")
                        Dim qty As Integer = 0
                        ' Quantity is 1 for a positive SalesTotal and -1 for zero or negative, as
                        ' in ImportStep2_Sales.
                        qty = IIf(ItemPrice > 0, 1, -1)
                        builder.Append(qty.ToString())
                        builder.Append("','")
                        builder.Append(EscapeSql(itemdesc))
                        builder.Append("','")
                        Dim taxcode As Object = GetTaxCode(tempdt.Rows(0)("SellTaxCodeID").ToString())
                        builder.Append(taxcode)
                        builder.Append("','")

                        builder.Append(Subtot)
                        builder.Append("','")
                        ' IncTaxPrice
                        builder.Append(salestotal)
                        builder.Append("','")
                        ' Discount
                        builder.Append("0','")
                        ' ExTaxTotal
                        builder.Append((CDbl(Subtot) * qty).ToString())
                        builder.Append("','")
                        ' IncTaxTotal
                        builder.Append((CDbl(salestotal) * qty).ToString())
                        builder.Append("','")
                        ' Memo
                        builder.Append("Sale " & EscapeSql(coname))
                        builder.Append("','")
                        ' GSTAmount
                        builder.Append(((CDbl(salestotal) * qty) - (CDbl(Subtot) * qty)).ToString())
                        builder.Append("','")
                        ' CardID
                        builder.Append(EscapeSql(code))
                        builder.Append("','")
                        ' RecordID
                        builder.Append(temp.Rows(0)("CardRecordId").ToString())
                        builder.Append("','")
                        builder.Append(taxcode)
                        ' FreightTaxCode
                        builder.Append("','")
                        builder.Append("0")
                        ' FreightExTaxAmount
                        builder.Append("','")
                        builder.Append("0")
                        ' FreightIncTaxAmount
                        builder.Append("','")
                        ' The Location slot is added only under multiLocation, matching the column
                        ' list built above.
                        If multiLocation Then
                            If tempdt.Rows(0)("ItemIsInventoried").ToString() = "Y" Then
                                builder.Append(paramLocation)
                                builder.Append("','")
                            Else
                                builder.Append("','")
                            End If
                        End If

                        builder.Append(termsdt.Rows(0)("ImportPaymentIsDue").ToString())
                        ' Payment is due
                        builder.Append("','")
                        builder.Append("I','")
                        ' Sale status
                        builder.Append("A','")
                        ' Delivery status
                        builder.Append(termsdt.Rows(0)("EarlyPaymentDiscountPercent").ToString())
                        ' PercentDiscount
                        builder.Append("','")
                        ' Same Terms rules as the credit-sale import: DiscountDate is used only
                        ' when DiscountDays is 0 and the due type is 3 or 5.
                        If (termsdt.Rows(0)("DiscountDays").ToString() = 0) And (termsdt.Rows(0)("IMPORTPAYMENTISDUE").ToString() = 3 Or termsdt.Rows(0)("IMPORTPAYMENTISDUE").ToString() = 5) Then
                            builder.Append(termsdt.Rows(0)("DiscountDate").ToString())
                            builder.Append("','")
                        Else
                            builder.Append("1','")
                        End If


                        If (termsdt.Rows(0)("BalanceDueDays").ToString() <> "") And (termsdt.Rows(0)("IMPORTPAYMENTISDUE").ToString() = "3" Or termsdt.Rows(0)("IMPORTPAYMENTISDUE").ToString() = "5") Then
                            If termsdt.Rows(0)("BalanceDueDays").ToString() = "EOM" Then
                                builder.Append("28")
                            ElseIf termsdt.Rows(0)("BalanceDueDays").ToString() = "" Then
                                builder.Append("1")
                            Else
                                builder.Append(termsdt.Rows(0)("BalanceDueDays").ToString())
                            End If
                        Else
                            builder.Append("1")
                        End If
                        builder.Append("','")
                        builder.Append(EscapeSql(saleslocationcode))
                        builder.Append("','")
                        ' Job
                        InsertJob(saleslocationcode, Saleslocation)

                        builder.Append("0','")
                        ' FreightNonGSTLCTAmount
                        builder.Append("0','")
                        ' FreightGSTAmount
                        builder.Append("0','")
                        ' FreightLCTAmount
                        builder.Append("0','")
                        ' PercentMonthlyCharge
                        ' DiscountDays
                        builder.Append("0')")
                        ' AmountPaid
                    Next
                    ' Closes the VALUES list for this invoice; the builder is discarded afterwards
                    ' because each invoice creates its own.
                    builder.Append(")")
                    myobstmts.Add(builder.ToString())
                    builder = Nothing
                End If
            Next
            ' The file is moved and succ set only when InsertMyob reports success, otherwise the
            ' file stays where it is.
            If InsertMyob(myobstmts) Then
                MoveFile(filename)
                succ = True
            End If

        Catch ex As Exception
            UpdateStatusMessage(ex.ToString())
            Throw New Exception("Error Occurred during processing of file " & filename, ex)
        End Try
        ' Returns True only after a successful insert and move, and False when InsertMyob reports
        ' failure.
        Return succ
    End Function


End Class
