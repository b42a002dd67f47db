Imports System.Data.Odbc
Imports System.Net.Sockets
Imports System.Text.RegularExpressions

''' <summary>A failed integration: the error report by e-mail (ExchangeServer 127.0.0.1:25) and the help window.</summary>
Public Class ErrorReportTests

    ''' <summary>
    ''' This is the exact question text, trailing space included, because the tests compare the
    ''' recorded dialog texts with Assert.Equal.
    ''' </summary>
    Private Const Question = "Integration Failed. Do you want to send Error Report to ValsaVex? "

    ''' <summary>
    ''' A customers import that the driver refuses, answered Yes, must send exactly one mail: To the
    ''' admin address, Cc the support address, with the sender seen in the X-MailFrom header that
    ''' aiosmtpd adds. Its body must name the failing step, the SQL sent, the driver message and the
    ''' whole status box.
    ''' </summary>
    <Fact>
    Public Sub FailedImportMailsTheReportOnYes()
        Dim files = NewFolder(), mails = Path.Combine(NewFolder(), "mail"), served = NewFolder()
        SetSetting("LocalFiles", files & "\")
        ' Without its import table the company file refuses the customers import in the driver.
        Dim company = NewMyobCompany(files)
        Sqlite(company, "DROP TABLE Import_Customer_Cards;")
        SetSetting("strDatabase", company)
        Directory.CreateDirectory(Path.Combine(files, "Customers"))
        ' One customer record: type C, card 3003, title, first and last name, then 33 empty
        ' fields. The insert shows the names joined as 'Tom Brown' ahead of the card ID.
        File.WriteAllText(Path.Combine(files, "Customers", "c.txt"), "C,3003,Mr,Tom,Brown" & New String(","c, 33) & vbCrLf)
        ' The service root is empty, so every download gets 204 and the import works only on the
        ' file already placed locally.
        Dim service = StartFileService(served, "demo", "demo")
        Dim server = StartMailServer(mails)
        Try
            Using form As New Download(), watcher As New DialogWatcher(DialogResult.Yes)
                form.Show()
                ' Calling DownloadFiles directly runs the worker on the test thread, so the dialog
                ' and the mail have happened by the time it returns.
                CallPrivate(form, "DownloadFiles")
                Assert.Equal({Question}, watcher.Texts.ToArray())
                Dim mail = Assert.Single(Directory.GetFiles(Path.Combine(mails, "new")))
                Dim text = ReadMail(mail)
                Assert.Equal("admin@localhost", Header(text, "To"))
                Assert.Equal("support@localhost", Header(text, "Cc"))
                Assert.Equal("Financial Integration Error: demo", Header(text, "Subject"))
                Assert.Equal("integration@localhost", Header(text, "X-MailFrom"))
                Dim mailBody = Body(text)
                Assert.StartsWith("Integration Error" & vbLf, mailBody)
                Assert.Contains("ImportStep4_Customers", mailBody)
                Assert.Contains("INSERT INTO Import_Customer_Cards", mailBody)
                Assert.Contains("VALUES ('Tom Brown','3003',", mailBody)
                Assert.Contains("[SQLite]no such table: Import_Customer_Cards (1)", mailBody)
                ' The status box ends lines with CRLF while ReadMail strips CR, so the CRs are
                ' removed before looking for its text in the body.
                Assert.Contains(form.txtStatusBox.Text.Replace(vbCr, ""), mailBody)
                Assert.True(form.btnIntegrate.Enabled)
            End Using
        Finally
            StopProcess(server)
            StopProcess(service)
        End Try
    End Sub

    ''' <summary>
    ''' With AdminEmail empty, the report goes To the support address with no Cc, and only a Yes
    ''' answer sends it. The expected body shows the layout: heading, the text passed to
    ''' ShowErrorOptions, a blank line, the status box text, then further blank lines.
    ''' </summary>
    <Fact>
    Public Sub ReportGoesToValsaVexWithoutAdminEmailAndOnlyOnYes()
        Dim mails = Path.Combine(NewFolder(), "mail")
        SetSetting("AdminEmail", "")
        Dim server = StartMailServer(mails)
        Try
            Using form As New Download()
                form.Show()
                form.UpdateStatusMessage("Proccessing sales")
                Using watcher As New DialogWatcher(DialogResult.No)
                    form.ShowErrorOptions("at Somewhere()")
                    Assert.Equal({Question}, watcher.Texts.ToArray())
                End Using
                Assert.Empty(Directory.GetFiles(Path.Combine(mails, "new")))
                Using watcher As New DialogWatcher(DialogResult.Yes)
                    form.ShowErrorOptions("at Somewhere()")
                End Using
                Dim text = ReadMail(Assert.Single(Directory.GetFiles(Path.Combine(mails, "new"))))
                Assert.Equal("support@localhost", Header(text, "To"))
                Assert.Null(Header(text, "Cc"))
                Assert.Equal("Integration Error" & vbLf & "at Somewhere()" & vbLf & vbLf & "Proccessing sales" & vbLf & vbLf & vbLf, Body(text))
            End Using
        Finally
            StopProcess(server)
        End Try
    End Sub

    ''' <summary>
    ''' With nothing on port 25 and the payments download aimed at an unserved port, the run fails
    ''' at once. After Yes, the mail failure shows as a second dialog, as the last status line and
    ''' in the log, and Integrate is enabled again.
    ''' </summary>
    <Fact>
    Public Sub WithNoMailServerTheFailureShowsAndTheRunGoesOn()
        Dim files = NewFolder()
        SetSetting("LocalFiles", files & "\")
        ' Nothing serves the files, so the run fails at its first download.
        SetSetting("PaymentsFile", "http://127.0.0.1:" & FreePort() & "/payments")
        Assert.False(Listening(), "something listens on 127.0.0.1:25")
        Dim log = Path.Combine("C:", "log.txt")
        ' Only the text the log gains during this test is searched, so lines from earlier runs
        ' cannot satisfy the check; a missing log counts as length 0.
        Dim logStart = If(File.Exists(log), New FileInfo(log).Length, 0)
        Using form As New Download(), watcher As New DialogWatcher(DialogResult.Yes)
            form.Show()
            CallPrivate(form, "DownloadFiles")
            Dim failure = "Failure sending mail to:admin@localhost" & vbCrLf & "Connection refused"
            Assert.Equal({Question, failure}, watcher.Texts.ToArray())
            Assert.Contains("Error:Connection to the server could not be established.", form.txtStatusBox.Text)
            Assert.EndsWith(failure & vbCrLf, form.txtStatusBox.Text)
            Assert.Contains(failure, File.ReadAllText(log).Substring(CInt(logStart)))
            Assert.True(form.btnIntegrate.Enabled)
        End Using
    End Sub

    ' The stand-in's errors carry SQLite's native numbers and end in " (number)", never in
    ' "Transaction rollback", so GetADONETError takes the driver's own text, not a table's.
    <Fact>
    Public Sub DriverErrorIsReportedInTheDriversWords()
        Dim files = NewFolder()
        SetSetting("strDatabase", NewMyobCompany(files))
        Using form As New Download()
            form.Show()
            ' OpenMyob must succeed before InsertMyob. A new company already has TermsID 1, so the
            ' insert breaks the unique constraint. InsertMyob then writes the driver text, and
            ' only that, to the status box and lets the OdbcException reach the caller.
            Assert.True(form.OpenMyob())
            Dim ex = Assert.Throws(Of OdbcException)(Function() form.InsertMyob("INSERT INTO Terms (TermsID) VALUES (1)"))
            form.CloseMyob()
            Assert.Equal(19, ex.Errors(0).NativeError)
            Assert.Equal("[SQLite]UNIQUE constraint failed: Terms.TermsID (19)" & vbCrLf, form.txtStatusBox.Text)
        End Using
    End Sub

    ' Native error 10174 (which the stand-in cannot raise) sends ShowErrorOptions to this window.
    ' Mono 6.8's Process.Start of a URL finds xdg-open on PATH but never runs it: it throws.
    <Fact>
    Public Sub HelpWindowShowsTheMessageAndItsLinkGoesToProcessStart()
        NewFolder()
        Dim link = "http://127.0.0.1/help#10174"
        Dim desktopLog = Environment.GetEnvironmentVariable("DESKTOP_LOG")
        ' Comparing the desktop log's length before and after shows that the link click added
        ' nothing to it.
        Dim logStart = If(File.Exists(desktopLog), New FileInfo(desktopLog).Length, 0)
        Using box As New ErrorMessageBox()
            box.Show(link, "ERROR [HY000] sync failed")
            Assert.Equal("ERROR [HY000] sync failed", box.lblErrorMessage.Text)
            ' The click hands the link to Process.Start, which throws a Win32Exception with native
            ' code 2 instead of opening anything.
            Dim ex = Assert.Throws(Of ComponentModel.Win32Exception)(Sub() CallPrivate(box, "LinkLabel1_LinkClicked", box.LinkLabel1, New LinkLabelLinkClickedEventArgs(box.LinkLabel1.Links(0))))
            Assert.Equal(2, ex.NativeErrorCode)
        End Using
        Assert.Equal(logStart, If(File.Exists(desktopLog), New FileInfo(desktopLog).Length, 0))
    End Sub

    ''' <summary>Starts Debian's aiosmtpd on 127.0.0.1:25, storing mail in a new Maildir folder (folder\new); waits until it listens.</summary>
    Private Function StartMailServer(ByVal folder As String) As Process
        ' Port 25 must be free first, because Listening cannot tell the new server from one
        ' already there. The server is then polled every 100 ms; if it exits or takes more than 10
        ' seconds (about 100 polls), it is stopped and the test fails.
        Assert.False(Listening(), "something already listens on 127.0.0.1:25")
        Dim info As New ProcessStartInfo("/usr/bin/python3", "-m aiosmtpd -n -l 127.0.0.1:25 -c aiosmtpd.handlers.Mailbox """ & folder & """") With {.UseShellExecute = False}
        Dim p = Process.Start(info)
        Dim waited = 0
        Do Until Listening()
            If p.HasExited OrElse waited > 10000 Then StopProcess(p) : Assert.Fail("the mail server did not start")
            Threading.Thread.Sleep(100)
            waited += 100
        Loop
        Return p
    End Function

    ''' <summary>
    ''' A successful TCP connect, closed at once, means something listens; a SocketException such as
    ''' connection refused means nothing does, and any other exception propagates.
    ''' </summary>
    Private Function Listening() As Boolean
        Try
            Using c As New TcpClient("127.0.0.1", 25)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    ''' <summary>A stored mail's text, with LF line ends.</summary>
    Private Function ReadMail(ByVal file As String) As String
        Return IO.File.ReadAllText(file).Replace(vbCr, "")
    End Function

    ''' <summary>A header of the mail, or Nothing.</summary>
    Private Function Header(ByVal mail As String, ByVal name As String) As String
        ' Only the header block before the first blank line is searched, for a case-sensitive
        ' "Name: value" at a line start. The mail must contain a blank line or Substring throws,
        ' and a missing header, like Cc without an admin address, gives Nothing.
        Dim m = Regex.Match(mail.Substring(0, mail.IndexOf(vbLf & vbLf)), "(?m)^" & name & ": (.*)$")
        Return If(m.Success, m.Groups(1).Value, Nothing)
    End Function

    Private Function Body(ByVal mail As String) As String
        ' The body is everything after the first blank line; adding 2 skips both LFs.
        Return mail.Substring(mail.IndexOf(vbLf & vbLf) + 2)
    End Function

    Private Sub Sqlite(ByVal file As String, ByVal sql As String)
        ' The file and the SQL are wrapped in double quotes on the command line, so the SQL must
        ' contain none; the call waits for sqlite3 to exit.
        Using p = Process.Start(New ProcessStartInfo("sqlite3", """" & file & """ """ & sql & """") With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
    End Sub

End Class
