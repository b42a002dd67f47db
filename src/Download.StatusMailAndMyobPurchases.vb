' Code for one part of the main form: reporting errors, reflecting progress in the window, sending
' mail and importing purchase XML files into the accounting database's import tables. Work that
' runs off the UI thread updates the window through the Invoke wrappers, which marshal each change
' onto the form's thread. The purchase import runs in two passes. The first pass checks every item
' code against the Items table before anything is written. The second builds one multi-row INSERT
' per purchase, hands them all to InsertMyob, and moves the file to Audit on success. The methods
' share form-level state such as strHelpSite, strLastErrorSql, dtdefaultTerms, paramMiscStock and
' multiLocation.
Imports System
Imports System.IO
Imports System.Xml
Imports System.Text
Imports System.Configuration
Imports System.Drawing
Imports System.Data
Imports LumenWorks.Framework.IO.Csv
Imports System.Net.Mail
Imports System.Windows.Forms

Partial Public Class Download
    Inherits System.Windows.Forms.Form

#Region "Global Variables."

#End Region

#Region "Help,HelpMailMsg Streams"
    ''' <summary>
    ''' Chooses one of two error paths by the form-level help site. With no help site set, the user
    ''' is asked whether to mail a report. With one set, the help window is shown on the form's
    ''' thread.
    ''' </summary>
    Public Sub ShowErrorOptions(ByVal exMessage As String)

        Dim result As DialogResult
        Dim delegate1 As ShowErrorCallBack

        ' An empty help site means no specific help page is known, so the fallback is to offer a
        ' report by mail.
        If strHelpSite = "" Then
            result = MessageBox.Show("Integration Failed. Do you want to send Error Report to ValsaVex? ", "Error ", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)

            If result = System.Windows.Forms.DialogResult.Yes Then
                ' Mail is sent only if AdminEmail or ValsaVexEmail is set. SendEmail falls back to
                ' ValsaVexEmail when AdminEmail is empty.
                If (ConfigurationManager.AppSettings("AdminEmail") <> String.Empty) OrElse (ConfigurationManager.AppSettings("ValsaVexEmail") <> String.Empty) Then
                    ' The report body joins the exception text, the last SQL that failed and the
                    ' whole status log, one per line, so the recipient sees the full run.
                    SendEmail(ConfigurationManager.AppSettings("AdminEmail"), "Financial Integration Error: " & ConfigurationManager.AppSettings("UserName").ToString, "Integration Error" & ControlChars.NewLine & exMessage & _
                  ControlChars.NewLine & strLastErrorSql & ControlChars.NewLine & txtStatusBox.Text, ConfigurationManager.AppSettings("EmailCC"), ConfigurationManager.AppSettings("EmailBCC"), ConfigurationManager.AppSettings("FromEmail"), False)

                End If
            End If
        Else
            ' Invoke is used because this method can be reached from a worker thread, while the
            ' help window must be created on the form's thread.
            delegate1 = AddressOf ShowError
            Me.Invoke(delegate1)
        End If
    End Sub
    ''' <summary>
    ''' Runs on the form's thread by way of Invoke. It shows the help site and description set by
    ''' the failing code.
    ''' </summary>
    Private Sub ShowError()
        Dim msg As New ErrorMessageBox
        msg.Show(strHelpSite, strHelpDescription)
        ' Clearing the site means the next error takes the mail-report path unless new help is set
        ' first.
        strHelpSite = ""
    End Sub

#End Region

#Region "Invoke method for Button Enable"
    ''' <summary>
    ''' Exit and Integrate are always switched together, so the user cannot exit or start a second
    ''' run while one is active. Calls from other threads are re-sent through Invoke to
    ''' EnableIntegrateButton.
    ''' </summary>
    Public Sub EnableIntegrateButtonInvoke(ByVal status As Boolean)
        If btnIntegrate.InvokeRequired Then
            Dim btndelegate As EnableDisableIntegrationBtn = AddressOf EnableIntegrateButton
            Me.Invoke(btndelegate, New Object() {status})
        Else
            ExitToolStripMenuItem.Enabled = status
            btnIntegrate.Enabled = status
        End If
    End Sub
    Public Sub EnableIntegrateButton(ByVal status As Boolean)
        ExitToolStripMenuItem.Enabled = status
        btnIntegrate.Enabled = status
    End Sub

