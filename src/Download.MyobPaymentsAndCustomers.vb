' Imports payment and customer files into an accounting data file over ODBC, and holds the form's
' menu and load handlers. Payment XML is checked record by record against customer, sale and
' lock-period data read back through SelectMyob; rejected records go to dtCustomerCRPayments with
' a reason, and accepted ones become insert statements run together by InsertMyob. Customer files
' become one insert per row through GenerateQry_Insert_CustomerCard. SelectMyob and InsertMyob use
' the shared m_objOdbcConn without opening it, so the caller must open it first, while the Test
' variants open and close it themselves. A source file is moved by MoveFile only when it holds no
' records or its inserts succeed, and a failed ODBC statement is kept in strLastErrorSql for the
' SQL tester menu.
Imports WindowsApplication1.PrintReport
Imports WindowsApplication1.core
Imports System.Data.Odbc
Imports System.Text
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Xml
Imports System.Configuration
Imports LumenWorks.Framework.IO.Csv
Imports WindowsApplication1.ValsaVex.Data

Partial Public Class Download
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Chosen through FinancialType in Download_Load; None matches neither case there, so the label
    ''' and menu keep their designer state.
    ''' </summary>
    Enum IntegrationType
        None
        myob
        quickbooks
    End Enum

#Region " Methods "
    ''' <summary>
    ''' Returns True when the file is moved; every InsertMyob failure throws, so a False result can
    ''' only come from the list insert returning False.
    ''' </summary>
    Public Function ImportStep3_Payments(ByVal filename As String) As Boolean
        Dim lsSQL As New List(Of String)
        ' Read once before the loop, and Rows(0) assumes the data file has this row; a missing row
        ' throws as soon as a payment reaches the date check.
        Dim dtLockPeriod As DataTable = SelectMyob("select LockPeriodDate from DataFileInformation")
        Try
            Dim doc As New XmlDocument()
            doc.Load(filename)
            ' A file with no Payment elements counts as done and is moved without touching the
            ' database.
            If doc.SelectNodes("/valsavex/Payment").Count = 0 Then
                MoveFile(filename)
                Return True
            End If

            Dim nodes As XmlNodeList = doc.SelectNodes("/valsavex/Payment")
            For Each node As XmlNode In nodes
                ' Each Payment element must have every one of these children; a missing one gives
                ' a null node, throws, and the whole file fails with nothing inserted.
                Dim strInvoiceNo As String = node.SelectSingleNode("Invoiceno").InnerText
                Dim strCustomerCode As String = node.SelectSingleNode("CustomerCode").InnerText
                Dim strCustomerName As String = node.SelectSingleNode("CustomerName").InnerText
                Dim strPaymentDate As String = node.SelectSingleNode("Date").InnerText
                Dim strSubTotal As String = node.SelectSingleNode("Subtotal").InnerText
                Dim strGST As String = node.SelectSingleNode("GST").InnerText
                Dim strTOTAL As String = node.SelectSingleNode("Total").InnerText
                Dim strTransactionType As String = node.SelectSingleNode("Type").InnerText
                Dim strLocation As String = node.SelectSingleNode("Location").InnerText
                Dim strLocationCode As String = node.SelectSingleNode("LocationCode").InnerText
                ' Normalises to eight characters before the sale lookup, e.g. "1234" becomes
                ' "00001234".
                strInvoiceNo = ReFormatInvoiceNo(strInvoiceNo)

                ' Queues a customer card import row for this code and then reads the customer
                ' back, so the Rows(0) use below expects the card to exist by the time the select
                ' runs.
                Dim dtCustomer As DataTable = InsertSaleCustomer("select * from customers where CARDIDENTIFICATION='" + EscapeSql(strCustomerCode) + "'", "insert into Import_Customer_Cards (CardId,CoLastName,PaymentIsDue,DiscountDays,BalanceDueDays,PercentDiscount,PercentMonthlyCharge,TaxCode,UseCustomersTaxCode,InvoiceDelivery)" & "values ('" + EscapeSql(strCustomerCode) + "','" & EscapeSql(strCustomerName) & "','3','1','1','0','0','GST','Y','P')")
                ' The invoice must belong to this customer's card record, so the same invoice
                ' number under another customer counts as not found.
                Dim dtOriginalSaleDetails As DataTable = SelectMyob(" select SaleID, InvoiceNumber, OutstandingBalance,InvoiceDate, InvoiceStatusID from Sales where InvoiceNumber='" & EscapeSql(strInvoiceNo) & "' and CardRecordId=" + dtCustomer.Rows(0)("CardRecordId").ToString)

                ' Reasons are checked in order and only the first that applies is recorded; a
                ' payment with a reason is left out of the insert.
                If dtOriginalSaleDetails.Rows.Count <= 0 Then
                    dtCustomerCRPayments.AddNewRow(strInvoiceNo, strCustomerCode, strCustomerName, strPaymentDate, strSubTotal, strGST, strTOTAL, strTransactionType, strLocation, strLocationCode, "Invoice #  Not Found")
                ElseIf strSubTotal <= 0 Or strTransactionType.ToUpper = "NIL PAY" Then
                    dtCustomerCRPayments.AddNewRow(strInvoiceNo, strCustomerCode, strCustomerName, strPaymentDate, strSubTotal, strGST, strTOTAL, strTransactionType, strLocation, strLocationCode, "Payment not allowed on Credit")
                ElseIf dtOriginalSaleDetails.Rows.Count = 0 Then
                    dtCustomerCRPayments.AddNewRow(strInvoiceNo, strCustomerCode, strCustomerName, strPaymentDate, strSubTotal, strGST, strTOTAL, strTransactionType, strLocation, strLocationCode, "Invoice # not found")
                ElseIf dtOriginalSaleDetails.Rows(0)("InvoiceStatusID").ToString <> "O" Then
                    dtCustomerCRPayments.AddNewRow(strInvoiceNo, strCustomerCode, strCustomerName, strPaymentDate, strSubTotal, strGST, strTOTAL, strTransactionType, strLocation, strLocationCode, "Payment not allowed on Credit")
                ElseIf CDate(dtLockPeriod.Rows(0)("LockPeriodDate")) > CDate(strPaymentDate) Then
                    dtCustomerCRPayments.AddNewRow(strInvoiceNo, strCustomerCode, strCustomerName, strPaymentDate, strSubTotal, strGST, strTOTAL, strTransactionType, strLocation, strLocationCode, "Payment Dateis on or before the opening date of the company data file")
                Else
                    ' Builds one Import_Receive_Payments row: the invoice number fills both
                    ' TransactionID and InvoiceNumber, InvoiceDate is left blank, AmountApplied is
                    ' the total, and the memo joins the type and customer name.
                    Dim strBuilder As New StringBuilder
                    With strBuilder
                        .AppendLine("INSERT INTO Import_Receive_Payments (CoLastName,DepositAccount,TransactionID,ReceiptDate,InvoiceNumber,InvoiceDate,AmountApplied,Memo,PaymentMethod,CardID,RecordID)")
                        .Append("VALUES (")
                        Dim blnAddComma = True
                        If blnAddComma Then
                            blnAddComma = False
                        Else
                            .Append(",")
                        End If
                        .Append("('")
                        .Append(EscapeSql(dtCustomer.Rows(0)("Name")))
                        .Append("','")
                        ' The configured undeposited-funds account number, inserted without
                        ' escaping.
                        .Append(strAccountsUndepositedFundsAccountNumber)
                        .Append("','")
                        .Append(EscapeSql(strInvoiceNo))
                        .Append("','")
                        ' The payment date is parsed with the current culture and rewritten in
                        ' strMyobDateFormat.
                        .Append(CDate(strPaymentDate).ToString(strMyobDateFormat))
                        .Append("','")
                        .Append(EscapeSql(strInvoiceNo))
                        .Append("','")
                        .Append("")
                        .Append("','")
                        .Append(EscapeSql(strTOTAL))
                        .Append("','")
                        .Append(EscapeSql(strTransactionType & " " & strCustomerName))
                        .Append("','")
                        .Append(EscapeSql(strTransactionType))
                        .Append("','")
                        .Append(EscapeSql(strCustomerCode))
                        .Append("','")
                        ' RecordID carries the card record id from the customer lookup, not the
                        ' customer code.
                        .Append(dtCustomer.Rows(0)("CardRecordId").ToString)
                        .Append("')")
                        .Append(")")
                    End With

                    lsSQL.Add(strBuilder.ToString)
                End If
            Next
            ' All accepted payments go in one call, so one ODBC error stops the rest of the list
            ' and the file stays where it is.
            If InsertMyob(lsSQL) Then
                MoveFile(filename)
                Return True
            End If
        Catch ex As Exception
            ' The full exception text goes to the status line; the rethrow wraps it with the file
            ' name for the caller.
            UpdateStatusMessage(ex.ToString)
            Throw New Exception("Error Occurred during processing of file " & filename, ex)

        End Try

    End Function

    Public Function ImportStep4_Customers(ByVal filename As String) As Boolean
        Try
            ' Rows come from ValsaVex.Data.Customer.GetDataTable; an empty table moves the file
            ' straight away.
            Dim datatable_customers As DataTable = ValsaVex.Data.Customer.GetDataTable(filename)
            Dim sb As New StringBuilder
            If datatable_customers.Rows.Count = 0 Then
                MoveFile(filename)
                Return True
            End If

            Dim result As Boolean = True
            For Each row As DataRow In datatable_customers.Rows
                sb = GenerateQry_Insert_CustomerCard(row)
                ' InsertMyob throws rather than returning False, so a failing row ends the loop
                ' through the Catch and later rows are not attempted.
                result = result And InsertMyob(sb.ToString)
            Next

            If result Then
                MoveFile(filename)
            End If

            Return result
        Catch ex As Exception
            UpdateStatusMessage(ex.ToString)
            Throw New Exception("Error Occurred during processing of file " & filename, ex)
        End Try
    End Function

    ''' <summary>
    ''' Column values are quoted strings in the same order as the column list; a Nothing row yields
    ''' an empty builder.
    ''' </summary>
    Private Function GenerateQry_Insert_CustomerCard(ByVal row As DataRow) As StringBuilder
        Dim sql As New StringBuilder

        If Not row Is Nothing Then
            With sql
                .AppendLine("INSERT INTO Import_Customer_Cards (CoLastName,CardID,CardStatus,Address1AddressLine1,Address1AddressLine2,Address1AddressLine3,Address1City,Address1State,Address1PostCode,Address1Phone1,Address1Phone2,Address1Phone3,Address1Fax,Address1Email,Address1Website,Address1ContactName,Address1Salutation,PaymentIsDue,DiscountDays,BalanceDueDays,PercentDiscount,PercentMonthlyCharge,TaxCode,UseCustomersTaxCode,InvoiceDelivery)")
                .Append("VALUES (")

                .Append("'")
                ' Uses the company name when present, otherwise first name and surname, e.g.
                ' "Jane" and "Smith" give "Jane Smith".
                .Append(EscapeSql(IIf(row.Item("CONAME").ToString <> "", row.Item("CONAME").ToString, row.Item("NAME").ToString & " " & row.Item("SURNAME").ToString)))
                .Append("','")
                .Append(EscapeSql(row.Item("CODE").ToString))
                .Append("','")
                ' CardStatus is "N" only when INACTIVE reads "false" in any case; an empty or
                ' other value marks the card inactive.
                .Append(IIf(row.Item("INACTIVE").ToString.ToUpper = "FALSE", "N", "Y"))
                .Append("','")
                .Append(EscapeSql(row.Item("ADD").ToString))
                .Append("','")
                .Append(EscapeSql(row.Item("ADD1").ToString))
                .Append("','")
                .Append(EscapeSql(row.Item("ADD2").ToString))
                .Append("','")
                .Append(EscapeSql(row.Item("SUB").ToString))
                .Append("','")
                .Append(EscapeSql(row.Item("STATE").ToString))
                .Append("','")
                .Append(EscapeSql(row.Item("PCODE").ToString))

                .Append("','")
                .Append(EscapeSql(row.Item("PHWORK").ToString))

                .Append("','")
                .Append(EscapeSql(row.Item("CUSTMOB").ToString))

                .Append("','")
                .Append(EscapeSql(row.Item("PHHOME").ToString))

                .Append("','")
                .Append(EscapeSql(row.Item("COFAX").ToString))

                .Append("','")
                .Append(EscapeSql(row.Item("COEMAIL").ToString))

                .Append("','")
                .Append(EscapeSql(row.Item("CUSTWEB").ToString))

                .Append("','")
                ' The contact name is cut to its first 24 characters, so a 30-character name keeps
                ' 24.
                Dim nameContact As String = row.Item("NAME").ToString & " " & row.Item("SURNAME").ToString
                If nameContact.Length > 24 Then
                    nameContact = FormatNameString(nameContact, 24)
                End If
                .Append(EscapeSql(nameContact))
                .Append("','")
                .Append(EscapeSql(row.Item("TITLE").ToString))

                ' Fixed terms, tax code GST and delivery flag, the same values the payment import
                ' uses when it queues a customer card.
                .Append("','")
                .Append("3")
                .Append("','")
                .Append("1")
                .Append("','")
                .Append("1")
                .Append("','")
                .Append("0")
                .Append("','")
                .Append("0")
                .Append("','")
                .Append("GST")
                .Append("','")
                .Append("Y")
                .Append("','")
                .Append("P")
                .Append("'")
                .Append(")")

            End With
        End If

        Return sql
    End Function

    ''' <summary>
    ''' Doubles single quotes so a value stays inside its quoted literal, e.g. O'Brien becomes
    ''' O''Brien; Nothing becomes an empty string.
    ''' </summary>
    Private Function EscapeSql(ByVal value As Object) As String
        Return Convert.ToString(value).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Requires name to be at least length characters, else Substring throws;
    ''' GenerateQry_Insert_CustomerCard only calls it for names longer than 24.
    ''' </summary>
    Public Function FormatNameString(ByVal name As String, ByVal length As Integer) As String
        Dim formattedName As String = ""
        formattedName = name.Substring(0, length)
        Return formattedName
    End Function

    ''' <summary>
    ''' Left-pads with zeros until the length reaches eight; a string already eight or longer comes
    ''' back unchanged.
    ''' </summary>
    Public Function FormatInvoiceNo(ByVal invNO As String)
        Dim len = invNO.Length
        While len < 8
            len = len + 1
            invNO = "0" & invNO
        End While
        Return invNO

    End Function

    ''' <summary>
    ''' Always runs the insert first, then returns the select result, so the caller gets the row
    ''' whether it existed before or not.
    ''' </summary>
    Public Function InsertSaleCustomer(ByVal query As String, ByVal insertquery As String) As DataTable
        InsertMyob(insertquery)
        InsertSaleCustomer = SelectMyob(query)
    End Function

    ''' <summary>
    ''' Selects the job first and inserts a detail job only when none exists, then reads it back so
    ''' the result includes the new row.
    ''' </summary>
    Public Function InsertJob(ByVal jobNumber As String, ByVal jobName As String) As DataTable
        InsertJob = SelectMyob("select * from jobs where JobNumber='" & EscapeSql(jobNumber) & "'")
        If InsertJob.Rows.Count = 0 Then
            InsertMyob("insert into Import_Jobs (JobNumber,JobName,Header,PercentComplete) values ('" & EscapeSql(jobNumber) & "','" & EscapeSql(jobName) & "','D',0)")
            InsertJob = SelectMyob("select * from jobs where JobNumber='" & EscapeSql(jobNumber) & "'")
        End If
    End Function

    ''' <summary>
    ''' Longer than eight drops the character at index 3, e.g. "ABC-12345" becomes "ABC12345";
    ''' shorter is zero-padded by FormatInvoiceNo.
    ''' </summary>
    Public Function ReFormatInvoiceNo(ByVal inv As String) As String
        If inv.Length > 8 Then
            Return inv.Remove(3, 1)
        ElseIf inv.Length < 8 Then
            Return FormatInvoiceNo(inv)
        Else
            Return inv
        End If

    End Function

    ''' <summary>
    ''' Runs the GetProductID procedure on the open connection and returns MYOB_PRODID from its
    ''' first row, or an empty string when it returns no rows.
    ''' </summary>
    Public Function GetMYOBProductID() As String
        Dim strProductID As String = String.Empty

        Dim stdQryGetProdID = m_objOdbcConn.CreateCommand
        stdQryGetProdID.CommandText = "Call GetProductID"
        stdQryGetProdID.CommandType = CommandType.StoredProcedure
        Dim reader As OdbcDataReader = stdQryGetProdID.ExecuteReader()
        If reader.Read Then
            strProductID = reader("MYOB_PRODID")
        End If
        reader.Close()
        Return strProductID
    End Function

    ''' <summary>
    ''' Looks up by TaxCodeId, falls back to the row whose TaxCode is paramDefaultTax, and returns
    ''' paramDefaultTax itself when neither lookup finds a row.
    ''' </summary>
    Public Function GetTaxCode(ByVal sellTaxCode As String) As String

        Dim dtTax As DataTable = SelectMyob("select * from Taxcodes where TaxCodeId='" & EscapeSql(sellTaxCode) & "'")

        If dtTax.Rows.Count = 0 Then
            dtTax = SelectMyob("select * from Taxcodes where TaxCode='" & EscapeSql(paramDefaultTax) & "'")
        End If

        If dtTax.Rows.Count = 0 Then
            Return paramDefaultTax
        Else
            Return dtTax.Rows(0)("TaxCode")
        End If

    End Function

    ''' <summary>
    ''' Same as SelectMyob but opens the connection first and closes it in Finally, so it works when
    ''' the connection is closed.
    ''' </summary>
    Public Function SelectMyobTest(ByVal sQuery As String) As DataTable

        Try
            OpenMyob()
            Dim da As New OdbcDataAdapter(sQuery, Me.m_objOdbcConn)
            Dim ds As New DataSet
            da.Fill(ds, "ImportWarnings")
            SelectMyobTest = ds.Tables(0)

        Catch ex As Exception
            Throw ex
        Finally
            CloseMyob()
        End Try

    End Function

    ''' <summary>
    ''' Expects m_objOdbcConn to be open already; the result table is named "ImportWarnings"
    ''' whatever the query.
    ''' </summary>
    Private Function SelectMyob(ByVal sQuery As String) As DataTable

        Dim da As New OdbcDataAdapter(sQuery, Me.m_objOdbcConn)
        Dim ds As New DataSet
        da.Fill(ds, "ImportWarnings")
        Return ds.Tables(0)
    End Function

    Public Sub Log(ByVal log As String)
        ' Appends with a timestamp, so the file grows across runs and is never trimmed here.
        ' A user without rights to create the file in the drive root gets no log, and the caller
        ' (every insert) goes on.
        Try
            Using sw As StreamWriter = New StreamWriter("C:\log.txt", True)
                sw.WriteLine(Date.Now & " " & log)
                sw.Close()
            End Using
        Catch ex As UnauthorizedAccessException
        End Try

    End Sub

    ''' <summary>
    ''' Returns text for display instead of throwing: a success message, the translated ODBC error
    ''' after rollback, or the exception text.
    ''' </summary>
    Public Function InsertMyobTest(ByVal query As String) As String

        Try
            OpenMyob()
            Dim stdInsMyob As New OdbcCommand
            stdInsMyob = Me.m_objOdbcConn.CreateCommand
            Dim objODBCTrans As OdbcTransaction = Me.m_objOdbcConn.BeginTransaction
            Try
                stdInsMyob.Transaction = objODBCTrans
                stdInsMyob.CommandText = query


                stdInsMyob.ExecuteNonQuery()

                objODBCTrans.Commit()
                Return "No errors with Insert statement"

            Catch oODBCex As OdbcException
                objODBCTrans.Rollback()
                Return GetADONETError(oODBCex)
            Catch ex As Exception
                Return ex.Message
            End Try

        Catch ex As Exception
            Return ex.ToString
        Finally
            CloseMyob()
        End Try



    End Function

    ''' <summary>
    ''' Runs one statement in its own transaction and logs it before running; it returns True on
    ''' success and otherwise rethrows after recording the failure.
    ''' </summary>
    Public Function InsertMyob(ByVal query As String) As Boolean
        Dim stdInsMyob As New OdbcCommand

        stdInsMyob = Me.m_objOdbcConn.CreateCommand
        Dim objODBCTrans As OdbcTransaction = Me.m_objOdbcConn.BeginTransaction
        Try
            Log(query)
            stdInsMyob.Transaction = objODBCTrans
            stdInsMyob.CommandText = query

            stdInsMyob.ExecuteNonQuery()

            objODBCTrans.Commit()


        Catch oODBCex As OdbcException
            Dim strError As String

            objODBCTrans.Rollback()
            ' Kept so the SQL tester menu can show the statement that failed.
            Me.strLastErrorSql = query
            strError = GetADONETError(oODBCex)
            Me.UpdateStatusMessage(strError)
            Me.Log(strError)

            Throw oODBCex

        Catch ex As Exception
            ' Disposing rolls the transaction back, so the shared connection can begin the next.
            objODBCTrans.Dispose()
            Me.Log(ex.Message)

            Throw ex

        End Try
        Return True


    End Function

    ''' <summary>
    ''' Runs each statement in order on one transaction, sending "END TRANSACTION" after each; a
    ''' statement that is exactly ")" is skipped.
    ''' </summary>
    Public Function InsertMyob(ByVal arrStatements As List(Of String)) As Boolean
        Dim Query As String = ""
        Dim sb As New StringBuilder
        Dim stdInsMyob As New OdbcCommand
        stdInsMyob = Me.m_objOdbcConn.CreateCommand
        Dim objODBCTrans As OdbcTransaction = Me.m_objOdbcConn.BeginTransaction
        stdInsMyob.Transaction = objODBCTrans
        Try


            For Each Query In arrStatements
                Log(Query)
                If Query <> ")" Then
                    ' sb collects the statements run so far, so strLastErrorSql holds everything
                    ' up to and including the one that failed.
                    sb.AppendLine(Query)
                    stdInsMyob.CommandText = Query
                    stdInsMyob.ExecuteNonQuery()

                    stdInsMyob.CommandText = "END TRANSACTION"
                    stdInsMyob.ExecuteNonQuery()

                End If
            Next

            objODBCTrans.Commit()
            ' The status text matches the one InsertMyobTest returns on success.
            Me.UpdateStatusMessage("No errors with Insert statement")

        Catch oODBCex As OdbcException
            Dim strError As String

            Me.strLastErrorSql = sb.ToString
            ' Rolled back first: GetADONETError's query throws while a transaction is pending.
            Dim serious As Boolean = CheckADONETError(oODBCex)
            If serious Then objODBCTrans.Rollback()
            strError = GetADONETError(oODBCex)
            Me.UpdateStatusMessage(strError)
            Me.Log(strError)

            ' Only a message ending in "Transaction rollback" or a native error from 10000 to
            ' 19999 rolls back. Any other ODBC error commits what already ran. Either way the
            ' error is rethrown, and the remaining statements in the list are not executed.
            If Not serious Then objODBCTrans.Commit()
            Throw oODBCex

        Catch ex As Exception
            ' Disposing rolls back a transaction still open; a committed one is left as it is.
            objODBCTrans.Dispose()
            Me.Log(ex.Message)

            Throw ex

        End Try
        Return True


    End Function


    ''' <summary>
    ''' Scans every error and returns True at the first whose message ends with "Transaction
    ''' rollback" or whose native number is in 10000 to 19999; no errors gives False.
    ''' </summary>
    Public Function CheckADONETError(ByVal ex As OdbcException) As Boolean
        Dim strMessage As String = ""
        Dim iErrorNumber As Long = 0

        If ex.Errors.Count = 0 Then Return False

        For Each err As OdbcError In ex.Errors
            strMessage = err.Message
            iErrorNumber = err.NativeError
            If strMessage.EndsWith("Transaction rollback") = True Then
                Return True
            End If

            If iErrorNumber >= 10000 And iErrorNumber < 20000 Then
                Return True
            End If
        Next

        Return False


    End Function

    ''' <summary>
    ''' Only an error whose message ends with "Transaction rollback" sets the number; otherwise it
    ''' stays zero and the Else branch returns the first error's message. strHelpSite is cleared
    ''' each call and set only from that branch.
    ''' </summary>
    Public Function GetADONETError(ByVal ex As OdbcException) As String
        Dim strMessage As String = ""
        Dim iErrorNumber As Long = 0
        Dim strSql As String
        Dim dv As OdbcDataAdapter
        Dim subDs As DataSet

        Dim dr As DataRow

        strHelpSite = ""

        If ex.Errors.Count = 0 Then Return strMessage

        For Each err As OdbcError In ex.Errors
            strMessage = err.Message
            If strMessage.EndsWith("Transaction rollback") = True Then
                iErrorNumber = err.NativeError
                Exit For
            End If
        Next

        ' Import errors are stored at native number minus 10000, e.g. native 10174 reads
        ' ImportErrorID 174 and the text starts "Error: 10174 ".
        If iErrorNumber >= 10000 And iErrorNumber < 20000 Then
            strMessage = "Error: " & iErrorNumber.ToString & " "
            iErrorNumber = iErrorNumber - 10000
            strSql = "Select Description from ImportErrors where ImportErrorID = " & iErrorNumber.ToString

        ElseIf iErrorNumber >= 1 And iErrorNumber < 10000 Then
            strSql = "Select Description from ImportWarnings where ImportWarningID = " & iErrorNumber.ToString
            strMessage = "Warning: " & iErrorNumber.ToString & " "
        ElseIf iErrorNumber >= 20000 Then
            strSql = "Select Description from InternalODBCErrors where NativeErrorNumber = " & iErrorNumber.ToString
            strMessage = iErrorNumber.ToString & " "
        Else
            Dim help As New Hashtable
            help.Add(10174, "http://www.pos-support.example/Support/PCSetupHome/CFI.aspx#10174")
            For Each err As OdbcError In ex.Errors
                strMessage = err.Message
                ' Only the first error is examined because of the Exit For; a native number in the
                ' table sets the help link and description fields.
                If help.ContainsKey(err.NativeError) Then
                    strHelpSite = help.Item(err.NativeError)
                    strHelpDescription = ex.Message
                End If
                Exit For
            Next
            Return strMessage
        End If

        ' Runs on the shared connection; every matching description row is appended after the
        ' prefix.
        dv = New OdbcDataAdapter(strSql, Me.m_objOdbcConn)
        subDs = New DataSet
        dv.Fill(subDs, "ImportWarnings")

        For Each dr In subDs.Tables("ImportWarnings").Rows
            strMessage = strMessage & dr("Description")
        Next

        Return strMessage

    End Function


    ' This function translate inputstring to ASCII string 
    Public Function RemoveNonAsciiChars(ByVal inputString As String) As String

        ' Encodes as UTF-8, converts to ASCII with an empty replacement, so each non-ASCII
        ' character is dropped, e.g. "café" becomes "caf".
        Return System.Text.Encoding.ASCII.GetString(System.Text.Encoding.Convert(Encoding.UTF8, Encoding.GetEncoding(Encoding.ASCII.EncodingName, New EncoderReplacementFallback(String.Empty), New DecoderExceptionFallback()), Encoding.UTF8.GetBytes(inputString)))
    End Function

#End Region


#Region " Button / Menu Clicks "

    Private Sub OptionsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptionsToolStripMenuItem.Click
        frmSettings.Show()
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        AboutBox1.Show()
    End Sub

    Private Sub ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem1.Click
        ' The help address comes from the strHelpLink app setting and opens with the system's
        ' default handler.
        Process.Start(System.Configuration.ConfigurationManager.AppSettings("strHelpLink"))
    End Sub

    Private Sub SQLTesterToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SQLTesterToolStripMenuItem.Click
        ' The tester gets this form and the last failed SQL, set by either InsertMyob overload.
        SQLTester.dl = Me
        SQLTester.setText(Me.strLastErrorSql)
        SQLTester.Show()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

#End Region

    Private Sub FilesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilesToolStripMenuItem.Click
        ' Opens Explorer at the folder named by the LocalFiles app setting.
        Process.Start("explorer.exe", ConfigurationManager.AppSettings("LocalFiles"))
    End Sub

    Private Sub Download_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Select Case FinancialType
            Case IntegrationType.myob
                Me.Label3.Text = "1. Please log off all users from MYOB"
                Me.SQLTesterToolStripMenuItem.Visible = True
            Case IntegrationType.quickbooks
                Me.Label3.Text = "QuickBooks Integration"
                Me.SQLTesterToolStripMenuItem.Visible = False
        End Select

    End Sub

    ''' <summary>
    ''' Case-sensitive substring match on process names, e.g. "note" matches "notepad"; a process
    ''' that exits during the scan is skipped.
    ''' </summary>
    Public Function IsProcessOpen(ByVal name As String) As Boolean
        Dim sn As String
        For Each clsProcess As Process In Process.GetProcesses()
            Try : sn = clsProcess.ProcessName : Catch ex As InvalidOperationException : Continue For : End Try
            If sn.Contains(name) Then
                Return True
            End If
        Next

        Return False
    End Function

    Public Delegate Sub EnableDisableIntegrationBtn(ByVal status As Boolean)
    Public Delegate Sub SetProgressCallback(ByVal value As Integer)
    Public Delegate Sub SetTextCallback(ByVal msg As String)
    Public Delegate Sub ShowErrorCallBack()
    Public Delegate Sub ShowReportCallBack()
End Class
