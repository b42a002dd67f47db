' Sends notification email through the SMTP host named by the ExchangeServer setting, and imports
' purchase records from an XML file into the accounting database. The import works in two passes
' over the same Purchase nodes. The first pass checks every item code against the Items table and
' stops before any SQL is built if codes are missing. The second pass builds one multi-row INSERT
' into Import_Item_Purchases for each purchase. All the statements are handed to InsertMyob
' together, and the source file is moved away only when that call reports success.
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports WindowsApplication1.MYOB
Imports WindowsApplication1.DataIO
Imports LumenWorks.Framework.IO.Csv
Imports System.Xml
Imports System.Configuration
Imports System.Net.Mail

Partial Public Class Download
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds and sends one message. A failed send is reported three ways, through Log, the status
    ''' line and a message box, and then returns False, so callers see only the Boolean. The body
    ''' always gains two trailing line breaks in the matching format.
    ''' </summary>
    Public Function SendEmail(ByVal emailTo As String, ByVal emailSubject As String, ByVal emailBody As String, Optional ByVal emailCC As String = "", Optional ByVal emailBCC As String = "", Optional ByVal emailFrom As String = "support@pos.example", Optional ByVal isBodyHtml As Boolean = False) As Boolean
        Dim myMessage As New System.Net.Mail.MailMessage()
        Dim smtp As New SmtpClient(ConfigurationManager.AppSettings("ExchangeServer"))

        ' The sender address is also used as the display name.
        myMessage.From = New MailAddress(emailFrom, emailFrom)

        ' With no recipient, the ValsaVexEmail setting becomes the only To address. Otherwise that
        ' address is copied in if set, so it receives every message.
        If emailTo <> String.Empty Then
            myMessage.To.Add(New MailAddress(emailTo))
        Else
            myMessage.To.Add(New MailAddress(ConfigurationManager.AppSettings("ValsaVexEmail")))
        End If

        ' emailCC and emailBCC are each parsed as a single address, so a list of several addresses
        ' in one string is not split here.
        If emailCC <> "" Then
            myMessage.CC.Add(New MailAddress(emailCC))
        End If

        If ConfigurationManager.AppSettings("ValsaVexEmail") <> String.Empty Then
            If emailTo <> String.Empty Then
                myMessage.CC.Add(New MailAddress(ConfigurationManager.AppSettings("ValsaVexEmail")))
            End If
        End If

        If emailBCC <> "" Then
            myMessage.Bcc.Add(New MailAddress(emailBCC))
        End If

        myMessage.IsBodyHtml = isBodyHtml
        myMessage.Subject = emailSubject

        ' HTML bodies get two br tags and plain bodies get two CRLF pairs, so both end with a
        ' blank gap before any text the mail system appends.
        If isBodyHtml = True Then
            myMessage.Body = emailBody & "<br/><br/>"
        Else
            myMessage.Body = emailBody & vbCrLf & vbCrLf
        End If

        Try
            smtp.Send(myMessage)
            Return True
        Catch ex As Exception
            ' To(0) always exists here, because exactly one To address was added above whichever
            ' branch ran.
            Dim strError As String = "Failure sending mail to:" & myMessage.To(0).Address & vbCrLf
            ' When the exception wraps another, only the inner exception's message is reported
            ' instead of the outer one.
            If ex.InnerException IsNot Nothing Then
                strError = strError & ex.InnerException.Message
            Else
                strError = strError & ex.Message
            End If
            Log(strError)
            UpdateStatusMessage(strError)
            MessageBox.Show(strError)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Differs from the first overload in several ways. It accepts several semicolon-separated
    ''' recipients, always attaches EmailAttachment, blind-copies the BCC setting rather than
    ''' copying ValsaVexEmail, and leaves the body without trailing breaks. A failed send returns
    ''' False silently.
    ''' </summary>
    Public Function SendEmail(ByVal emailTo As String, ByVal emailSubject As String, ByVal emailBody As String, _
                              ByVal EmailAttachment As System.Net.Mail.Attachment, Optional ByVal emailCC As String = "", _
                                Optional ByVal emailBCC As String = "", Optional ByVal emailFrom As String = "help@pos.example", Optional ByVal isBodyHtml As Boolean = False) As Boolean
        Dim myMessage As New System.Net.Mail.MailMessage()
        Dim smtp As New SmtpClient(ConfigurationManager.AppSettings("ExchangeServer"))

        myMessage.From = New MailAddress(emailFrom)

        Dim st_to() As String
        ' Recipients may be separated by semicolons; an empty piece (a trailing or doubled
        ' semicolon) is skipped. A single address goes through MailAddress unchanged.
        st_to = emailTo.Split(";"c)
        Dim i As Integer
        ' Only a split that yields more than one piece takes the loop. An emailTo of two addresses
        ' plus a trailing semicolon splits into three pieces, and the empty third is skipped. A
        ' lone address, or an empty string, goes to MailAddress, which rejects an empty value
        ' before the Try is reached.
        If st_to.Length > 1 Then
            For i = 0 To st_to.Length - 1
                If st_to(i).Trim() <> "" Then myMessage.To.Add(st_to(i).ToString)

            Next
        Else
            myMessage.To.Add(New MailAddress(emailTo))
        End If
        If Not emailCC = "" Then
            myMessage.CC.Add(New MailAddress(emailCC))
        End If

        If Not emailBCC = "" Then
            myMessage.Bcc.Add(New MailAddress(emailBCC))
        End If
        ' Every message from this overload is also blind-copied to the BCC setting, when set.
        If Not ConfigurationManager.AppSettings("BCC") = "" Then
            myMessage.Bcc.Add(New MailAddress(ConfigurationManager.AppSettings("BCC")))
        End If

        myMessage.IsBodyHtml = isBodyHtml

        myMessage.Subject = emailSubject
        myMessage.Attachments.Add(EmailAttachment)

        myMessage.Body = emailBody

        Try
            smtp.Send(myMessage)
            Return True
        Catch ex As Exception
            ' Send failures are swallowed here with no logging; the caller only receives False.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns True once the file has been imported and moved, or moved with nothing to import. It
    ''' returns False when InsertMyob fails, which leaves the file in place. Any other error is
    ''' shown on the status line and rethrown wrapped with the file name. The filename is passed
    ''' ByRef but is only read here.
    ''' </summary>
    Public Function ImportStep1_Purchases(ByRef filename As String) As Boolean
        Try
            Dim LsSql As New List(Of String)
            Dim dtItem As DataTable
            Dim xmlNode As XmlNode
            Dim ItemNodeList As XmlNodeList
            Dim xmlDoc As XmlDocument
            xmlDoc = New XmlDocument
            xmlDoc.Load(filename)
            ' A file with no Purchase nodes counts as success and is moved without touching the
            ' database.
            If xmlDoc.SelectNodes("/valsavex/Purchase").Count = 0 Then
                MoveFile(filename)
                Return True
            End If

            ItemNodeList = xmlDoc.SelectNodes("/valsavex/Purchase")
            Dim sql As New Text.StringBuilder
            ' The misc stock row is fetched now but checked only after the missing-items check.
            ' Missing line codes are therefore reported before a missing misc stock item.
            dtItem = SelectMyob("select * from Items where ItemNumber='" & EscapeSql(paramMiscStock) & "'")
            ' Each code is added once, so a code repeated across many lines appears once in the
            ' error message.
            Dim aItemNotFound As New ArrayList
            For Each xmlNode In ItemNodeList
                Dim xItemNodeList As XmlNodeList
                xItemNodeList = xmlNode.SelectNodes("PurchaseAmts")
                For Each xItemNode As XmlNode In xItemNodeList
                    Dim ItemCode = paramMiscStock
                    'If the Sale has a code, use that code, else use the default "MiscStock" setting as the code 
                    If xItemNode.SelectNodes("ItemCode").Count > 0 Then ItemCode = xItemNode.SelectSingleNode("ItemCode").InnerText.Replace("&  ", "& ")
                    ' An ItemCode element that is present but empty yields an empty code. It is
                    ' skipped here and replaced by paramMiscStock in the second pass.
                    If ItemCode <> String.Empty Then
                        Dim dtMyobExist As DataTable
                        dtMyobExist = SelectMyob("SELECT * FROM ITEMS where ItemNumber = '" & EscapeSql(ItemCode) & "'")
                        If dtMyobExist.Rows.Count = 0 Then
                            If Not aItemNotFound.Contains(ItemCode) Then
                                aItemNotFound.Add(ItemCode)
                            End If
                        End If
                    End If
                Next
            Next

            CheckException(aItemNotFound)

            ' The misc stock item is required even when every line carries its own code, because
            ' drmisc is the fallback row for tax code and inventory lookups below.
            If dtItem.Rows.Count = 0 Then
                Throw New InformationException(paramMiscStock & " Item not found in MYOB Items List, Please enter the item in to Myob.")
            End If
            Dim drmisc As DataRow
            drmisc = dtItem.Rows(0)
            'All items were found, build one purchase insert per purchase
            For Each xmlNode In ItemNodeList
                Dim itemsNodeList As XmlNodeList
                itemsNodeList = xmlNode.SelectNodes("PurchaseAmts")
                ' Only the first line of a purchase writes the column list, VALUES, supplier name,
                ' date, invoice number and CardID. Later lines leave those fields empty, so a
                ' purchase with three lines yields one header row followed by two detail-only rows
                ' in the same statement.
                Dim blnFirstRow As Boolean = True
                ' The builder is reset per Purchase node, so each purchase produces exactly one
                ' entry in LsSql.
                sql = New Text.StringBuilder
                For Each itemNode As XmlNode In itemsNodeList
                    Dim SupplierName As Object = itemNode.SelectSingleNode("SupplierCode").InnerText
                    Dim SupplierId = "99999"
                    ' Without a SupplierId element, the id stays 99999 and the name is forced to
                    ' Unknown Supplier, whatever SupplierCode held.
                    If itemNode.SelectNodes("SupplierId").Count > 0 Then SupplierId = itemNode.SelectSingleNode("SupplierId").InnerText Else SupplierName = "Unknown Supplier"
                    Dim SaleDate = xmlNode.SelectSingleNode("Date").InnerText
                    Dim InvoiceNo = ""
                    ' File names containing "direct" carry no invoice number. The SuppliersNumber
                    ' column and its value are both dropped, at the column list and at the
                    ' matching value, so the two stay aligned.
                    If Not filename.Contains("direct") Then
                        InvoiceNo = xmlNode.SelectSingleNode("Invoiceno").InnerText
                    End If
                    Dim ItemCode = paramMiscStock
                    'If the Sale has a code, use that code, else use the default "MiscStock" setting as the code 
                    If itemNode.SelectNodes("ItemCode").Count > 0 Then ItemCode = itemNode.SelectSingleNode("ItemCode").InnerText.Replace("&  ", "& ")
                    Dim Description = itemNode.SelectSingleNode("ItemDescription").InnerText

                    Dim SubtotalAmount = itemNode.SelectSingleNode("Subtotal").InnerText
                    Dim GstAmount = itemNode.SelectSingleNode("GST").InnerText
                    Dim TotalAmount = itemNode.SelectSingleNode("Total").InnerText

                    Dim LocationCode = itemNode.SelectSingleNode("LocationCode").InnerText
                    Dim LocationDescription = itemNode.SelectSingleNode("Location").InnerText
                    'insert detail item data here
                    Dim drItem As DataRow = Nothing
                    Dim dtMyob As DataTable
                    dtMyob = SelectMyob("SELECT * FROM ITEMS where ItemNumber = '" & EscapeSql(ItemCode) & "'")
                    ' drItem starts as the misc stock row and is replaced only when the line's own
                    ' code is found. Its tax code and inventoried flag are what get used below.
                    drItem = drmisc
                    If dtMyob.Rows.Count <> 0 Then
                        drItem = dtMyob.Rows(0)
                    End If

                    If blnFirstRow = True Then
                        ' The column order here must match the order of the values appended below.
                        ' Location appears only when multiLocation is set, which matches the
                        ' conditional value near the end of the row.
                        sql.AppendLine("INSERT INTO Import_Item_Purchases (CoLastName,PurchaseDate," _
                                    & IIf(filename.Contains("direct"), "", "SuppliersNumber,") _
                                    & "DeliveryStatus,ItemNumber,Quantity,Description,TaxCode,ExTaxPrice,IncTaxPrice,Discount,ExTaxTotal,IncTaxTotal,Job,Memo,GSTAmount,FreightExTaxAmount,FreightIncTaxAmount,FreightTaxCode,PaymentIsDue,DiscountDays,BalanceDueDays,PercentDiscount," _
                                    & IIf(multiLocation, "Location,", "") _
                                    & "CardID)")
                    End If
                    If blnFirstRow = True Then
                        sql.Append("VALUES (")
                    End If

                    If blnFirstRow = False Then
                        sql.Append(",")
                    End If

                    ' Each row is written as a parenthesised, quoted list; every field is closed
                    ' by a quote-comma-quote separator, and the row ends with a closing quote and
                    ' bracket.
                    sql.Append("('")
                    Dim CardID = ""
                    'add Supplier Code 
                    If SupplierName = "" Then SupplierName = "Unknown Supplier"
                    If SupplierName = "Unknown Supplier" Then
                        CardID = "99999"
                    End If
                    Dim dtSupplier As DataTable
                    ' CardIdentification is matched as SupplierId with a leading "0", so
                    ' SupplierId 123 is looked up as 0123. When no card matches, an import
                    ' supplier card is inserted and the supplier is re-queried by name alone. Row
                    ' 0 of that result supplies CardID and the name written below.
                    dtSupplier = SelectMyob("select * from suppliers where Name='" & EscapeSql(SupplierName) & "' and CardIdentification='0" & EscapeSql(SupplierId) & "'")
                    If dtSupplier.Rows.Count = 0 Then
                        InsertMyob("insert into Import_Supplier_Cards (CardId,CoLastName,PaymentIsDue,DiscountDays,BalanceDueDays,PercentDiscount,TaxCode,PurchaseDelivery) values ('" & "0" & EscapeSql(SupplierId) & "','" & EscapeSql(SupplierName) & "','3','1','1','0','GST','P')")
                        dtSupplier = SelectMyob("select * from suppliers where Name='" & EscapeSql(SupplierName) & "'")
                    End If
                    CardID = dtSupplier.Rows(0).Item("CardIdentification")
                    If blnFirstRow = True Then
                        sql.Append(EscapeSql(dtSupplier.Rows(0).Item("NAME").ToString))
                    End If
                    sql.Append("','")
                    If blnFirstRow = True Then
                        sql.Append(CDate(SaleDate).ToString(strMyobDateFormat))
                    End If
                    sql.Append("','")
                    If Not filename.Contains("direct") Then
                        If blnFirstRow = True Then
                            sql.Append(EscapeSql(InvoiceNo))
                        End If
                        sql.Append("','")
                    End If
                    ' DeliveryStatus is always A.
                    sql.Append("A")
                    sql.Append("','")
                    ' The code is checked again here, so an item removed between the two passes
                    ' still stops the import with its code named.
                    If ItemCode <> "" Then
                        dtItem = SelectMyob("select * from Items where ItemNumber='" & EscapeSql(ItemCode) & "'")
                        If dtItem.Rows.Count = 0 Then
                            Throw New InformationException(" " & ItemCode & "  Item not found in MYOB Items List, Please enter the item in to Myob.")
                        End If
                        sql.Append(EscapeSql(ItemCode))
                    Else
                        dtItem = SelectMyob("select * from Items where ItemNumber='" & EscapeSql(paramMiscStock) & "'")
                        If dtItem.Rows.Count = 0 Then
                            Throw New InformationException(paramMiscStock & " Item not found in MYOB Items List, Please enter the item in to Myob.")
                        End If
                        sql.Append(EscapeSql(paramMiscStock))
                    End If
                    sql.Append("','")
                    Dim Quantity As Integer = 1
                    ' SubtotalAmount is text, and the comparison converts it to a number. Taking
                    ' subtotal -10 and total -11 through this row gives Quantity -1, ExTaxPrice 10
                    ' and IncTaxPrice 11, while ExTaxTotal -10 and IncTaxTotal -11 keep their
                    ' sign.
                    If SubtotalAmount < 0 Then
                        Quantity = -1
                    End If
                    sql.Append(Quantity)
                    sql.Append("','")
                    sql.Append(EscapeSql(Description))
                    sql.Append("','")

                    ' The tax code comes from the item's sell tax code id, translated by
                    ' GetTaxCode, not from the XML.
                    Dim TaxCode = GetTaxCode(drItem("SellTaxCodeID").ToString)

                    sql.Append(TaxCode)
                    sql.Append("','")
                    If SubtotalAmount < 0 Then
                        sql.Append((CDbl(SubtotalAmount) * -1).ToString)
                    Else
                        sql.Append(SubtotalAmount)
                    End If
                    sql.Append("','")
                    If TotalAmount < 0 Then
                        sql.Append((CDbl(TotalAmount) * -1).ToString)
                    Else
                        sql.Append(TotalAmount)
                    End If
                    sql.Append("','")
                    ' Discount is always 0.
                    sql.Append("0")
                    sql.Append("','")
                    sql.Append(CDbl(SubtotalAmount).ToString)
                    sql.Append("','")
                    sql.Append(CDbl(TotalAmount).ToString)
                    sql.Append("','")
                    ' The location code fills the Job column. InsertJob receives the same code
                    ' together with its description.
                    sql.Append(EscapeSql(LocationCode))
                    sql.Append("','")
                    InsertJob(LocationCode, LocationDescription)
                    ' The memo combines the word Purchase with the supplier name taken from the
                    ' XML, not the card name written in CoLastName.
                    sql.Append(EscapeSql("Purchase " & SupplierName))
                    sql.Append("','")
                    sql.Append(EscapeSql(GstAmount))
                    sql.Append("','")
                    ' Freight ex-tax and inc-tax amounts are both 0, and the freight tax code is
                    ' always GST.
                    sql.Append("0")
                    sql.Append("','")
                    sql.Append("0")
                    sql.Append("','")
                    sql.Append("GST")
                    sql.Append("','")
                    If dtSupplier.Rows.Count <> 0 Then
                        ' PaymentIsDue comes from the supplier card's TermsID.
                        sql.Append(dtSupplier.Rows(0).Item("TermsID").ToString)
                    Else
                        sql.Append(dtdefaultTerms.Rows(0).Item("ImportPaymentIsDue").ToString)

                    End If
                    sql.Append("','")
                    'DiscountDate days
                    sql.Append("1")
                    sql.Append("','")
                    'balance Date
                    If dtdefaultTerms.Rows(0).Item("BalanceDueDays").ToString = "0" And (dtdefaultTerms.Rows(0).Item("ImportPaymentIsDue").ToString = "3" Or dtdefaultTerms.Rows(0).Item("ImportPaymentIsDue").ToString = "5") Then
                        sql.Append(dtdefaultTerms.Rows(0).Item("BalanceDueDate").ToString)
                    Else
                        sql.Append("1")
                    End If
                    sql.Append("','")
                    'DiscountPercent
                    sql.Append(dtdefaultTerms.Rows(0).Item("EarlyPaymentDiscountPercent").ToString)

                    sql.Append("','")
                    ' With multiLocation set, the Location field is always written so columns stay
                    ' aligned. It holds paramLocation only for inventoried items and is empty
                    ' otherwise.
                    If multiLocation = True Then
                        If drItem Is Nothing Then
                            If drmisc.Item("ItemIsInventoried").ToString = "Y" Then
                                sql.Append(paramLocation)
                            End If
                        Else

                            If drItem.Item("ItemIsInventoried").ToString = "Y" Then
                                sql.Append(paramLocation)
                            End If
                        End If
                        sql.Append("','")
                    End If
                    ' CardID is written on the first row only, alongside the other header fields.
                    If blnFirstRow = True Then
                        sql.Append(CardID)
                    End If
                    sql.Append("')")
                    blnFirstRow = False
                Next

                'Add enclosing bracket
                sql.Append(")")
                LsSql.Add(sql.ToString)
            Next

            ' All purchases go to InsertMyob in one call, so the file is moved only when every
            ' statement is accepted as a whole.
            If InsertMyob(LsSql) = True Then
                Call MoveFile(filename)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            UpdateStatusMessage(ex.ToString)
            ' InformationException from the item checks is also wrapped here, so callers receive
            ' it as the inner exception.
            Throw New Exception("Error Occurred during processing of file " & filename, ex)
        End Try
    End Function

    ''' <summary>
    ''' Throws one InformationException listing every missing code, worded for the active
    ''' FinancialType. For example, codes A1 and B2 give "[A1, B2], Item(s) not found…". An empty
    ''' list, or an integration type that is neither case, returns without throwing.
    ''' </summary>
    Private Sub CheckException(ByVal NotFoundItems As ArrayList)
        If NotFoundItems.Count > 0 Then
            Select Case FinancialType
                Case IntegrationType.myob
                    Throw New InformationException("[" & String.Join(", ", NotFoundItems.ToArray(GetType(String))) & "], Item(s) not found in MYOB Items List, Please enter the item(s) in to Myob.")
                Case IntegrationType.quickbooks
                    Throw New InformationException("[" & String.Join(", ", NotFoundItems.ToArray(GetType(String))) & "], Item(s) is missing from Quickbooks.  Please create it within Quickbooks")
            End Select
        End If
    End Sub


End Class