#End Region

#Region "File moving based on status"
    ''' <summary>
    ''' Moves a processed file into an "Audit" folder under its own directory; for example,
    ''' C:\In\p.xml goes to C:\In\Audit.
    ''' </summary>
    Public Sub MoveFile(ByVal file As String)
        Dim fi As New FileInfo(file)
        fileUtility.MoveFile(fi.Name, fi.DirectoryName, fi.DirectoryName & "\Audit")
    End Sub

#End Region

#Region "Invoke method for progress bar"

    ''' <summary>
    ''' InvokeRequired is tested on the status box, which belongs to the same form thread as the
    ''' progress bar. The value must lie within the bar's Minimum and Maximum, or setting Value
    ''' throws.
    ''' </summary>
    Public Sub UpdateProgressBar(ByVal value As Integer)
        If txtStatusBox.InvokeRequired Then
            Dim d As SetProgressCallback = AddressOf SetProgress
            Me.Invoke(d, New Object() {value})
        Else
            ProgressBar1.Value = value
            ProgressBar1.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' The Invoke path only sets the value; the direct path also forces a repaint.
    ''' </summary>
    Private Sub SetProgress(ByVal value As Integer)
        ProgressBar1.Value = value
    End Sub
#End Region

#Region "Invoke method to set text in the status message box."

    ''' <summary>
    ''' Each message becomes one line of the running log, which is also included in mailed error
    ''' reports.
    ''' </summary>
    Public Sub UpdateStatusMessage(ByVal msg As String)

        If txtStatusBox.InvokeRequired Then
            Dim d As New SetTextCallback(AddressOf SetTxt)
            Me.Invoke(d, New Object() {msg})
        Else
            txtStatusBox.Text &= msg & vbCrLf
            txtStatusBox.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Used on the Invoke path. Beyond appending the line, it moves the caret to the end and
    ''' scrolls, so the newest line stays visible.
    ''' </summary>
    Private Sub SetTxt(ByVal msg As String)
        txtStatusBox.Text &= msg & vbCrLf
        txtStatusBox.SelectionStart = txtStatusBox.TextLength 'End of string.
        txtStatusBox.ScrollToCaret()
    End Sub
#End Region

