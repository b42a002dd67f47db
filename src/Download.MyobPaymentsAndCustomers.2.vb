Imports System.IO
Imports System.Data.Odbc
Imports System.Xml
Imports System.Text

Imports System.Configuration
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient


Partial Public Class Download
    Inherits System.Windows.Forms.Form

#Region "ImportInvoices Step2 "

    ''' <summary>
    ''' Imports point-of-sale payment XML files and customer card files into an accounting data file
    ''' over the shared ODBC connection m_objOdbcConn, by building INSERT text for its Import_
    ''' staging tables. ImportStep3_Payments makes sure each payer's card exists through
    ''' InsertSaleCustomer and looks up the matching sale. It then either records a rejected row in
    ''' dtCustomerCRPayments or queues a receive-payment insert, and sends the whole queue to the
    ''' list overload of InsertMyob in one transaction. ImportStep4_Customers turns each customer
    ''' row into one insert through GenerateQry_Insert_CustomerCard and runs each insert on its own.
    ''' Both call MoveFile only after success. InsertMyob failures pass through GetADONETError,
    ''' which maps native error numbers to descriptions held in the data file's error tables, and
    ''' save the failing SQL in strLastErrorSql for the SQL tester window; the Test variants open
    ''' and close the connection themselves and report instead of throwing.
    ''' </summary>
    Public Function ImportStep3_Payments(ByVal filename As String) As Boolean

        ' Collects one INSERT per accepted payment; nothing is written until every node has been
        ' checked.
        Dim arrQueries As New List(Of String)
        ' Read once, outside the Try, so a failure here reaches the caller without the file-name
        ' wrapper; the lock-date check below reads only its first row.
        Dim dtLockPeriodState As DataTable = SelectMyob("select LockPeriodDate from DataFileInformation")
        Try
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(filename)
            Dim xpaymentnodes As XmlNodeList
            Dim xpayment As XmlNode
            ' A file with no Payment nodes counts as done: it is moved and True is returned
            ' without touching the database.
            If xmlDoc.SelectNodes("/valsavex/Payment").Count = 0 Then
                Me.MoveFile(filename)
                Return True
            Else
                xpaymentnodes = xmlDoc.SelectNodes("/valsavex/Payment")
            End If
            ' Declared as Object, so later tests such as subTotal <= 0 use late binding: the text
            ' is converted to a number before comparing, e.g. "0.00" <= 0 is True.
            Dim invoiceNumber, customercode, customername, invDate, subTotal, gst, total, paymentType, warehouse, warehousecode As Object

            Dim dtCustomer, dtSales As DataTable
            For Each xpayment In xpaymentnodes
                'invoice header
                invoiceNumber = xpayment.SelectSingleNode("Invoiceno").InnerText
                ' A node missing any of these child elements makes SelectSingleNode return
                ' Nothing, and reading InnerText then throws into the Catch below, stopping the
                ' whole file.
                customercode = xpayment.SelectSingleNode("CustomerCode").InnerText
                customername = xpayment.SelectSingleNode("CustomerName").InnerText
                invDate = xpayment.SelectSingleNode("Date").InnerText
                subTotal = xpayment.SelectSingleNode("Subtotal").InnerText
                gst = xpayment.SelectSingleNode("GST").InnerText
                total = xpayment.SelectSingleNode("Total").InnerText
                paymentType = xpayment.SelectSingleNode("Type").InnerText
                warehouse = xpayment.SelectSingleNode("Location").InnerText
                warehousecode = xpayment.SelectSingleNode("LocationCode").InnerText
                ' Normalises to eight characters before the sale lookup, e.g. "4521" becomes
                ' "00004521".
                invoiceNumber = ReFormatInvoiceNo(invoiceNumber)

                ' The card insert runs for every payment, and the follow-up select supplies
                ' CardRecordId and Name; Rows(0) is read below without a row-count check.
                dtCustomer = InsertSaleCustomer("select * from customers where CARDIDENTIFICATION='" + ValsaVex.Data.CommonUtility.ReplaceQuotes(CStr(customercode)) + "'", "insert into Import_Customer_Cards (CardId,CoLastName,PaymentIsDue,DiscountDays,BalanceDueDays,PercentDiscount,PercentMonthlyCharge,TaxCode,UseCustomersTaxCode,InvoiceDelivery)values ('" + ValsaVex.Data.CommonUtility.ReplaceQuotes(CStr(customercode)) + "','" + ValsaVex.Data.CommonUtility.ReplaceQuotes(CStr(customername)) + "','3','1','1','0','0','GST','Y','P')")
                ' A sale matches only when both the invoice number and the payer's card record
                ' agree, so the same number on another customer's card is treated as not found.
                dtSales = SelectMyob(" select SaleID, InvoiceNumber, OutstandingBalance," + _
                                    "InvoiceDate, InvoiceStatusID" + _
                                     " from Sales where InvoiceNumber='" + ValsaVex.Data.CommonUtility.ReplaceQuotes(CStr(invoiceNumber)) + "' and CardRecordId=" + dtCustomer.Rows(0).Item("CardRecordId").ToString())

                ''If the invoice number is not present in myob customer card, 
                '1.If invoice does not exist then add the row to failed table. 
                '2. If the payment amount is zero or NIL type, add to the failed table
                '3.if an invoice exists, it should only accept payments for invoices with Invoice status Open
                '4. If the date of payment is before the open of the datafile entered in MYOB, do not accept it.
                If dtSales.Rows.Count <= 0 Then
                    ' Rejected payments are kept with their reason in dtCustomerCRPayments instead
                    ' of being inserted; the loop goes on with the next node.
                    dtCustomerCRPayments.AddNewRow(invoiceNumber, customercode, customername, invDate, subTotal, gst, total, paymentType, warehouse, warehousecode, "Invoice #  Not Found")

                ElseIf (subTotal <= 0 Or paymentType.ToUpper = "NIL PAY") Then
                    ' Rejects a zero or negative subtotal, and the type NIL PAY in any letter
                    ' case.
                    dtCustomerCRPayments.AddNewRow(invoiceNumber, customercode, customername, invDate, subTotal, gst, total, paymentType, warehouse, warehousecode, "Payment not allowed on Credit")
                ElseIf dtSales.Rows.Count = 0 Then

                    dtCustomerCRPayments.AddNewRow(invoiceNumber, customercode, customername, invDate, subTotal, gst, total, paymentType, warehouse, warehousecode, "Invoice # not found")
                ElseIf (dtSales.Rows(0)("InvoiceStatusID").ToString <> "O") Then
                    ' Only sales whose InvoiceStatusID is exactly "O" take a payment; any other
                    ' status is rejected with the credit message.
                    dtCustomerCRPayments.AddNewRow(invoiceNumber, customercode, customername, invDate, subTotal, gst, total, paymentType, warehouse, warehousecode, "Payment not allowed on Credit")

                ElseIf CDate(dtLockPeriodState.Rows(0)("LockPeriodDate")) > CDate(invDate) Then
                    ' Only a payment dated strictly earlier than LockPeriodDate is rejected here;
                    ' both values go through CDate, so invDate is parsed with the current culture.
                    dtCustomerCRPayments.AddNewRow(invoiceNumber, customercode, customername, invDate, subTotal, gst, total, paymentType, warehouse, warehousecode, "Payment Dateis on or before the opening date of the company data file")
                Else
                    '5. Do not allow payment of $0 as part of release 1
                    Dim objStringBuilder As New System.Text.StringBuilder
                    With objStringBuilder
#Region "Insert Statement"

                        ' Values below follow this column order: the card's Name, the undeposited
                        ' funds account, the invoice number as both TransactionID and
                        ' InvoiceNumber, the formatted receipt date, an empty InvoiceDate, Total
                        ' as AmountApplied, type plus customer name as Memo, type as
                        ' PaymentMethod, the card code and CardRecordId.
                        .AppendLine("INSERT INTO " & "Import_Receive_Payments" & " (" _
                                    & "CoLastName," _
                                    & "DepositAccount," _
                                    & "TransactionID," _
                                    & "ReceiptDate," _
                                    & "InvoiceNumber," _
                                    & "InvoiceDate," _
                                    & "AmountApplied," _
                                    & "Memo," _
                                    & "PaymentMethod," _
                                    & "CardID," _
                                    & "RecordID" _
                                    & ")")
                        .Append("VALUES (")
                        Dim intFlag = True
                        If (intFlag) Then
                            intFlag = False
                        Else
                            .Append(",")
                        End If
                        ' Text values pass through ReplaceQuotes before being wrapped in single
                        ' quotes; the receipt date is re-formatted with strMyobDateFormat, e.g. a
                        ' culture date becomes that pattern's text.
                        .Append("(") _
                        .Append("'").Append(ValsaVex.Data.CommonUtility.ReplaceQuotes(dtCustomer.Rows(0)("Name").ToString())).Append("'") _
                        .Append(",") _
                        .Append("'").Append(strAccountsUndepositedFundsAccountNumber).Append("'") _
                        .Append(",") _
                        .Append("'").Append(ValsaVex.Data.CommonUtility.ReplaceQuotes(CStr(invoiceNumber))).Append("'") _
                        .Append(",") _
                        .Append("'").Append(CDate(invDate).ToString(strMyobDateFormat)).Append("'") _
                        .Append(",") _
                        .Append("'").Append(ValsaVex.Data.CommonUtility.ReplaceQuotes(CStr(invoiceNumber))).Append("'") _
                        .Append(",") _
                        .Append("'").Append("").Append("'") _
                        .Append(",") _
                        .Append("'").Append(ValsaVex.Data.CommonUtility.ReplaceQuotes(CStr(total))).Append("'") _
                        .Append(",") _
                        .Append("'").Append(ValsaVex.Data.CommonUtility.ReplaceQuotes(CStr(paymentType + " " + customername))).Append("'") _
                        .Append(",") _
                        .Append("'").Append(ValsaVex.Data.CommonUtility.ReplaceQuotes(CStr(paymentType))).Append("'") _
                        .Append(",") _
                        .Append("'").Append(ValsaVex.Data.CommonUtility.ReplaceQuotes(CStr(customercode))).Append("'") _
                        .Append(",") _
                        .Append("'").Append(dtCustomer.Rows(0)("CardRecordId").ToString()).Append("'") _
                        .Append(")")

                        .Append(")")

#End Region
                    End With
                    ' Queued rather than executed, so either all accepted payments in the file go
                    ' in one transaction or the whole file fails.
                    arrQueries.Add(objStringBuilder.ToString())
                End If
            Next

            ' With every payment rejected the list is empty; InsertMyob then just commits and
            ' returns True, so the file is still moved.
            If InsertMyob(arrQueries) Then
                Me.MoveFile(filename)
                Return True
            End If
        Catch ex As Exception
            ' The full exception text goes to the status display before it is wrapped with the
            ' file name and re-thrown.
            UpdateStatusMessage(ex.ToString)
            Throw New Exception("Error Occurred during processing of file " & filename, ex)
        End Try
        Return False
    End Function

#End Region
#Region "Import box customer cards"
#End Region
    ''' <summary>
    ''' Each customer row is inserted in its own transaction through the single-statement
    ''' InsertMyob, unlike payments, which share one.
    ''' </summary>
    Public Function ImportStep4_Customers(ByVal filename As String) As Boolean
        Try
            Dim dt As DataTable = ValsaVex.Data.Customer.GetDataTable(filename)
            Dim objStringBuilder As New System.Text.StringBuilder

            'If no rows are returned then nothing to process so exit
            If dt.Rows.Count = 0 Then
                ' An empty table is treated as success: the file is moved and nothing is inserted.
                Me.MoveFile(filename)
                Return True
            End If
            ' InsertMyob returns True or throws, so a failing row leaves the loop through the
            ' Catch; rows before it stay committed and the file is not moved.
            Dim boolSuccess As Boolean = True

            For Each row As DataRow In dt.Rows
                ' A fresh builder is returned for each row, so statements never run together.
                objStringBuilder = GenerateQry_Insert_CustomerCard(row)

                boolSuccess = boolSuccess And InsertMyob(objStringBuilder.ToString)
            Next
            If boolSuccess Then
                Me.MoveFile(filename)
            End If
            Return boolSuccess
        Catch ex As Exception
            UpdateStatusMessage(ex.ToString)
            Throw New Exception("Error Occurred during processing of file " & filename, ex)
        End Try


    End Function
    ''' <summary>
    ''' Builds one INSERT for Import_Customer_Cards from a customer row; for a row of Nothing it
    ''' returns an empty builder.
    ''' </summary>
    Private Function GenerateQry_Insert_CustomerCard(ByVal row As DataRow) As System.Text.StringBuilder
        Dim objStringBuilder As New System.Text.StringBuilder
        Dim strName As String
        If row Is Nothing = False Then
            With objStringBuilder
                .AppendLine("INSERT INTO " & "Import_Customer_Cards" & " (" _
                            & "CoLastName," _
                            & "CardID," _
                            & "CardStatus," _
                            & "Address1AddressLine1," _
                            & "Address1AddressLine2," _
                            & "Address1AddressLine3," _
                            & "Address1City," _
                            & "Address1State," _
                            & "Address1PostCode," _
                            & "Address1Phone1," _
                            & "Address1Phone2," _
                            & "Address1Phone3," _
                            & "Address1Fax," _
                            & "Address1Email," _
                            & "Address1Website," _
                            & "Address1ContactName," _
                            & "Address1Salutation," _
                            & "PaymentIsDue," _
                            & "DiscountDays," _
                            & "BalanceDueDays," _
                            & "PercentDiscount," _
                            & "PercentMonthlyCharge," _
                            & "TaxCode," _
                            & "UseCustomersTaxCode," _
                            & "InvoiceDelivery" _
                            & ")")
                .Append("VALUES (")
                ' CoLastName takes CONAME when it is not empty, otherwise NAME and SURNAME joined
                ' by a space, e.g. "" plus "Ann" and "Lee" gives "Ann Lee".
                .Append("'").Append(IIf(row("CONAME").ToString <> "", ValsaVex.Data.CommonUtility.ReplaceQuotes(row("CONAME").ToString()), ValsaVex.Data.CommonUtility.ReplaceQuotes(row("NAME").ToString()) & " " & ValsaVex.Data.CommonUtility.ReplaceQuotes(row("SURNAME").ToString()))).Append("'")
                .Append(",")
                .Append("'").Append(ValsaVex.Data.CommonUtility.ReplaceQuotes(row("CODE").ToString())).Append("'")
                ' CardStatus is "N" only when INACTIVE reads False in any case; "True", an empty
                ' value or anything else gives "Y".
                .Append(",") _
                .Append("'").Append(IIf(row("INACTIVE").ToString.ToUpper = "FALSE", "N", "Y")).Append("'") _
                .Append(",") _
                .Append("'").Append(ValsaVex.Data.CommonUtility.ReplaceQuotes(row("ADD").ToString())).Append("'") _
                .Append(",") _
                .Append("'").Append(ValsaVex.Data.CommonUtility.ReplaceQuotes(row("ADD1").ToString())).Append("'") _
                .Append(",") _
                .Append("'").Append(ValsaVex.Data.CommonUtility.ReplaceQuotes(row("ADD2").ToString())).Append("'") _
                .Append(",") _
                .Append("'").Append(ValsaVex.Data.CommonUtility.ReplaceQuotes(row("SUB").ToString())).Append("'") _
                .Append(",") _
                .Append("'").Append(ValsaVex.Data.CommonUtility.ReplaceQuotes(row("STATE").ToString())).Append("'") _
                .Append(",") _
                .Append("'").Append(ValsaVex.Data.CommonUtility.ReplaceQuotes(row("PCODE").ToString())).Append("'") _
                .Append(",") _
                .Append("'").Append(ValsaVex.Data.CommonUtility.ReplaceQuotes(row("PHWORK").ToString())).Append("'") _
                .Append(",") _
                .Append("'").Append(ValsaVex.Data.CommonUtility.ReplaceQuotes(row("CUSTMOB").ToString())).Append("'") _
                .Append(",") _
                .Append("'").Append(ValsaVex.Data.CommonUtility.ReplaceQuotes(row("PHHOME").ToString())).Append("'") _
                .Append(",") _
                .Append("'").Append(ValsaVex.Data.CommonUtility.ReplaceQuotes(row("COFAX").ToString())).Append("'") _
                .Append(",") _
                .Append("'").Append(ValsaVex.Data.CommonUtility.ReplaceQuotes(row("COEMAIL").ToString())).Append("'") _
                .Append(",") _
                .Append("'").Append(ValsaVex.Data.CommonUtility.ReplaceQuotes(row("CUSTWEB").ToString())).Append("'") _
                .Append(",") _
            .Append("'")
                ' The contact name is NAME and SURNAME cut to 24 characters, e.g. a 30-character
                ' name keeps its first 24.
                strName = row("NAME").ToString() & " " & row("SURNAME").ToString()
                If strName.Length > 24 Then
                    strName = FormatNameString(strName, 24)
                End If
                .Append(ValsaVex.Data.CommonUtility.ReplaceQuotes(strName))
            ' The trailing terms are fixed: PaymentIsDue 3, DiscountDays 1, BalanceDueDays 1, both
            ' percentages 0, tax code GST, UseCustomersTaxCode Y and InvoiceDelivery P, the same
            ' values the payment path uses when it creates a card.
            .Append("'") _
                .Append(",") _
                .Append("'").Append(ValsaVex.Data.CommonUtility.ReplaceQuotes(row("TITLE").ToString())).Append("'") _
                .Append(",") _
                .Append("'").Append("3").Append("'") _
                .Append(",") _
                .Append("'").Append("1").Append("'") _
                .Append(",") _
                .Append("'").Append("1").Append("'") _
                .Append(",") _
                .Append("'").Append("0").Append("'") _
                .Append(",") _
                .Append("'").Append("0").Append("'") _
                .Append(",") _
                .Append("'").Append("GST").Append("'") _
                .Append(",") _
                .Append("'").Append("Y").Append("'") _
                .Append(",") _
                .Append("'").Append("P").Append("'") _
                .Append(")")
            End With
        End If
        Return objStringBuilder
    End Function


    ''' <summary>
    ''' Substring throws when name is shorter than length; the only caller here passes names longer
    ''' than 24.
    ''' </summary>
    Public Function FormatNameString(ByVal name As String, ByVal length As Integer) As String
        Dim name1 As String = ""
        name1 = name.Substring(0, length)

        Return name1
    End Function
    ''' <summary>
    ''' Left-pads with zeros up to eight characters, e.g. "123" becomes "00000123"; input of eight
    ''' or more characters is returned unchanged.
    ''' </summary>
    Public Function FormatInvoiceNo(ByVal invNO As String)
        Dim n As Integer
        n = invNO.Length
        While n < 8
            n = n + 1
            invNO = "0" + invNO

        End While
        Return invNO
    End Function
    ''' <summary>
    ''' Runs the insert before the select, so the returned table reflects the card after the insert;
    ''' an ODBC failure in the insert throws before the select runs.
    ''' </summary>
    Public Function InsertSaleCustomer(ByVal query As String, ByVal insertquery As String) As DataTable
        Dim customer As DataTable
        InsertMyob(insertquery)
        customer = SelectMyob(query)
        Return customer

    End Function
    ''' <summary>
    ''' Looks the job up first and inserts only when no row comes back, then re-reads it, so an
    ''' existing job is never inserted again; new jobs get Header 'D' and PercentComplete 0.
    ''' </summary>
    Public Function InsertJob(ByVal jobNumber As String, ByVal jobName As String) As DataTable

        Dim job As DataTable
        job = SelectMyob("select * from jobs where JobNumber='" + ValsaVex.Data.CommonUtility.ReplaceQuotes(jobNumber) + "'")
        If (job.Rows.Count = 0) Then
            InsertMyob("insert into Import_Jobs (JobNumber,JobName,Header,PercentComplete) values ('" + ValsaVex.Data.CommonUtility.ReplaceQuotes(jobNumber) + "','" + ValsaVex.Data.CommonUtility.ReplaceQuotes(jobName) + "','D',0)")
            job = SelectMyob("select * from jobs where JobNumber='" + ValsaVex.Data.CommonUtility.ReplaceQuotes(jobNumber) + "'")
        End If
        Return job


    End Function
    ''' <summary>
    ''' Longer than eight characters drops the single character at index 3, e.g. "INV-1234" stays,
    ''' but "ABC-12345" becomes "ABC12345"; shorter input is zero-padded and exactly eight is kept.
    ''' </summary>
    Public Function ReFormatInvoiceNo(ByVal inv As String) As String
        If (inv.Length > 8) Then
            Return inv.Remove(3, 1)
        ElseIf inv.Length < 8 Then
            Return FormatInvoiceNo(inv)
        Else
            Return inv
        End If
    End Function

    '   MYOB export methods
    '*******************************************************

    ''' <summary>
    ''' Gets the MYOB Product ID from the database.
    ''' </summary>
    Public Function GetMYOBProductID() As String
        ' Returns an empty string when the procedure gives no row; this method does not open the
        ' connection itself.
        Dim strProdID As String = String.Empty
        Dim cmdProcCommand As Odbc.OdbcCommand = m_objOdbcConn.CreateCommand()
        cmdProcCommand.CommandText = "Call GetProductID"
        cmdProcCommand.CommandType = CommandType.StoredProcedure
        Dim oRdr As Odbc.OdbcDataReader = cmdProcCommand.ExecuteReader()
        If oRdr.Read Then
            strProdID = CStr(oRdr("MYOB_PRODID"))
        End If
        oRdr.Close()
        Return strProdID
    End Function

    'This function returns the tax code of an item from MYOB if the tax code was imported as test code.
    'It returns thedefault tax code if the item tax code is not present
    Public Function GetTaxCode(ByVal sellTaxCode As String) As String
        ' Tries an exact TaxCodeId match, then the row whose TaxCode equals paramDefaultTax; if
        ' both find nothing the default text itself is returned, e.g. an unknown id with no
        ' default row returns paramDefaultTax.
        Dim dtTax As DataTable
        dtTax = SelectMyob("select * from Taxcodes where TaxCodeId='" + ValsaVex.Data.CommonUtility.ReplaceQuotes(sellTaxCode) + "'")
        If dtTax.Rows.Count = 0 Then
            dtTax = SelectMyob("select * from Taxcodes where TaxCode='" + paramDefaultTax + "'")
        End If
        If dtTax.Rows.Count = 0 Then
            Return paramDefaultTax
        End If
        'Return tax code for the item
        Return dtTax.Rows(0).Item("TaxCode")

    End Function

    'This function is used to be used in the Sql tool only.
    Public Function SelectMyobTest(ByVal sQuery As String) As DataTable

        ' Opens the connection itself and the Finally closes it on every path, so the SQL tester
        ' window can call it without holding the connection open.
        Try
            'Open a connection to database
            OpenMyob()

            'Declare a Dataadapter
            Dim objOdbcDataAdapter As New Odbc.OdbcDataAdapter(sQuery, m_objOdbcConn)

            'Declare a Dataset
            Dim objDataSet As New DataSet

            'Fill the Dataset
            objOdbcDataAdapter.Fill(objDataSet, "ImportWarnings")

            ' Only the first table of the result is returned; the "ImportWarnings" name is just
            ' the local DataSet table name.
            Return objDataSet.Tables(0)
        Catch ex As Exception
            Throw ex

        Finally
            'Close the connection
            CloseMyob()
        End Try

    End Function
    ''' <summary>
    ''' Leaves the connection state to the caller; the data adapter's Fill opens a closed connection
    ''' for the call and closes it again.
    ''' </summary>
    Private Function SelectMyob(ByVal sQuery As String) As DataTable

        'Declare a Dataadapter

        Dim objOdbcDataAdapter As New Odbc.OdbcDataAdapter(sQuery, m_objOdbcConn)

        'Declare a Dataset

        Dim objDataSet As New DataSet

        'Fill the Dataset

        objOdbcDataAdapter.Fill(objDataSet, "ImportWarnings")

        Return objDataSet.Tables(0)

    End Function

    ''Log function is used for debugging and writes to C:/Log.txt file 
    Public Sub Log(ByVal log As String)
        'A user without rights to create the file in the drive root gets no log; the inserts go on
        Try
            ' Opens in append mode and stamps each line with the current time; only
            ' UnauthorizedAccessException is swallowed, so other I/O errors reach the caller.
            Using textwriter As New System.IO.StreamWriter("C:\log.txt", True)
                textwriter.WriteLine(Date.Now() & " " & log)
                textwriter.Close()
            End Using
        Catch ex As UnauthorizedAccessException
        End Try
    End Sub

    'This is function is specifically made only for the SQL Tool.
    'It gives back an error message instead of throwing
    Public Function InsertMyobTest(ByVal query As String) As String

        Dim strErrMessage As String

        ' Reports one of three outcomes as text: the success message, the decoded ODBC error after
        ' rollback, or the plain exception message.
        Try
            'Purpose : Used by the Sql Tool only to see errors and for testing the insert statement.
            'Purpose : Will either succeed or fail and throw ODBC, ODBC.NET or general exception
            'Input   : A valid SQL insert statement
            'Output  : Returns an error string

            'Open a connection to database
            OpenMyob()

            'Declare a command object
            Dim cmdODBCCommand As New Odbc.OdbcCommand
            ' The command replaces the one created above, so it is bound to the shared connection.
            cmdODBCCommand = m_objOdbcConn.CreateCommand

            'Begin a transaction
            Dim objODBCTransaction As Odbc.OdbcTransaction
            ' Beginning the transaction needs the connection OpenMyob just opened; a failure here
            ' goes to the outer Catch as full exception text.
            objODBCTransaction = m_objOdbcConn.BeginTransaction

            Try
                'Assign the current transaction
                cmdODBCCommand.Transaction = objODBCTransaction

                'Assign the current SQL statement
                cmdODBCCommand.CommandText = query

                'Execute the statement
                cmdODBCCommand.ExecuteNonQuery()

                'Commit the transaction
                objODBCTransaction.Commit()

                ' The same text the list overload of InsertMyob shows on success, so the tester
                ' and the import report alike.
                strErrMessage = "No errors with Insert statement"

            Catch oODBCex As Odbc.OdbcException
                'Something has gone wrong we need to rollback

                'Rollback the transaction
                objODBCTransaction.Rollback()

                'Error to be displayed in the sql Tool
                strErrMessage = GetADONETError(oODBCex)


            Catch ex As Exception
                strErrMessage = ex.Message

            End Try
        Catch ex As Exception
            strErrMessage = ex.ToString

        Finally
            'Close the connection

            CloseMyob()
        End Try

        Return strErrMessage

    End Function

    'This function is used to insert values to MYOB
    Public Function InsertMyob(ByVal query As String) As Boolean

        'Purpose : Will either succeed or fail and throw ODBC, ODBC.NET or general exception
        'Input   : A valid SQL insert statement
        'Output  : Returns boolean output - True when succesful

        'Declare a command object
        Dim cmdODBCCommand As New Odbc.OdbcCommand
        ' The command and transaction are created before the Try, so failures in BeginTransaction
        ' reach the caller without logging or rollback.
        cmdODBCCommand = m_objOdbcConn.CreateCommand

        'Begin a transaction
        Dim objODBCTransaction As Odbc.OdbcTransaction
        objODBCTransaction = m_objOdbcConn.BeginTransaction

        Try
            ' Each statement is logged before it runs, so the log shows the failing one ahead of
            ' its error.
            Log(query)
            'Assign the current transaction
            cmdODBCCommand.Transaction = objODBCTransaction

            'Assign the current SQL statement
            cmdODBCCommand.CommandText = query

            'Execute the statement
            cmdODBCCommand.ExecuteNonQuery()

            'Commit the transaction
            objODBCTransaction.Commit()


        Catch oODBCex As Odbc.OdbcException

            'Something has gone wrong we need to rollback

            'Rollback the transaction
            objODBCTransaction.Rollback()
            ' Kept so the SQL tester menu can pre-load the statement that failed.
            strLastErrorSql = query
            Dim errMessage As String = GetADONETError(oODBCex)
            UpdateStatusMessage(errMessage)
            Log(errMessage)

            'Throw the exception back to the calling function
            Throw oODBCex


        Catch ex As Exception
            'Dispose rolls back the transaction so the connection can begin the next one
            objODBCTransaction.Dispose()
            Log(ex.Message)
            Throw ex

        End Try
        ' Failures always leave through a throw, so the only value returned is True.
        Return True

    End Function


    ''This function is used to insert multiple values to MYOB
    Public Function InsertMyob(ByVal arrStatements As List(Of String)) As Boolean

        'Purpose : Will either succeed or fail and throw ODBC, ODBC.NET or general exception
        'Input   : A valid SQL insert statement
        'Output  : Returns boolean output - True when succesful


        Dim txtsql As String = ""
        ' Each statement is appended before it runs, so on failure strLastErrorSql holds every
        ' statement up to and including the one that failed.
        Dim sqlstring As New StringBuilder
        Dim cmdODBCCommand As New Odbc.OdbcCommand
        cmdODBCCommand = m_objOdbcConn.CreateCommand

        'Begin a transaction
        Dim objODBCTransaction As Odbc.OdbcTransaction
        ' One transaction covers the whole list; it is begun before the Try, so a failure here
        ' reaches the caller unlogged.
        objODBCTransaction = m_objOdbcConn.BeginTransaction
        cmdODBCCommand.Transaction = objODBCTransaction
        Dim strErrorMessage As String

        Try
