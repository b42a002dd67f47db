Imports WindowsApplication1.MyClass1
Imports System.Text
Imports System.Reflection
Imports System.IO
Imports System.Xml
Imports System.Net.Mail
Imports WindowsApplication1.TaskSchedulerAPI

Partial Public Class Download
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Turns one XML file of carrier invoices into staging inserts in two passes. The first pass
    ''' checks item codes from the rebate, commission and add/deduct sections of every invoice
    ''' against the ITEMS table. The second pass builds one multi-row INSERT INTO Import_Item_Sales
    ''' per invoice: one row for each amounts section (rebate, commission, add/deduct, bonus) whose
    ''' subtotal is non-zero, or a single miscellaneous-stock row when none of the four sections
    ''' exist. The file is moved only when InsertMyob returns True, or when the file holds no
    ''' invoices.
    ''' </summary>
    Public Function ImportStep2_SalesCarrier(ByVal fileName As String) As Boolean

        ' Any exception raised below, including the InformationException thrown for a missing item
        ' or missing payment terms, lands in the Catch at the end, which reports it and rethrows
        ' it wrapped with the file name; InsertMyob is then never reached, so no invoice from a
        ' failing file is sent.
        Try
            ' Reassigned for each invoice in the second pass, so they hold only the current
            ' invoice's number and date text.
            Dim invoiceno As String
            Dim SaleDate As String

            ' One SQL string per invoice, in document order; the whole list is handed to
            ' InsertMyob in a single call after every invoice has been built.
            Dim results As New List(Of String)
            Dim oXML As XmlDocument = New XmlDocument()
            ' Load parses the whole file at once; a missing file or malformed XML throws here and
            ' goes straight to the Catch.
            oXML.Load(fileName)
            ' A file with no Invoice element under the valsavex root counts as processed: it is
            ' moved away and True is returned without any MYOB lookup or insert.
            If oXML.SelectNodes("/valsavex/Invoice").Count = 0 Then
                MoveFile(fileName)
                Return True
            End If
            ' ItemCode is an Object, so the comparisons with empty text, the Contains check and
            ' the string concatenation in the exception messages below all run late-bound on
            ' whatever string was last assigned.
            Dim ItemCode As Object
            Dim Invoices As XmlNode
            Dim Nodes As XmlNodeList
            ' Item codes with no ITEMS row, gathered from every invoice in the first pass, each
            ' code kept once.
            Dim arrItemCodeErr As ArrayList
            ' The same node list is walked twice, first to validate item codes and then to build
            ' SQL, so both passes see the invoices in the same order.
            Nodes = oXML.SelectNodes("/valsavex/Invoice")
            arrItemCodeErr = New ArrayList

            ' Set per invoice in the second pass; the location code is handed to InsertJob
            ' together with the location name and is also written as the Job value of every row of
            ' that invoice.
            Dim LocationCodeValsaVex As String
            Dim LocationName As String

            ' dtMyob is reused for every ITEMS lookup and, while a row is being built, holds that
            ' row's item, whose SellTaxCodeID and ItemIsInventoried are read; dtMyob2 holds the
            ' payment terms of the current invoice's card.
            Dim dtMyob As DataTable
            Dim dtMyob2 As DataTable
            ' Holds what InsertSaleCustomer returns for the current carrier; only TermsId of its
            ' first row is read.
            Dim CustomerCardDetail As DataTable
            ' First pass, read-only: for the rebate, commission and add/deduct sections that have
            ' an ItemCode child, the code is looked up in ITEMS and unknown codes are collected.
            ' BonusAmts codes are not checked here; they are only verified when their row is built
            ' in the second pass.
            For Each Invoices In Nodes

                'Rebate
                If Not Invoices.SelectSingleNode("RebateAmts/ItemCode") Is Nothing Then

                    If Invoices.SelectSingleNode("RebateAmts/ItemCode").InnerText IsNot Nothing Then
                        ' Collapses an ampersand followed by two spaces into an ampersand and one
                        ' space before the lookup; for example "A &  B" becomes "A & B". The
                        ' second pass applies the same replacement to rebate, commission and
                        ' add/deduct codes, so both passes look up the same text.
                        ItemCode = Invoices.SelectSingleNode("RebateAmts/ItemCode").InnerText.Replace("&  ", "& ")
                        ' An empty rebate code is checked as the miscellaneous stock item, which
                        ' is also the item the second pass writes when the rebate code is empty.
                        If ItemCode = "" Then ItemCode = paramMiscStock
                        ' When the invoice also has its own top-level ItemCode element, that code
                        ' is checked instead of the section's code; the second pass writes only
                        ' the section's code.
                        If Invoices.SelectNodes("ItemCode").Count > 0 Then
                            ItemCode = Invoices.SelectSingleNode("ItemCode").InnerText.Replace("&  ", "& ")
                        End If
                        ' Single quotes are doubled so the code can sit inside the SQL string
                        ' literal; for example 12'A is sent as 12''A.
                        dtMyob = Me.SelectMyob("SELECT * FROM ITEMS where ItemNumber = '" + CStr(ItemCode).Replace("'", "''") + "'")
                        If dtMyob.Rows.Count = 0 Then
                            ' Contains keeps each unknown code once, even when several invoices or
                            ' sections share it.
                            If arrItemCodeErr.Contains(ItemCode) = False Then
                                arrItemCodeErr.Add(ItemCode)
                            End If
                        End If
                    End If
                End If

                'Commission
                If Not Invoices.SelectSingleNode("CommissionAmts/ItemCode") Is Nothing Then

                    If Invoices.SelectSingleNode("CommissionAmts/ItemCode").InnerText IsNot Nothing Then
                        ' Same check as the rebate block, except that an empty commission code is
                        ' looked up as it stands rather than replaced by the miscellaneous item.
                        ItemCode = Invoices.SelectSingleNode("CommissionAmts/ItemCode").InnerText.Replace("&  ", "& ")
                        If Invoices.SelectNodes("ItemCode").Count > 0 Then
                            ItemCode = Invoices.SelectSingleNode("ItemCode").InnerText.Replace("&  ", "& ")
                        End If
                        dtMyob = Me.SelectMyob("SELECT * FROM ITEMS where ItemNumber = '" + CStr(ItemCode).Replace("'", "''") + "'")
                        If dtMyob.Rows.Count = 0 Then
                            If arrItemCodeErr.Contains(ItemCode) = False Then
                                arrItemCodeErr.Add(ItemCode)
                            End If
                        End If
                    End If
                End If
                'AddDed
                If Not Invoices.SelectSingleNode("AddDedAmts/ItemCode") Is Nothing Then

                    If Invoices.SelectSingleNode("AddDedAmts/ItemCode").InnerText IsNot Nothing Then
                        ' Add/deduct codes follow the commission rule: an empty code gets no
                        ' fallback, and a top-level ItemCode still takes precedence.
                        ItemCode = Invoices.SelectSingleNode("AddDedAmts/ItemCode").InnerText.Replace("&  ", "& ")
                        If Invoices.SelectNodes("ItemCode").Count > 0 Then
                            ItemCode = Invoices.SelectSingleNode("ItemCode").InnerText.Replace("&  ", "& ")
                        End If
                        dtMyob = Me.SelectMyob("SELECT * FROM ITEMS where ItemNumber = '" + CStr(ItemCode).Replace("'", "''") + "'")
                        If dtMyob.Rows.Count = 0 Then
                            If arrItemCodeErr.Contains(ItemCode) = False Then
                                arrItemCodeErr.Add(ItemCode)
                            End If
                        End If
                    End If
                End If

            Next

            ' CheckException receives the complete list of unknown codes only after every invoice
            ' has been scanned and before any SQL is built, so all missing codes in the file are
            ' handed over together.
            CheckException(arrItemCodeErr)

            ' Second pass: each invoice yields one INSERT statement with one row per qualifying
            ' section, so an invoice can add up to four rows, or a single miscellaneous row when
            ' it has none of the four sections.
            For Each Invoices In Nodes

                Dim sql As New System.Text.StringBuilder
                With sql
                    ' Declared inside the loop, so it starts True for every invoice: the first row
                    ' written for an invoice is preceded by the column list and "VALUES (", and
                    ' each later row only by a comma.
                    Dim firstline As Boolean = True

                    ' CustomerCode, Invoiceno, SaleDate, SaleLocationCode and SaleLocation must
                    ' all be present; SelectSingleNode gives Nothing for a missing element, and
                    ' reading InnerText then throws, which fails the whole file.
                    Dim customercardID As String = Invoices.SelectSingleNode("CustomerCode").InnerText
                    invoiceno = Invoices.SelectSingleNode("Invoiceno").InnerText
                    ' The reformatted number is the one written to InvoiceNumber in every row of
                    ' this invoice and named in the status message below.
                    invoiceno = ReFormatInvoiceNo(invoiceno)
                    SaleDate = Invoices.SelectSingleNode("SaleDate").InnerText
                    LocationCodeValsaVex = Invoices.SelectSingleNode("SaleLocationCode").InnerText
                    LocationName = Invoices.SelectSingleNode("SaleLocation").InnerText

                    ' An empty carrier code is not an error: the sale is booked to the card
                    ' "Unknown Carrier", and the status message names the invoice so it can be
                    ' found later.
                    If customercardID = "" Then
                        Me.UpdateStatusMessage("There is no carrier assigned to the transaction " & invoiceno & " in ValsaVex.  This transaction has been allocated to the 'Unknown Carrier' customer account")
                        customercardID = "Unknown Carrier"
                    End If

                    ' IDs over 15 characters stop the whole file before any card lookup; the
                    ' fallback "Unknown Carrier" has exactly 15 characters and passes.
                    If customercardID.Length > 15 Then
                        Throw New System.Exception(String.Format("CartID -'{0}' exceed the maximum (15) characters", customercardID))
                    End If
                    ' InsertSaleCustomer gets two statements: a lookup of the card by
                    ' CARDIDENTIFICATION, and an insert into Import_Customer_Cards that uses the
                    ' carrier ID as both CardId and CoLastName, with fixed values for the payment,
                    ' discount, tax and delivery fields. The code after it reads Rows(0), so the
                    ' returned table must hold at least one row or an exception ends the file.
                    CustomerCardDetail = Me.InsertSaleCustomer("select * from customers where CARDIDENTIFICATION='" + customercardID.Replace("'", "''") + "'", _
                        "insert into Import_Customer_Cards (CardId,CoLastName,PaymentIsDue,DiscountDays,BalanceDueDays,PercentDiscount,PercentMonthlyCharge,TaxCode,UseCustomersTaxCode,InvoiceDelivery)values ('" + customercardID.Replace("'", "''") + "','" + customercardID.Replace("'", "''") + "','3','1','1','0','0','GST','Y','P')")


                    ' A card with an empty TermsId uses the terms record named by
                    ' paramDefaultTerms; otherwise the card's own terms are read. An empty result
                    ' is not caught here but only when the invoice's first row reaches its
                    ' PaymentIsDue value, so an invoice that writes no row never trips that check.
                    If CustomerCardDetail.Rows(0)("TermsId").ToString = "" Then
                        dtMyob2 = SelectMyob("select * from Terms where TermsId='" + paramDefaultTerms.ToString + "'")
                    Else
                        dtMyob2 = SelectMyob("select * from Terms where TermsId='" + CustomerCardDetail.Rows(0)("TermsId").ToString + "'")

                    End If

                    ' Rebate row. Once the section exists, it must contain SalesSubtotal and
                    ' SalesTotal, because both are read immediately.
                    If Invoices.SelectNodes("RebateAmts").Count > 0 Then
                        Dim RebateTaxEx As Object = Invoices.SelectSingleNode("RebateAmts/SalesSubtotal").InnerText
                        Dim RebateTaxIn As Object = Invoices.SelectSingleNode("RebateAmts/SalesTotal").InnerText

                        ' The subtotal is still text, and comparing it with 0 converts it to a
                        ' number: "0" or "0.00" skips the row, and non-numeric text throws. The
                        ' skip test uses the tax-exclusive subtotal, while the sign of Qty below
                        ' comes from the tax-inclusive total.
                        If RebateTaxEx <> 0 Then
                            If firstline Then
                                ' The column list includes Location only when multiLocation is
                                ' set; the multiLocation block further down appends a Location
                                ' value in the same position, so the two must stay in step. The
                                ' header text is identical in all five sections, and whichever
                                ' section writes first for the invoice supplies it.
                                .AppendLine("INSERT INTO Import_Item_Sales (CoLastName,InvoiceNumber,SaleDate,CustomersNumber,ItemNumber,Quantity,Description,TaxCode,ExTaxPrice,IncTaxPrice,Discount,ExTaxTotal,IncTaxTotal,Memo,GSTAmount,CardID,FreightTaxCode,FreightExTaxAmount,FreightIncTaxAmount," + IIf(multiLocation, "Location,", "") + "PaymentIsDue,SaleStatus,DeliveryStatus,PercentDiscount,DiscountDays,BalanceDueDays,Job,FreightNonGSTLCTAmount,FreightGSTAmount,FreightLCTAmount,PercentMonthlyCharge,AmountPaid)")
                                .Append("VALUES (")

                                ' Cleared so that the next row of this invoice, from any later
                                ' section, gets a comma instead of a second header.
                                firstline = False
                            Else
                                .Append(",")
                            End If

                            ' Each row is written as a quoted tuple, and every field ends with the
                            ' "','" separator, which closes its value and opens the next one.
                            .Append("('")

                            'CoLastName
                            .Append(customercardID.Replace("'", "''"))
                            .Append("','")

                            'InvoiceNumber
                            .Append(invoiceno.Replace("'", "''"))
                            ' The sale date written next is parsed by CDate under the current
                            ' culture and reformatted with strMyobDateFormat; text that CDate
                            ' cannot read throws.
                            .Append("','")

                            'SaleDate
                            .Append(CDate(SaleDate).ToString(strMyobDateFormat))
                            ' CustomersNumber, written next, is always empty.
                            .Append("','")

                            'CustomerNumber
                            .Append("")
                            .Append("','")

                            'ItemNumber
                            ItemCode = Invoices.SelectSingleNode("RebateAmts/ItemCode").InnerText.Replace("&  ", "& ")
                            ' The miscellaneous item is looked up first so that dtMyob holds its
                            ' row for the empty-code case; a non-empty code replaces it with that
                            ' item's own row.
                            dtMyob = Me.SelectMyob("select * from Items where ItemNumber='" + paramMiscStock.Replace("'", "''") + "'")
                            If ItemCode <> "" Then
                                ' The lookup is repeated here even after the first pass and throws
                                ' on the first missing code, so no row is ever written with an
                                ' item that ITEMS lacks.
                                dtMyob = SelectMyob("select * from Items where ItemNumber='" + CStr(ItemCode).Replace("'", "''") + "'")
                                If dtMyob.Rows.Count = 0 Then
                                    Throw New InformationException(" " + ItemCode + "  Item not found in MYOB Items List, Please enter the item in to Myob.")
                                End If
                                ' The section's code is written as ItemNumber, quote-escaped,
                                ' matching the row now held in dtMyob.
                                .Append(CStr(ItemCode).Replace("'", "''"))
                            Else
                                ' With an empty rebate code, the row is booked to paramMiscStock,
                                ' and the file stops if that item is missing from ITEMS as well.
                                If dtMyob.Rows.Count = 0 Then
                                    Throw New InformationException(paramMiscStock + " Item not found in MYOB Items List, Please enter the item in to Myob.")
                                End If
                                .Append(paramMiscStock)
                            End If

                            .Append("','")

                            'QtySold
                            Dim Qty As Integer
                            ' Qty is +1 when SalesTotal is positive and -1 otherwise, including a
                            ' total of exactly zero.
                            Dim RebateTotal As Object = Invoices.SelectSingleNode("RebateAmts/SalesTotal").InnerText
                            ' For SalesSubtotal "-10" and SalesTotal "-11": Qty is -1, the prices
                            ' below become 10 and 11, ExTaxTotal is -10, IncTaxTotal is -11 and
                            ' GSTAmount is -11 - (-10) = -1. The sign therefore lives in Qty and
                            ' the totals, not in the prices.
                            Qty = IIf(CDbl(RebateTotal) > 0, 1, -1)
                            .Append(Qty)
                            .Append("','")

                            'Description
                            .Append(Invoices.SelectSingleNode("RebateAmts/ItemDescription").InnerText.Replace("'", "''"))
                            .Append("','")

                            'taxcode
                            Dim TaxCode As Object
                            ' The item's SellTaxCodeID from ITEMS is mapped by GetTaxCode, and the
                            ' same value is written again as FreightTaxCode.
                            TaxCode = GetTaxCode(dtMyob.Rows(0)("SellTaxCodeID").ToString)
                            .Append(TaxCode)
                            .Append("','")

                            'exTaxPrice
                            If RebateTaxEx < 0 Then
                                ' Both prices are turned into magnitudes. The late-bound < 0 test
                                ' converts the text first, and a value that is not negative stays
                                ' as the original text.
                                RebateTaxEx = CDbl(RebateTaxEx) * -1
                            End If
                            If RebateTaxIn < 0 Then
                                RebateTaxIn = CDbl(RebateTaxIn) * -1
                            End If

                            ' Prices go out as magnitudes; the totals multiply them by Qty, and
                            ' GSTAmount is the difference between those two totals.
                            .Append(RebateTaxEx)
                            .Append("','")

                            'IncTaxPrice
                            .Append(RebateTaxIn)
                            .Append("','")

                            'Discount
                            .Append("0','")

                            'ExtaxTotal
                            .Append((CDbl(RebateTaxEx) * Qty).ToString)
                            .Append("','")

                            'IncTaxTotal
                            .Append((CDbl(RebateTaxIn) * Qty).ToString)
                            .Append("','")

                            'memo
                            .Append("Carrier " + customercardID.Replace("'", "''"))
                            .Append("','")

                            'GSTAMount
                            .Append((CDbl(RebateTaxIn) * Qty - CDbl(RebateTaxEx) * Qty).ToString)
                            .Append("','")

                            'CardID
                            .Append(customercardID.Replace("'", "''"))
                            .Append("','")

                            'Freight tax code
                            .Append(TaxCode)
                            .Append("','")

                            'Freight exTax
                            .Append("0")
                            .Append("','")

                            'Freight ICExTax
                            .Append("0")
                            .Append("','")

                            ' Only when multiLocation is set, to match the optional Location
                            ' column: inventoried items (ItemIsInventoried "Y") get paramLocation,
                            ' and any other item gets an empty value.
                            If multiLocation Then
                                'location
                                If dtMyob.Rows(0)("ItemIsInventoried").ToString = "Y" Then
                                    .Append(paramLocation)
                                    .Append("','")
                                Else
                                    ' A non-inventoried item still fills the Location slot with an
                                    ' empty value, so the value count matches the column list.
                                    .Append("','")
                                End If
                            End If

                            'Payment is Due
                            If dtMyob2.Rows.Count = 0 Then
                                ' Raised when the terms lookup found nothing, whether the TermsId
                                ' came from the card or from paramDefaultTerms; it stops the whole
                                ' file.
                                Throw New InformationException("Incorrect default payment termse specified.  Please change your default payment terms in the Map settings.' ", "")
                            End If
                            ' PaymentIsDue comes from the terms row's ImportPaymentIsDue, and the
                            ' values 3 and 5 of that field decide the DiscountDays and
                            ' BalanceDueDays values below.
                            .Append(dtMyob2.Rows(0)("ImportPaymentIsDue").ToString)
                            .Append("','")

                            'SaleStatus
                            .Append("I','")

                            'DeliveryStatus
                            .Append("A','")

                            'PercentageDiscount
                            .Append(dtMyob2.Rows(0)("EarlyPaymentDiscountPercent").ToString)
                            .Append("','")

                            'DiscountDays
                            If (dtMyob2.Rows(0)("DiscountDays").ToString = 0) And ((dtMyob2.Rows(0)("IMPORTPAYMENTISDUE").ToString = 3) Or (dtMyob2.Rows(0)("IMPORTPAYMENTISDUE").ToString = 5)) Then
                                ' Reached only when the terms have DiscountDays 0 and
                                ' ImportPaymentIsDue 3 or 5; DiscountDate is then written in the
                                ' DiscountDays column. Here the text fields are compared with
                                ' numbers, so they are converted first; a value such as "03"
                                ' matches here but not in the text comparison of BalanceDueDays
                                ' below. And and Or evaluate every operand.
                                .Append(dtMyob2.Rows(0)("DiscountDate").ToString)
                                .Append("','")
                            Else
                                ' Any other terms get a DiscountDays of 1, and this branch carries
                                ' its own separator.
                                .Append("1','")
                            End If


                            'BalanceDueDays 
                            If (dtMyob2.Rows(0)("BalanceDueDays").ToString <> "") And ((dtMyob2.Rows(0)("IMPORTPAYMENTISDUE").ToString = "3") Or (dtMyob2.Rows(0)("IMPORTPAYMENTISDUE").ToString = "5")) Then
                                ' Applies only when BalanceDueDays is non-empty and
                                ' ImportPaymentIsDue is the text "3" or "5": "EOM" is written as
                                ' 28, and any other value is copied as it stands, so "30" is
                                ' written as 30.
                                If dtMyob2.Rows(0)("BalanceDueDays").ToString = "EOM" Then
                                    .Append("28")
                                Else
                                    If dtMyob2.Rows(0)("BalanceDueDays").ToString = "" Then
                                        .Append("1")
                                    Else
                                        .Append(dtMyob2.Rows(0)("BalanceDueDays").ToString)
                                    End If
                                End If
                            Else
                                ' All other terms get a BalanceDueDays of 1.
                                .Append("1")
                            End If
                            ' This separator follows BalanceDueDays in every branch above, which
                            ' is why those branches append none of their own, unlike the
                            ' DiscountDays branches.
                            .Append("','")

                            ' InsertJob runs for every row written, so an invoice with several
                            ' rows calls it several times with the same location code and name.
                            InsertJob(LocationCodeValsaVex, LocationName)

                            ' The Job value is the sale location code, quote-escaped; the fixed
                            ' zero freight, monthly charge and amount-paid values that follow
                            ' close the row.
                            .Append(LocationCodeValsaVex.Replace("'", "''"))
                            .Append("','")

                            'FreightnonGSTLCT
                            .Append("0','")

                            'FreightGST
                            .Append("0','")

                            'FreightLCT
                            .Append("0','")

                            'PercentageofMontlyCharge
                            .Append("0','")

                            'AmountPaid
                            .Append("0')")
                        End If
                    End If

                    'Commission
                    If Invoices.SelectNodes("CommissionAmts").Count > 0 Then
                        ' Commission row: built like the rebate row, with the differences in how
                        ' the item number is chosen.
                        Dim CommissionTaxEx As Object = Invoices.SelectSingleNode("CommissionAmts/SalesSubtotal").InnerText
                        Dim CommissionTaxIn As Object = Invoices.SelectSingleNode("CommissionAmts/SalesTotal").InnerText

                        ' A zero commission subtotal skips the row. The shared firstline flag
                        ' means that if no rebate row was written, this row writes the header.
                        If CommissionTaxEx <> 0 Then
                            If firstline Then
                                .AppendLine("INSERT INTO Import_Item_Sales (CoLastName,InvoiceNumber,SaleDate,CustomersNumber,ItemNumber,Quantity,Description,TaxCode,ExTaxPrice,IncTaxPrice,Discount,ExTaxTotal,IncTaxTotal,Memo,GSTAmount,CardID,FreightTaxCode,FreightExTaxAmount,FreightIncTaxAmount," + IIf(multiLocation, "Location,", "") + "PaymentIsDue,SaleStatus,DeliveryStatus,PercentDiscount,DiscountDays,BalanceDueDays,Job,FreightNonGSTLCTAmount,FreightGSTAmount,FreightLCTAmount,PercentMonthlyCharge,AmountPaid)")
                                .Append("VALUES (")
                                firstline = False
                            Else
                                .Append(",")
                            End If

                            .Append("('")

                            'CoLastName
                            .Append(customercardID.Replace("'", "''"))
                            .Append("','")

                            'InvoiceNumber
                            .Append(invoiceno.Replace("'", "''"))
                            .Append("','")

                            'SaleDate
                            .Append(CDate(SaleDate).ToString(strMyobDateFormat))
                            .Append("','")

                            'CustomerNumber
                            .Append("")
                            .Append("','")

                            'ItemNumber
                            ItemCode = Invoices.SelectSingleNode("CommissionAmts/ItemCode").InnerText.Replace("&  ", "& ")
                            ' The commission code is used as it stands, with no fallback to
                            ' paramMiscStock, so an empty code is looked up as empty and throws
                            ' when ITEMS has no such item.
                            dtMyob = Me.SelectMyob("select * from Items where ItemNumber='" + CStr(ItemCode).Replace("'", "''") + "'")
                            If dtMyob.Rows.Count = 0 Then
                                Throw New InformationException(ItemCode + "  stock item is missing from MYOB.  Please create it within MYOB ")
                            End If
                            .Append(CStr(ItemCode).Replace("'", "''"))
                            .Append("','")

                            'QtySold
                            Dim Qty As Integer
                            Dim CommissionTotal As Object = Invoices.SelectSingleNode("CommissionAmts/SalesTotal").InnerText
                            ' Same sign rule as the rebate row: a positive SalesTotal gives 1, and
                            ' zero or negative gives -1.
                            Qty = IIf(CDbl(CommissionTotal) > 0, 1, -1)
                            .Append(Qty)
                            .Append("','")

                            'Description
                            .Append(Invoices.SelectSingleNode("CommissionAmts/ItemDescription").InnerText.Replace("'", "''"))
                            .Append("','")
                            Dim TaxCode As Object
                            TaxCode = GetTaxCode(dtMyob.Rows(0)("SellTaxCodeID").ToString)
                            .Append(TaxCode)
                            .Append("','")
                            ' For SalesSubtotal "25" and SalesTotal "27.5", Qty is 1, and the row
                            ' carries prices 25 and 27.5, totals 25 and 27.5, and GSTAmount 2.5.
                            If CommissionTaxEx < 0 Then
                                CommissionTaxEx = CDbl(CommissionTaxEx) * -1
                            End If
                            If CommissionTaxIn < 0 Then
                                CommissionTaxIn = CDbl(CommissionTaxIn) * -1
                            End If
                            'exTaxPrice
                            .Append(CommissionTaxEx)
                            .Append("','")

                            'IncTaxPrice
                            .Append(CommissionTaxIn)
                            .Append("','")

                            'Discount
                            .Append("0','")

                            'ExtaxTotal
                            .Append((CDbl(CommissionTaxEx) * Qty).ToString)
                            .Append("','")

                            'IncTaxTotal
                            .Append((CDbl(CommissionTaxIn) * Qty).ToString)
                            .Append("','")

                            'memo
                            .Append("Carrier " + customercardID.Replace("'", "''"))
                            .Append("','")

                            'GSTAMount
                            .Append((CDbl(CommissionTaxIn) * Qty - CDbl(CommissionTaxEx) * Qty).ToString)
                            .Append("','")

                            'CardID
                            .Append(customercardID.Replace("'", "''"))
                            .Append("','")

                            'Freight tax code
                            .Append(TaxCode)
                            .Append("','")

                            'Freight exTax
                            .Append("0")
                            .Append("','")

                            'Freight ICExTax
                            .Append("0")
                            .Append("','")


                            ' The item here is the commission item, so Location depends on whether
                            ' that item is inventoried, independently of the other rows of the
                            ' invoice.
                            If multiLocation Then
                                'location
                                If dtMyob.Rows(0)("ItemIsInventoried").ToString = "Y" Then
                                    .Append(paramLocation)
                                    .Append("','")
                                Else
                                    .Append("','")
                                End If
                            End If


                            'Payment is Due
                            If dtMyob2.Rows.Count = 0 Then
                                ' dtMyob2 was loaded once per invoice, so this is the same terms
                                ' check as the rebate row, and whichever row is written first
                                ' raises it.
                                Throw New InformationException("Incorrect default payment termse specified.  Please change your default payment terms in the Map settings.' ", "")
                            End If
                            .Append(dtMyob2.Rows(0)("ImportPaymentIsDue").ToString)
                            .Append("','")

                            'SaleStatus
                            .Append("I','")

                            'DeliveryStatus
                            .Append("A','")

                            'PercentageDiscount
                            .Append(dtMyob2.Rows(0)("EarlyPaymentDiscountPercent").ToString)
                            .Append("','")

                            'DiscountDays
                            If (dtMyob2.Rows(0)("DiscountDays").ToString = 0) And ((dtMyob2.Rows(0)("IMPORTPAYMENTISDUE").ToString = 3) Or (dtMyob2.Rows(0)("IMPORTPAYMENTISDUE").ToString = 5)) Then
                                ' Written only for terms with DiscountDays 0 and
                                ' ImportPaymentIsDue 3 or 5, as in the rebate row.
                                .Append(dtMyob2.Rows(0)("DiscountDate").ToString)
                                .Append("','")
                            Else
                                .Append("1','")
                            End If


                            'BalanceDueDays 
                            If (dtMyob2.Rows(0)("BalanceDueDays").ToString <> "") And ((dtMyob2.Rows(0)("IMPORTPAYMENTISDUE").ToString = "3") Or (dtMyob2.Rows(0)("IMPORTPAYMENTISDUE").ToString = "5")) Then
                                ' "EOM" maps to 28 here too; other non-empty values are copied.
                                If dtMyob2.Rows(0)("BalanceDueDays").ToString = "EOM" Then
                                    .Append("28")
                                Else
                                    If dtMyob2.Rows(0)("BalanceDueDays").ToString = "" Then
                                        .Append("1")
                                    Else
                                        .Append(dtMyob2.Rows(0)("BalanceDueDays").ToString)
                                    End If
                                End If
                            Else
                                .Append("1")
                            End If
                            .Append("','")

                            ' Called again for this row with the same arguments, even when the
                            ' rebate row of the same invoice has already passed them.
                            InsertJob(LocationCodeValsaVex, LocationName)

                            .Append(LocationCodeValsaVex.Replace("'", "''"))
                            .Append("','")

                            'FreightnonGSTLCT
                            .Append("0','")

                            'FreightGST
                            .Append("0','")

                            'FreightLCT
                            .Append("0','")

                            'PercentageofMontlyCharge
                            .Append("0','")

                            'AmountPaid
                            .Append("0')")

                        End If
                    End If


                    'side line
                    If Invoices.SelectNodes("AddDedAmts").Count > 0 Then
                        ' Add/deduct row, laid out like the others, with amounts taken from
                        ' AddDedAmts.
                        Dim SidelineTaxEx As Object = Invoices.SelectSingleNode("AddDedAmts/SalesSubtotal").InnerText
                        Dim SidelineTaxIn As Object = Invoices.SelectSingleNode("AddDedAmts/SalesTotal").InnerText

                        ' A zero subtotal skips this row even when SalesTotal is non-zero.
                        If SidelineTaxEx <> 0 Then
                            If firstline Then
                                .AppendLine("INSERT INTO Import_Item_Sales (CoLastName,InvoiceNumber,SaleDate,CustomersNumber,ItemNumber,Quantity,Description,TaxCode,ExTaxPrice,IncTaxPrice,Discount,ExTaxTotal,IncTaxTotal,Memo,GSTAmount,CardID,FreightTaxCode,FreightExTaxAmount,FreightIncTaxAmount," + IIf(multiLocation, "Location,", "") + "PaymentIsDue,SaleStatus,DeliveryStatus,PercentDiscount,DiscountDays,BalanceDueDays,Job,FreightNonGSTLCTAmount,FreightGSTAmount,FreightLCTAmount,PercentMonthlyCharge,AmountPaid)")
                                .Append("VALUES (")
                                firstline = False
                            Else
                                .Append(",")
                            End If

                            .Append("('")

                            'CoLastName
                            .Append(customercardID.Replace("'", "''"))
                            .Append("','")

                            'InvoiceNumber
                            .Append(invoiceno.Replace("'", "''"))
                            .Append("','")

                            'SaleDate
                            .Append(CDate(SaleDate).ToString(strMyobDateFormat))
                            .Append("','")

                            'CustomerNumber
                            .Append("")
                            .Append("','")

                            'ItemNumber
                            ItemCode = Invoices.SelectSingleNode("AddDedAmts/ItemCode").InnerText.Replace("&  ", "& ")
                            ' No fallback for an empty code here either; the lookup must find the
                            ' item or the file stops.
                            dtMyob = Me.SelectMyob("select * from Items where ItemNumber='" + CStr(ItemCode).Replace("'", "''") + "'")
                            If dtMyob.Rows.Count = 0 Then
                                Throw New InformationException(ItemCode + "  stock item is missing from MYOB.  Please create it within MYOB ", "")
                            End If
                            .Append(CStr(ItemCode).Replace("'", "''"))
                            .Append("','")

                            'QtySold
                            Dim Qty As Integer
                            Dim SidelineTotal As Object = Invoices.SelectSingleNode("AddDedAmts/SalesTotal").InnerText
                            ' Qty is -1 for a zero or negative SalesTotal, so a deduction with
                            ' SalesTotal "-5" produces negative totals from positive prices.
                            Qty = IIf(CDbl(SidelineTotal) > 0, 1, -1)
                            .Append(Qty)
                            .Append("','")

                            'Description
                            .Append(Invoices.SelectSingleNode("AddDedAmts/ItemDescription").InnerText.Replace("'", "''"))
                            .Append("','")
                            Dim TaxCode As Object
                            ' The tax code comes from this row's own item, so rows of the same
                            ' invoice can carry different tax codes.
                            TaxCode = GetTaxCode(dtMyob.Rows(0)("SellTaxCodeID").ToString)
                            .Append(TaxCode)
                            .Append("','")
                            If SidelineTaxEx < 0 Then
                                SidelineTaxEx = CDbl(SidelineTaxEx) * -1
                            End If
                            If SidelineTaxIn < 0 Then
                                SidelineTaxIn = CDbl(SidelineTaxIn) * -1
                            End If
                            'exTaxPrice
                            .Append(SidelineTaxEx)
                            .Append("','")

                            'IncTaxPrice
                            .Append(SidelineTaxIn)
                            .Append("','")

                            'Discount
                            .Append("0','")

                            'ExtaxTotal
                            .Append((CDbl(SidelineTaxEx) * Qty).ToString)
                            .Append("','")

                            'IncTaxTotal
                            .Append((CDbl(SidelineTaxIn) * Qty).ToString)
                            .Append("','")

                            'memo
                            .Append("Carrier " + customercardID.Replace("'", "''"))
                            .Append("','")

                            'GSTAMount
                            .Append((CDbl(SidelineTaxIn) * Qty - CDbl(SidelineTaxEx) * Qty).ToString)
                            .Append("','")

                            'CardID
                            .Append(customercardID.Replace("'", "''"))
                            .Append("','")

                            'Freight tax code
                            .Append(TaxCode)
                            .Append("','")

                            'Freight exTax
                            .Append("0")
                            .Append("','")

                            'Freight ICExTax
                            .Append("0")
                            .Append("','")

                            ' Location follows the add/deduct item's ItemIsInventoried flag.
                            If multiLocation Then
                                'location
                                If dtMyob.Rows(0)("ItemIsInventoried").ToString = "Y" Then
                                    .Append(paramLocation)
                                    .Append("','")
                                Else
                                    .Append("','")
                                End If
                            End If

                            'Payment is Due
                            If dtMyob2.Rows.Count = 0 Then
                                ' Same terms check; the message text and empty second argument
                                ' match the other sections.
                                Throw New InformationException("Incorrect default payment termse specified.  Please change your default payment terms in the Map settings.' ", "")
                            End If
                            .Append(dtMyob2.Rows(0)("ImportPaymentIsDue").ToString)
                            .Append("','")

                            'SaleStatus
                            .Append("I','")

                            'DeliveryStatus
                            .Append("A','")

                            'PercentageDiscount
                            .Append(dtMyob2.Rows(0)("EarlyPaymentDiscountPercent").ToString)
                            .Append("','")

                            'DiscountDays
                            If (dtMyob2.Rows(0)("DiscountDays").ToString = 0) And ((dtMyob2.Rows(0)("IMPORTPAYMENTISDUE").ToString = 3) Or (dtMyob2.Rows(0)("IMPORTPAYMENTISDUE").ToString = 5)) Then
                                ' DiscountDate stands in for DiscountDays only under the 3-or-5
                                ' terms with zero discount days.
                                .Append(dtMyob2.Rows(0)("DiscountDate").ToString)
                                .Append("','")
                            Else
                                .Append("1','")
                            End If


                            'BalanceDueDays 
                            If (dtMyob2.Rows(0)("BalanceDueDays").ToString <> "") And ((dtMyob2.Rows(0)("IMPORTPAYMENTISDUE").ToString = "3") Or (dtMyob2.Rows(0)("IMPORTPAYMENTISDUE").ToString = "5")) Then
                                ' The BalanceDueDays mapping is identical to the rebate row.
                                If dtMyob2.Rows(0)("BalanceDueDays").ToString = "EOM" Then
                                    .Append("28")
                                Else
                                    If dtMyob2.Rows(0)("BalanceDueDays").ToString = "" Then
                                        .Append("1")
                                    Else
                                        .Append(dtMyob2.Rows(0)("BalanceDueDays").ToString)
                                    End If
                                End If
                            Else
                                .Append("1")
                            End If
                            .Append("','")

                            ' Job registration again for the same location.
                            InsertJob(LocationCodeValsaVex, LocationName)

                            .Append(LocationCodeValsaVex.Replace("'", "''"))
                            .Append("','")

                            'FreightnonGSTLCT
                            .Append("0','")

                            'FreightGST
                            .Append("0','")

                            'FreightLCT
                            .Append("0','")

                            'PercentageofMontlyCharge
                            .Append("0','")

                            'AmountPaid
                            .Append("0')")

                        End If
                    End If

                    'BonusAmts
                    If Invoices.SelectNodes("BonusAmts").Count > 0 Then
                        ' Bonus row: same layout and rules as the other sections, reading
                        ' BonusAmts.
                        Dim BonusTaxEx As Object = Invoices.SelectSingleNode("BonusAmts/SalesSubtotal").InnerText
                        Dim BonusTaxIn As Object = Invoices.SelectSingleNode("BonusAmts/SalesTotal").InnerText

                        If BonusTaxEx <> 0 Then
                            If firstline Then
                                .AppendLine("INSERT INTO Import_Item_Sales (CoLastName,InvoiceNumber,SaleDate,CustomersNumber,ItemNumber,Quantity,Description,TaxCode,ExTaxPrice,IncTaxPrice,Discount,ExTaxTotal,IncTaxTotal,Memo,GSTAmount,CardID,FreightTaxCode,FreightExTaxAmount,FreightIncTaxAmount," + IIf(multiLocation, "Location,", "") + "PaymentIsDue,SaleStatus,DeliveryStatus,PercentDiscount,DiscountDays,BalanceDueDays,Job,FreightNonGSTLCTAmount,FreightGSTAmount,FreightLCTAmount,PercentMonthlyCharge,AmountPaid)")
                                .Append("VALUES (")
                                firstline = False
                            Else
                                .Append(",")
                            End If

                            .Append("('")

                            'CoLastName
                            .Append(customercardID.Replace("'", "''"))
                            .Append("','")

                            'InvoiceNumber
                            .Append(invoiceno.Replace("'", "''"))
                            .Append("','")

                            'SaleDate
                            .Append(CDate(SaleDate).ToString(strMyobDateFormat))
                            .Append("','")

                            'CustomerNumber
                            .Append("")
                            .Append("','")

                            'ItemNumber
                            ItemCode = Invoices.SelectSingleNode("BonusAmts/ItemCode").InnerText
                            ' The bonus code is used without the ampersand-spacing replacement and
                            ' was not part of the first-pass check, so this lookup is the only
                            ' place a missing bonus item is detected.
                            dtMyob = SelectMyob("select * from Items where ItemNumber='" + CStr(ItemCode).Replace("'", "''") + "'")

                            If dtMyob.Rows.Count = 0 Then
                                Throw New InformationException(ItemCode + "  stock item is missing from MYOB. Please create it within MYOB ", "")
                            End If
                            .Append(CStr(ItemCode).Replace("'", "''"))
                            .Append("','")

                            'QtySold
                            Dim Qty As Integer
                            Dim BonusTotal As Object = Invoices.SelectSingleNode("BonusAmts/SalesTotal").InnerText
                            ' Sign of Qty from the bonus SalesTotal, as in the other sections.
                            Qty = IIf(CDbl(BonusTotal) > 0, 1, -1)
                            .Append(Qty)
                            .Append("','")

                            'Description
                            .Append(Invoices.SelectSingleNode("BonusAmts/ItemDescription").InnerText.Replace("'", "''"))
                            .Append("','")

                            'taxcode
                            Dim TaxCode As Object
                            ' Tax code of the bonus item, reused as the freight tax code.
                            TaxCode = GetTaxCode(dtMyob.Rows(0)("SellTaxCodeID").ToString)
                            .Append(TaxCode)
                            .Append("','")

                            If BonusTaxEx < 0 Then
                                BonusTaxEx = CDbl(BonusTaxEx) * -1
                            End If
                            If BonusTaxIn < 0 Then
                                BonusTaxIn = CDbl(BonusTaxIn) * -1
                            End If

                            'exTaxPrice
                            .Append(BonusTaxEx)
                            .Append("','")

                            'IncTaxPrice
                            .Append(BonusTaxIn)
                            .Append("','")

                            'Discount
                            .Append("0','")

                            'ExtaxTotal
                            .Append((CDbl(BonusTaxEx) * Qty).ToString)
                            .Append("','")

                            'IncTaxTotal
                            .Append((CDbl(BonusTaxIn) * Qty).ToString)
                            .Append("','")

                            'memo
                            .Append("Carrier " + customercardID.Replace("'", "''"))
                            .Append("','")

                            'GSTAMount
                            .Append((CDbl(BonusTaxIn) * Qty - CDbl(BonusTaxEx) * Qty).ToString)
                            .Append("','")

                            'CardID
                            .Append(customercardID.Replace("'", "''"))
                            .Append("','")

                            'Freight tax code
                            .Append(TaxCode)
                            .Append("','")

                            'Freight exTax
                            .Append("0")
                            .Append("','")

                            'Freight ICExTax
                            .Append("0")
                            .Append("','")

                            ' Location follows the bonus item's ItemIsInventoried flag when
                            ' multiLocation is set.
                            If multiLocation Then
                                'location
                                If dtMyob.Rows(0)("ItemIsInventoried").ToString = "Y" Then
                                    .Append(paramLocation)
                                    .Append("','")
                                Else
                                    .Append("','")
                                End If
                            End If

                            'Payment is Due
                            If dtMyob2.Rows.Count = 0 Then
                                ' Same terms check as the other sections.
                                Throw New InformationException("Incorrect default payment termse specified.  Please change your default payment terms in the Map settings.' ", "")
                            End If
                            .Append(dtMyob2.Rows(0)("ImportPaymentIsDue").ToString)
                            .Append("','")

                            'SaleStatus
                            .Append("I','")

                            'DeliveryStatus
                            .Append("A','")

                            'PercentageDiscount
                            .Append(dtMyob2.Rows(0)("EarlyPaymentDiscountPercent").ToString)
                            .Append("','")

                            'DiscountDays
                            If (dtMyob2.Rows(0)("DiscountDays").ToString = 0) And ((dtMyob2.Rows(0)("IMPORTPAYMENTISDUE").ToString = 3) Or (dtMyob2.Rows(0)("IMPORTPAYMENTISDUE").ToString = 5)) Then
                                ' DiscountDate is written only under the same 3-or-5 rule.
                                .Append(dtMyob2.Rows(0)("DiscountDate").ToString)
                                .Append("','")
                            Else
                                .Append("1','")
                            End If


                            'BalanceDueDays 
                            If (dtMyob2.Rows(0)("BalanceDueDays").ToString <> "") And ((dtMyob2.Rows(0)("IMPORTPAYMENTISDUE").ToString = "3") Or (dtMyob2.Rows(0)("IMPORTPAYMENTISDUE").ToString = "5")) Then
                                ' "EOM" again maps to 28.
                                If dtMyob2.Rows(0)("BalanceDueDays").ToString = "EOM" Then
                                    .Append("28")
                                Else
                                    If dtMyob2.Rows(0)("BalanceDueDays").ToString = "" Then
                                        .Append("1")
                                    Else
                                        .Append(dtMyob2.Rows(0)("BalanceDueDays").ToString)
                                    End If
                                End If
                            Else
                                .Append("1")
                            End If
                            .Append("','")

                            ' InsertJob for the bonus row.
                            InsertJob(LocationCodeValsaVex, LocationName)

                            .Append(LocationCodeValsaVex.Replace("'", "''"))
                            .Append("','")

                            'FreightnonGSTLCT
                            .Append("0','")

                            'FreightGST
                            .Append("0','")

                            'FreightLCT
                            .Append("0','")

                            'PercentageofMontlyCharge
                            .Append("0','")

                            'AmountPaid
                            .Append("0')")

                        End If
                    End If

                    ' Fallback row, used only when the invoice has none of the four sections at
                    ' all; an invoice whose sections exist but all have zero subtotals gets no row
                    ' and no fallback.
                    If Invoices.SelectNodes("RebateAmts").Count = 0 And Invoices.SelectNodes("CommissionAmts").Count = 0 And Invoices.SelectNodes("AddDedAmts").Count = 0 And Invoices.SelectNodes("BonusAmts").Count = 0 Then

                        ' Miscellaneous stock if TotalSale is greater than zero

                        Dim TotalSaleTaxEx As Object = Invoices.SelectSingleNode("TotalSale").InnerText
                        ' Both values are read from TotalSale, so the row's ExTaxTotal equals its
                        ' IncTaxTotal and GSTAmount is 0.
                        Dim TotalSaleTaxIn As Object = Invoices.SelectSingleNode("TotalSale").InnerText

                        ' Only a positive TotalSale produces a row; a zero or negative total
                        ' writes nothing for this invoice.
                        If TotalSaleTaxEx > 0 Then
                            If firstline Then
                                .AppendLine("INSERT INTO Import_Item_Sales (CoLastName,InvoiceNumber,SaleDate,CustomersNumber,ItemNumber,Quantity,Description,TaxCode,ExTaxPrice,IncTaxPrice,Discount,ExTaxTotal,IncTaxTotal,Memo,GSTAmount,CardID,FreightTaxCode,FreightExTaxAmount,FreightIncTaxAmount," + IIf(multiLocation, "Location,", "") + "PaymentIsDue,SaleStatus,DeliveryStatus,PercentDiscount,DiscountDays,BalanceDueDays,Job,FreightNonGSTLCTAmount,FreightGSTAmount,FreightLCTAmount,PercentMonthlyCharge,AmountPaid)")
                                .Append("VALUES (")
                                firstline = False
                            Else
                                .Append(",")
                            End If

                            .Append("('")

                            'CoLastName
                            .Append(customercardID.Replace("'", "''"))
                            .Append("','")

                            'InvoiceNumber
                            .Append(invoiceno.Replace("'", "''"))
                            .Append("','")

                            'SaleDate
                            .Append(CDate(SaleDate).ToString(strMyobDateFormat))
                            .Append("','")

                            'CustomerNumber
                            .Append("")
                            .Append("','")

                            'ItemNumber
                            ItemCode = paramMiscStock
                            ' Always the miscellaneous stock item; the file stops if
                            ' paramMiscStock has no ITEMS row.
                            dtMyob = Me.SelectMyob("select * from Items where ItemNumber='" + CStr(ItemCode).Replace("'", "''") + "'")
                            If dtMyob.Rows.Count = 0 Then
                                Throw New InformationException(ItemCode + "  stock item is missing from MYOB.  Please create it within MYOB ")
                            End If
                            .Append(CStr(ItemCode).Replace("'", "''"))
                            .Append("','")

                            'QtySold
                            Dim Qty As Integer
                            Dim itemPrice As Object = 1
                            ' itemPrice is fixed at 1, so Qty is always 1 here, and because
                            ' TotalSale already passed the > 0 test, the sign checks below leave
                            ' both values as read.
                            Qty = IIf(CDbl(itemPrice) > 0, 1, -1)
                            .Append(Qty)
                            .Append("','")

                            'Description
                            .Append("")
                            .Append("','")

                            Dim TaxCode As Object
                            ' The tax code comes from the miscellaneous item's SellTaxCodeID.
                            TaxCode = GetTaxCode(dtMyob.Rows(0)("SellTaxCodeID").ToString)
                            .Append(TaxCode)
                            .Append("','")

                            If TotalSaleTaxEx < 0 Then
                                TotalSaleTaxEx = CDbl(TotalSaleTaxEx) * -1
                            End If
                            If TotalSaleTaxIn < 0 Then
                                TotalSaleTaxIn = CDbl(TotalSaleTaxIn) * -1
                            End If

                            'exTaxPrice
                            .Append(TotalSaleTaxEx)
                            .Append("','")

                            'IncTaxPrice
                            .Append(TotalSaleTaxIn)
                            .Append("','")

                            'Discount
                            .Append("0','")

                            'ExtaxTotal
                            .Append((CDbl(TotalSaleTaxEx) * Qty).ToString)
                            .Append("','")

                            'IncTaxTotal
                            .Append((CDbl(TotalSaleTaxIn) * Qty).ToString)
                            .Append("','")

                            'memo
                            .Append("Carrier " + customercardID.Replace("'", "''"))
                            .Append("','")

                            'GSTAMount
                            .Append((CDbl(TotalSaleTaxIn) * Qty - CDbl(TotalSaleTaxEx) * Qty).ToString)
                            .Append("','")

                            'CardID
                            .Append(customercardID.Replace("'", "''"))
                            .Append("','")

                            'Freight tax code
                            .Append(TaxCode)
                            .Append("','")

                            'Freight exTax
                            .Append("0")
                            .Append("','")

                            'Freight ICExTax
                            .Append("0")
                            .Append("','")


                            If multiLocation Then
                                ' Location depends on whether the miscellaneous item is
                                ' inventoried.
                                If dtMyob.Rows(0)("ItemIsInventoried").ToString = "Y" Then
                                    .Append(paramLocation)
                                    .Append("','")
                                Else
                                    .Append("','")
                                End If
                            End If


                            'Payment is Due
                            If dtMyob2.Rows.Count = 0 Then
                                ' Same terms check, raised only when no earlier row of this
                                ' invoice reached it, since this row is written alone.
                                Throw New InformationException("Incorrect default payment termse specified.  Please change your default payment terms in the Map settings.' ")
                            End If
                            .Append(dtMyob2.Rows(0)("ImportPaymentIsDue").ToString)
                            .Append("','")

                            'SaleStatus
                            .Append("I','")

                            'DeliveryStatus
                            .Append("A','")

                            'PercentageDiscount
                            .Append(dtMyob2.Rows(0)("EarlyPaymentDiscountPercent").ToString)
                            .Append("','")

                            'DiscountDays
                            If (dtMyob2.Rows(0)("DiscountDays").ToString = 0) And ((dtMyob2.Rows(0)("IMPORTPAYMENTISDUE").ToString = 3) Or (dtMyob2.Rows(0)("IMPORTPAYMENTISDUE").ToString = 5)) Then
                                ' The DiscountDays rule is the same as in the section rows.
                                .Append(dtMyob2.Rows(0)("DiscountDate").ToString)
                                .Append("','")
                            Else
                                .Append("1','")
                            End If


                            'BalanceDueDays 
                            If (dtMyob2.Rows(0)("BalanceDueDays").ToString <> "") And ((dtMyob2.Rows(0)("IMPORTPAYMENTISDUE").ToString = "3") Or (dtMyob2.Rows(0)("IMPORTPAYMENTISDUE").ToString = "5")) Then
                                ' The BalanceDueDays rule is the same as in the section rows.
                                If dtMyob2.Rows(0)("BalanceDueDays").ToString = "EOM" Then
                                    .Append("28")
                                Else
                                    If dtMyob2.Rows(0)("BalanceDueDays").ToString = "" Then
                                        .Append("1")
                                    Else
                                        .Append(dtMyob2.Rows(0)("BalanceDueDays").ToString)
                                    End If
                                End If
                            Else
                                .Append("1")
                            End If
                            .Append("','")

                            ' InsertJob is also called for the fallback row.
                            InsertJob(LocationCodeValsaVex, LocationName)

                            .Append(LocationCodeValsaVex.Replace("'", "''"))
                            .Append("','")

                            'FreightnonGSTLCT
                            .Append("0','")

                            'FreightGST
                            .Append("0','")

                            'FreightLCT
                            .Append("0','")

                            'PercentageofMontlyCharge
                            .Append("0','")

                            'AmountPaid
                            .Append("0')")

                        End If
                    End If
                    ' Closes the bracket opened after "VALUES (". It is appended for every
                    ' invoice, so an invoice that wrote no row contributes a string holding only
                    ' this character to results.
                    .Append(")")
                End With

                ' Each invoice contributes exactly one entry to results, whatever its row count.
                results.Add(sql.ToString)
            Next

            ' All invoices go to MYOB in one InsertMyob call, and on True the file is moved and
            ' True returned. On False the file stays where it is, and execution leaves the Try, so
            ' the function returns the Boolean default, False.
            If InsertMyob(results) = True Then
                MoveFile(fileName)
                Return True
            End If
        Catch Ex As Exception

            ' The full exception text, including any inner exception and stack trace, goes to the
            ' status display before the rethrow.
            UpdateStatusMessage(Ex.ToString)
            ' The original exception is kept as InnerException, so the caller gets both the file
            ' name and the cause; the file is not moved on this path.
            Throw New Exception("Error Occurred during processing of file " + fileName, Ex)
        End Try
    End Function
End Class