#Region "Send Email Message"
    'Send Only message Email.
    Public Function SendEmail(ByVal emailTo As String, ByVal emailSubject As String, _
                             ByVal emailBody As String, Optional ByVal emailCC As String = "", _
                             Optional ByVal emailBCC As String = "", _
                               Optional ByVal emailFrom As String = "support@vendor.example", _
                               Optional ByVal isBodyHtml As Boolean = False) As Boolean

        ' Sends a plain message through the SMTP server named by the ExchangeServer setting. On
        ' failure it logs, shows the error and returns False, instead of throwing.
        Dim emailMessage As New System.Net.Mail.MailMessage()
        Dim smtpEmail As New SmtpClient(ConfigurationManager.AppSettings("ExchangeServer"))

        ' The sender's display name is the address itself.
        emailMessage.From = New MailAddress(emailFrom, emailFrom)

        ' With no recipient, ValsaVexEmail receives the mail directly. With one, ValsaVexEmail is
        ' copied in CC instead.
        If emailTo <> String.Empty Then
            emailMessage.[To].Add(New MailAddress(emailTo))
        Else
            emailMessage.[To].Add(New MailAddress(ConfigurationManager.AppSettings("ValsaVexEmail")))
        End If

        If emailCC <> "" Then
            emailMessage.CC.Add(New MailAddress(emailCC))
        End If

        If (ConfigurationManager.AppSettings("ValsaVexEmail") <> String.Empty) AndAlso (emailTo <> String.Empty) Then
            emailMessage.CC.Add(New MailAddress(ConfigurationManager.AppSettings("ValsaVexEmail")))
        End If


        If emailBCC <> "" Then
            emailMessage.Bcc.Add(New MailAddress(emailBCC))
        End If


        emailMessage.IsBodyHtml = isBodyHtml
        emailMessage.Subject = emailSubject

        'If sends as Html.
        If isBodyHtml Then
            ' Two line breaks are added after the body, as "<br/><br/>" in HTML or as newlines in
            ' plain text.
            emailMessage.Body = emailBody & "<br/><br/>"
        Else
            emailMessage.Body = emailBody & ControlChars.NewLine & ControlChars.NewLine
        End If


        Try
            smtpEmail.Send(emailMessage)
            Return True
        Catch ex As Exception
            ' Log exception and notify user
            Dim errMsg As String = "Failure sending mail to:" & emailMessage.To(0).Address & ControlChars.NewLine
            ' The inner exception is preferred because SmtpClient usually wraps the real cause,
            ' such as a refused connection. The report names only the first To address.
            If Not (ex.InnerException Is Nothing) Then
                errMsg &= ex.InnerException.Message
            Else
                errMsg &= ex.Message
            End If

            Log(errMsg)
            UpdateStatusMessage(errMsg)
            MessageBox.Show(errMsg)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends a message with an attachment. Unlike the overload above, a failed send returns False
    ''' without logging or showing anything, so the caller must check the result.
    ''' </summary>
    Public Function SendEmail(ByVal emailTo As String, ByVal emailSubject As String, _
                               ByVal emailBody As String, _
                               ByVal EmailAttachment As Attachment, _
                               Optional ByVal emailCC As String = "", _
                               Optional ByVal emailBCC As String = "", _
                                 Optional ByVal emailFrom As String = "help@vendor.example", _
                               Optional ByVal isBodyHtml As Boolean = False) As Boolean

        Dim emailMessage As New System.Net.Mail.MailMessage()
        Dim smtpEmail As New SmtpClient(ConfigurationManager.AppSettings("ExchangeServer"))

        emailMessage.From = New MailAddress(emailFrom)
        ' Accepts a semicolon-separated recipient list; an empty piece (a trailing or doubled
        ' semicolon) is skipped.
        Dim semi() As String = emailTo.Split(";"c)

        ' For example, "a@x;b@y;" splits into three pieces; the empty last piece is skipped and
        ' two recipients are added. A single address without semicolons is added whole, and an
        ' empty emailTo makes MailAddress throw.
        If (semi.Length > 1) Then
            For rowCount As Integer = 0 To semi.Length - 1
                If semi(rowCount).Trim() <> "" Then emailMessage.To.Add(semi(rowCount).ToString())

            Next
        Else
            emailMessage.To.Add(New MailAddress(emailTo))

        End If


        If emailCC <> "" Then
            emailMessage.CC.Add(New MailAddress(emailCC))
        End If

        If emailBCC <> "" Then
            emailMessage.Bcc.Add(New MailAddress(emailBCC))
        End If

        ' The configured BCC address, when set, is added to every message.
        If ConfigurationManager.AppSettings("BCC") <> "" Then
            emailMessage.Bcc.Add(New MailAddress(ConfigurationManager.AppSettings("BCC")))
        End If
        emailMessage.IsBodyHtml = isBodyHtml
        emailMessage.Subject = emailSubject

        ' The attachment is added as given, and the body gets no trailing line breaks.
        emailMessage.Attachments.Add(EmailAttachment)
        emailMessage.Body = emailBody


        Try
            smtpEmail.Send(emailMessage)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region " Import Puchases"
    ''' <summary>
    ''' Imports a single purchase file. It returns True when the file holds no purchases or the
    ''' insert succeeds, and False when InsertMyob reports failure. The file is moved to Audit only
    ''' when True is returned; any exception is logged to the status box and rethrown with the file
    ''' name added.
    ''' </summary>
    Public Function ImportStep1_Purchases(ByRef filename As String) As Boolean

        Dim activeList As New List(Of String)


        Try

            Dim xmlReceipt As XmlDocument = New XmlDocument()
            ' With no resolver, the document loads without fetching any external DTDs or entities
            ' it references.
            xmlReceipt.XmlResolver = Nothing
            xmlReceipt.Load(filename)

            Dim nodeDup As XmlNodeList = xmlReceipt.SelectNodes("/valsavex/Purchase")
            ' A file without Purchase elements counts as handled: it is moved to Audit and nothing
            ' is inserted.
            If nodeDup.Count = 0 Then
                MoveFile(filename)
                Return True

            End If
            Dim receiptNodes As XmlNodeList = xmlReceipt.SelectNodes("/valsavex/Purchase")

            Dim sb As New StringBuilder
            ' The misc stock item is the fallback for lines without an ItemCode, and its row
            ' supplies the tax code and inventoried flag when a line's own item is not found.
            Dim myobStockItem As DataTable = SelectMyob("select * from Items where ItemNumber='" + EscapeSql(paramMiscStock) + "'")
            Dim drstock As DataRow

            Dim updatelistAmt As XmlNodeList
            Dim NotFoundItems As New ArrayList

            ' First pass, which only validates. Every distinct unknown item code across all
            ' purchases is collected, so one exception lists them all before any row is written.
            For Each itemNode As Xml.XmlNode In receiptNodes
                Dim ItemCode As String
                updatelistAmt = itemNode.SelectNodes("PurchaseAmts")

                For Each updateNodeAmt As Xml.XmlNode In updatelistAmt
                    Dim dtItemCode As DataTable
                    ItemCode = paramMiscStock
                    If updateNodeAmt.SelectNodes("ItemCode").Count > 0 Then
                        ' The replace turns an ampersand followed by two spaces into one followed
                        ' by a single space, for example "A &  B" into "A & B", before the lookup.
                        ItemCode = updateNodeAmt.SelectSingleNode("ItemCode").InnerText.Replace("&  ", "& ")

                    End If

                    If ItemCode <> String.Empty Then
                        dtItemCode = SelectMyob("SELECT * FROM ITEMS where ItemNumber = '" & EscapeSql(ItemCode) & "'")
                        If dtItemCode.Rows.Count = 0 Then
                            If Not NotFoundItems.Contains(ItemCode) Then
                                NotFoundItems.Add(ItemCode)
                            End If

                        End If
                    End If
                Next
            Next
            ' Throws when any code is missing, so the second pass runs only after every explicit
            ' item code is known.
            CheckException(NotFoundItems)

            If myobStockItem.Rows.Count = 0 Then
                Throw New InformationException(paramMiscStock & " Item not found in MYOB Items List, Please enter the item in to Myob.")
            End If
            drstock = myobStockItem.Rows(0)

            Dim listAmt As XmlNodeList
            Dim firstAmt As Boolean

            ' Second pass: builds one INSERT for each Purchase, with one value tuple for each
            ' PurchaseAmts line.
            For Each itemNode As Xml.XmlNode In receiptNodes


                listAmt = itemNode.SelectNodes("PurchaseAmts")
                firstAmt = True
                ' firstAmt marks the first line. Only that tuple carries the supplier name, date,
                ' invoice number and card ID; later tuples leave those fields empty.
                sb = New StringBuilder
                For Each updateNodeAmt As Xml.XmlNode In listAmt

                    'Read values.
                    Dim Desc As String
                    Dim SupplierCode As Object = updateNodeAmt.SelectSingleNode("SupplierCode").InnerText

                    Dim CPSID As String = "99999"
                    ' Without a SupplierId the line is booked to "Unknown Supplier", and CPSID
                    ' keeps "99999", giving card "099999" below.
                    If updateNodeAmt.SelectNodes("SupplierId").Count > 0 Then
                        CPSID = updateNodeAmt.SelectSingleNode("SupplierId").InnerText

                    Else
                        SupplierCode = "Unknown Supplier"

                    End If

                    Dim CreateDate As String = itemNode.SelectSingleNode("Date").InnerText

                    Dim InvoiceNo As String = ""

                    ' File names containing "direct" have no Invoiceno element. Both the
                    ' SuppliersNumber column and its value are left out, so the column and value
                    ' counts stay aligned.
                    If Not filename.Contains("direct") Then
                        InvoiceNo = itemNode.SelectSingleNode("Invoiceno").InnerText
                    End If

                    Dim ItemCode As String = paramMiscStock

                    If updateNodeAmt.SelectNodes("ItemCode").Count > 0 Then
                        ItemCode = updateNodeAmt.SelectSingleNode("ItemCode").InnerText.Replace("&  ", "& ")
                    End If
                    Desc = updateNodeAmt.SelectSingleNode("ItemDescription").InnerText
                    Dim SubTotal As String = updateNodeAmt.SelectSingleNode("Subtotal").InnerText
                    Dim Tax As String = updateNodeAmt.SelectSingleNode("GST").InnerText
                    Dim Total As String = updateNodeAmt.SelectSingleNode("Total").InnerText
                    Dim Quantity As Integer
                    Dim LocationCode As String = updateNodeAmt.SelectSingleNode("LocationCode").InnerText
                    Dim LocationDesc As String = updateNodeAmt.SelectSingleNode("Location").InnerText


                    ' bitem starts as the misc stock row and is replaced by the line's own item
                    ' when found. Its SellTaxCodeID and ItemIsInventoried are used further down.
                    Dim bitem As DataRow = Nothing
                    Dim myobItem As DataTable = SelectMyob("SELECT * FROM ITEMS where ItemNumber = '" & EscapeSql(ItemCode) & "'")
                    bitem = drstock
                    If myobItem.Rows.Count <> 0 Then
                        bitem = myobItem.Rows(0)
                    End If

                    ' The statement takes the form INSERT INTO ... (cols) VALUES
                    ' (('a',...),('b',...)), so every tuple must supply a value for each listed
                    ' column.
                    If firstAmt = True Then
                        sb.AppendLine("INSERT INTO Import_Item_Purchases (CoLastName,PurchaseDate," + IIf(filename.Contains("direct"), "", "SuppliersNumber,") + "DeliveryStatus,ItemNumber,Quantity,Description,TaxCode,ExTaxPrice,IncTaxPrice,Discount,ExTaxTotal,IncTaxTotal,Job,Memo,GSTAmount,FreightExTaxAmount,FreightIncTaxAmount,FreightTaxCode,PaymentIsDue,DiscountDays,BalanceDueDays,PercentDiscount," + IIf(multiLocation, "Location,", "") + "CardID)")
                    End If

                    If firstAmt = True Then
                        sb.Append("VALUES (")
                    End If

                    If firstAmt = False Then
                        sb.Append(",")
                    End If

                    sb.Append("('")
                    Dim supplierCardId As String = ""
                    If SupplierCode = "" Then
                        SupplierCode = "Unknown Supplier"
                    End If

                    If SupplierCode = "Unknown Supplier" Then
                        supplierCardId = "99999"
                    End If

                    ' Suppliers are matched by name plus a card ID made of "0" and the supplier
                    ' ID; for example, ID 123 matches card "0123". When there is no match, a
                    ' supplier card is imported, then the supplier is fetched again by name alone.
                    Dim dtnewsupplier As DataTable = SelectMyob("select * from suppliers where Name='" + EscapeSql(SupplierCode) + "' and CardIdentification='0" + EscapeSql(CPSID) + "'")
                    If dtnewsupplier.Rows.Count = 0 Then
                        'Create new supplier with new number
                        InsertMyob("insert into Import_Supplier_Cards (CardId,CoLastName,PaymentIsDue,DiscountDays,BalanceDueDays,PercentDiscount,TaxCode,PurchaseDelivery) values ('0" + EscapeSql(CPSID) + "','" + EscapeSql(SupplierCode) + "','3','1','1','0','GST','P')")
                        dtnewsupplier = SelectMyob("select * from suppliers where Name='" + EscapeSql(SupplierCode) + "'")
                    End If
                    supplierCardId = dtnewsupplier.Rows(0)("CardIdentification")

                    If firstAmt = True Then
                        sb.Append(EscapeSql(dtnewsupplier.Rows(0)("NAME").ToString()))
                    End If

                    sb.Append("','")

                    If firstAmt = True Then
                        sb.Append(CDate(CreateDate).ToString(strMyobDateFormat))
                    End If

                    sb.Append("','")
                    If Not filename.Contains("direct") Then
                        If firstAmt = True Then
                            sb.Append(EscapeSql(InvoiceNo))
                        End If
                        sb.Append("','")
                    End If
                    sb.Append("A")
                    sb.Append("','")
                    ' An empty ItemCode falls back to the misc stock item. Either way a missing
                    ' item throws here, before the statement is queued.
                    If ItemCode <> "" Then
                        myobItem = SelectMyob("select * from Items where ItemNumber='" & EscapeSql(ItemCode) & "'")
                        If myobItem.Rows.Count = 0 Then
                            Throw New InformationException(" " & ItemCode & "  Item not found in MYOB Items List, Please enter the item in to Myob.")
                        End If
                        sb.Append(EscapeSql(ItemCode))
                    Else
                        myobItem = SelectMyob("select * from Items where ItemNumber='" + EscapeSql(paramMiscStock) + "'")
                        If myobItem.Rows.Count = 0 Then
                            Throw New InformationException(paramMiscStock & " Item not found in MYOB Items List, Please enter the item in to Myob.")
                        End If
                        sb.Append(EscapeSql(paramMiscStock))
                    End If


                    sb.Append("','")
                    Quantity = 1
                    ' Negative subtotals become credit lines. For example, Subtotal -10.50 and
                    ' Total -11.55 give Quantity -1, prices 10.5 and 11.55, and signed totals
                    ' -10.5 and -11.55.
                    If CDbl(SubTotal) < 0 Then
                        Quantity = -1
                    End If
                    sb.Append(Quantity)
                    sb.Append("','")
                    sb.Append(EscapeSql(Desc))
                    sb.Append("','")
                    Dim taxCode = GetTaxCode(bitem("SellTaxCodeID").ToString())
                    sb.Append(taxCode)
                    sb.Append("','")
                    If CDbl(SubTotal) < 0 Then
                        sb.Append((CDbl(SubTotal) * -1).ToString)
                    Else
                        sb.Append(EscapeSql(SubTotal))
                    End If
                    sb.Append("','")
                    If CDbl(Total) < 0 Then
                        sb.Append((CDbl(Total) * -1).ToString)
                    Else
                        sb.Append(EscapeSql(Total))

                    End If
                    sb.Append("','")
                    sb.Append("0")
                    sb.Append("','")
                    ' The two totals keep their sign, while the unit prices above were made
                    ' positive.
                    sb.Append(CDbl(SubTotal).ToString)
                    sb.Append("','")
                    sb.Append(CDbl(Total).ToString)
                    sb.Append("','")
                    sb.Append(EscapeSql(LocationCode))
                    sb.Append("','")
                    ' The line's location is used as the Job value. InsertJob is called with its
                    ' code and description before the statement is sent.
                    InsertJob(LocationCode, LocationDesc)
                    sb.Append("Purchase " + EscapeSql(SupplierCode))
                    sb.Append("','")
                    sb.Append(EscapeSql(Tax))
                    sb.Append("','")
                    sb.Append("0")
                    sb.Append("','")
                    sb.Append("0")
                    sb.Append("','")
                    sb.Append("GST")
                    sb.Append("','")

                    ' PaymentIsDue comes from the supplier's TermsID. The default terms row is the
                    ' fallback.
                    If dtnewsupplier.Rows.Count <> 0 Then
                        sb.Append(dtnewsupplier.Rows(0)("TermsID").ToString())
                    Else
                        sb.Append(dtdefaultTerms.Rows(0)("ImportPaymentIsDue").ToString())
                    End If

                    sb.Append("','")
                    sb.Append("1")
                    sb.Append("','")
                    ' BalanceDueDays uses the default BalanceDueDate only when the default
                    ' BalanceDueDays is "0" and ImportPaymentIsDue is "3" or "5"; otherwise it is
                    ' 1.
                    If dtdefaultTerms.Rows(0)("BalanceDueDays").ToString() = "0" And (dtdefaultTerms.Rows(0)("ImportPaymentIsDue").ToString() = "3" Or dtdefaultTerms.Rows(0)("ImportPaymentIsDue").ToString() = "5") Then
                        sb.Append(dtdefaultTerms.Rows(0)("BalanceDueDate").ToString())
                    Else
                        sb.Append("1")
                    End If
                    sb.Append("','")
                    sb.Append(dtdefaultTerms.Rows(0)("EarlyPaymentDiscountPercent").ToString())
                    sb.Append("','")

                    'Location code
                    If multiLocation Then
                        ' With multiple locations on, the Location value is paramLocation for
                        ' inventoried items and empty for others. The trailing separator is still
                        ' written, so the column count holds.
                        If bitem Is Nothing Then
                            If drstock("ItemIsInventoried").ToString() = "Y" Then
                                sb.Append(paramLocation)
                            End If

                        Else
                            If bitem("ItemIsInventoried").ToString() = "Y" Then
                                sb.Append(paramLocation)
                            End If
                        End If
                        sb.Append("','")

                    End If

                    ' The card ID closes the tuple, set only on the first line like the other
                    ' header fields.
                    If firstAmt = True Then
                        sb.Append(supplierCardId)
                    End If

                    sb.Append("')")
                    firstAmt = False
                Next
                ' Closes the outer VALUES list. One finished statement is queued per purchase, and
                ' all are sent together after the loop.
                sb.Append(")")
                activeList.Add(sb.ToString())
            Next

            ' Only after InsertMyob accepts every queued statement is the file moved out of the
            ' input folder. On False it stays where it is.
            If InsertMyob(activeList) = True Then

                MoveFile(filename)
                Return True

            Else
                Return False
            End If

        Catch ex As Exception
            ' The full exception text goes to the status log. The rethrown exception names the
            ' file and wraps the original.
            UpdateStatusMessage(ex.ToString)
            Throw New Exception("Error Occurred during processing of file " & filename, ex)
        End Try

    End Function

    ''' <summary>
    ''' Throws one message naming every missing item, for example "[A1, B2], Item(s) not found...".
    ''' The wording depends on the integration type, and types other than the two handled here do
    ''' not throw.
    ''' </summary>
    Private Sub CheckException(ByVal NotFoundItems As ArrayList)
        If NotFoundItems.Count > 0 Then
            Select Case FinancialType
                Case Download.IntegrationType.MYOB
                    Throw New InformationException("[" & String.Join(", ", DirectCast(NotFoundItems.ToArray(GetType(String)), String())) & "], Item(s) not found in MYOB Items List, Please enter the item(s) in to Myob.")
                Case Download.IntegrationType.quickbooks
                    Throw New InformationException("[" & String.Join(", ", DirectCast(NotFoundItems.ToArray(GetType(String)), String())) & "], Item(s) is missing from Quickbooks.  Please create it within Quickbooks")
            End Select
        End If
    End Sub

#End Region
End Class