#Region "Version 2"
            For Each txtsql In arrStatements
                Log(txtsql)
                ' An entry that is just ")" is logged but neither executed nor kept for the
                ' tester.
                If txtsql <> ")" Then
                    sqlstring.AppendLine(txtsql)

                    cmdODBCCommand.CommandText = txtsql
                    cmdODBCCommand.ExecuteNonQuery()
                    ' After every statement an END TRANSACTION command is sent on the same command
                    ' object before the next one runs.
                    cmdODBCCommand.CommandText = "END TRANSACTION"
                    cmdODBCCommand.ExecuteNonQuery()

                End If
            Next
            'Commit the transaction
            objODBCTransaction.Commit()
            UpdateStatusMessage("No errors with Insert statement")
#End Region
        Catch oODBCex As Odbc.OdbcException
            ' The accumulated statements become strLastErrorSql for the tester window.
            strLastErrorSql = sqlstring.ToString
            strErrorMessage = GetADONETError(oODBCex)
            UpdateStatusMessage(strErrorMessage)
            Log(strErrorMessage)

            'A serious error rolls back, any other commits what already ran; both are thrown back
            If CheckADONETError(oODBCex) Then
                ' CheckADONETError decides: a serious error undoes the batch, otherwise statements
                ' already executed are committed before the exception is re-thrown.
                objODBCTransaction.Rollback()
            Else
                objODBCTransaction.Commit()
            End If
            Throw oODBCex
        Catch ex As Exception
            'Dispose rolls back a transaction still open and leaves a committed one as it is
            objODBCTransaction.Dispose()
            Log(ex.Message)
            Throw ex
        End Try
        Return True
    End Function

    'CheckADONETError is used to Create a list od serious exceptions 
    Public Function CheckADONETError(ByVal ex As Odbc.OdbcException) As Boolean

        ' True when any error's message ends with "Transaction rollback" or its native number is
        ' from 10000 to 19999, e.g. 10045 gives True and 25000 gives False; an exception with no
        ' errors gives False.
        Dim intError As Long = 0
        Dim er As Odbc.OdbcError
        Dim strMess As String = ""

        If ex.Errors.Count = 0 Then
            Return False
        End If

        For Each er In ex.Errors
            strMess = er.Message
            intError = er.NativeError
            If strMess.EndsWith("Transaction rollback") Then
                Return True
            End If
            If intError >= 10000 And intError < 20000 Then
                Return True
            End If

        Next

        Return False

    End Function


    'Get MYOB Error
    Public Function GetADONETError(ByVal ex As Odbc.OdbcException) As String
        ' Clears the help link so a link from an earlier error does not carry over to this one.
        strHelpSite = ""
        Dim drError As DataRow
        Dim strError As String
        Dim intError As Long = 0
        Dim odaError As Odbc.OdbcDataAdapter
        Dim dsError As DataSet
        Dim er As Odbc.OdbcError
        Dim strMess As String = ""
        Dim htIntegrationURLs As Hashtable
        If ex.Errors.Count = 0 Then
            Return strMess
        End If

        ' Takes the native number only from the first error whose message ends with "Transaction
        ' rollback"; with none, intError stays 0 and the else branch below runs.
        For Each er In ex.Errors
            strMess = er.Message
            If strMess.EndsWith("Transaction rollback") Then
                intError = er.NativeError
                Exit For
            End If
        Next

        'Error Codes 10001-19999 are ODBC App client related
        'Error Codes 20001-30000 are ODBC App Local server related

        If intError >= 10000 And intError < 20000 Then
            ' Client errors are stored less 10000, e.g. native 10123 gives the prefix "Error:
            ' 10123 " and looks up ImportErrorID 123.
            strMess = "Error: " & intError.ToString & " "
            intError = intError - 10000
            strError = "Select Description from ImportErrors where ImportErrorID = " + intError.ToString
        ElseIf intError >= 1 And intError < 10000 Then
            ' Numbers 1 to 9999 are warnings looked up by their own value.
            strError = "Select Description from ImportWarnings where ImportWarningID = " + intError.ToString
            strMess = "Warning: " & intError.ToString & " "
        ElseIf intError >= 20000 Then
            ' Numbers of 20000 and up are looked up unchanged in InternalODBCErrors with only the
            ' number as prefix.
            strError = "Select Description from InternalODBCErrors where NativeErrorNumber = " + intError.ToString
            strMess = intError.ToString & " "
        Else


            'Help Error Code present only if the exception is in the html table below
            htIntegrationURLs = New Hashtable
            'Error Code 10174 is related to SYnc client Opearation hence has a different link.
            htIntegrationURLs.Add(10174, "http://support.posvendor.example/Support/PCSetupHome/CFI.aspx#10174")

            ' Only the first error is examined: its message becomes the result, and its native
            ' number sets strHelpSite and strHelpDescription when the table holds a link for it.
            For Each er In ex.Errors
                strMess = er.Message
                If htIntegrationURLs.ContainsKey(er.NativeError) Then
                    'Assigned to string to be fetched by the SQl Tool
                    strHelpSite = CStr(htIntegrationURLs(er.NativeError))
                    strHelpDescription = ex.Message
                End If
                Exit For
            Next

            Return strMess

        End If

        ' Runs on the shared connection; every description row found is appended to the prefix,
        ' and with none the prefix alone is returned.
        odaError = New Odbc.OdbcDataAdapter(strError, m_objOdbcConn)

        dsError = New DataSet()

        odaError.Fill(dsError, "ImportWarnings")
        For Each drError In dsError.Tables("ImportWarnings").Rows
            strMess = strMess & drError.Item("Description")
        Next
        Return strMess

    End Function

    ''' <summary>
    ''' Encodes to ASCII with an empty replacement, so each non-ASCII character is dropped rather
    ''' than turned into "?", e.g. "Café" becomes "Caf".
    ''' </summary>
    Public Function RemoveNonAsciiChars(ByVal inputString As String) As String

        ' Remove any NON-ASCII characters since MYOB can't handle them.
        Dim result As String = System.Text.Encoding.ASCII.GetString(System.Text.Encoding.Convert(System.Text.Encoding.UTF8, System.Text.Encoding.GetEncoding(System.Text.Encoding.ASCII.EncodingName, New System.Text.EncoderReplacementFallback(String.Empty), New System.Text.DecoderExceptionFallback()), System.Text.Encoding.UTF8.GetBytes(inputString)))

        Return result

    End Function

    Private Sub OptionsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptionsToolStripMenuItem.Click
        frmSettings.Show()

    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        AboutBox1.Show()
    End Sub

    Private Sub ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem1.Click
        ' Opens whatever the strHelpLink app setting holds with the shell's default handler.
        System.Diagnostics.Process.Start(System.Configuration.ConfigurationManager.AppSettings("strHelpLink"))

    End Sub
    Private Sub SQLTesterToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SQLTesterToolStripMenuItem.Click
        ' Hands this form to the tester so it can run SelectMyobTest and InsertMyobTest, then
        ' pre-loads the last failing SQL.
        SQLTester.dl = Me
        SQLTester.setText(strLastErrorSql)
        SQLTester.Show()
    End Sub
  
    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()

    End Sub

    Private Sub FilesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilesToolStripMenuItem.Click
        ' Opens Explorer at the folder named by the LocalFiles app setting.
        Process.Start("explorer.exe", ConfigurationManager.AppSettings("LocalFiles"))
    End Sub
    Private Sub Download_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Sets the instruction label and shows the SQL tester only for the ODBC accounting
        ' integration; any other FinancialType leaves both as designed.
        Select Case FinancialType
            Case IntegrationType.myob
                Label3.Text = "1. Please log off all users from MYOB"
                SQLTesterToolStripMenuItem.Visible = True

            Case IntegrationType.Quickbooks
                Label3.Text = "QuickBooks Integration"
                SQLTesterToolStripMenuItem.Visible = False


        End Select
    End Sub

End Class
