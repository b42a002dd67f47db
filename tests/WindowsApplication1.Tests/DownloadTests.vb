Imports System.Reflection
Imports System.Threading

''' <summary>Integrate's download step (DownloadFiles -> GetFiles -> FileUtility) against the ValsaVex stand-in.</summary>
Public Class DownloadTests

    ''' <summary>
    ''' Drives the whole Integrate click against a service folder holding two *.dat files, which the
    ''' import ignores, so only the download is tested. Each file must be reported, copied unchanged
    ''' into the local Purchases folder and deleted on the service. The form must end at 100 percent
    ''' with its controls enabled again.
    ''' </summary>
    <Fact>
    Public Sub IntegrateDownloadsWaitingFilesAndDeletesThemOnTheService()
        Dim dir = NewFolder()
        ' The shipped LocalFiles, relative to the working folder as in the started program.
        Dim served = Path.Combine(dir, "served"), files = Path.GetFullPath("Files")
        ' Deleting a Files folder left by an earlier run means the checks below see only this
        ' run's downloads. The Payments check also needs the run to create that local folder,
        ' because Directory.GetFiles throws on a missing one.
        If Directory.Exists(files) Then Directory.Delete(files, True)
        Directory.CreateDirectory(Path.Combine(served, "purchases"))
        File.WriteAllText(Path.Combine(served, "purchases", "p1.dat"), "one")
        File.WriteAllText(Path.Combine(served, "purchases", "p2.dat"), "two")
        ' An empty company and files the import does not pick up (*.dat), so only the download counts.
        SetSetting("strDatabase", NewMyobCompany(dir))
        ' The service accepts the credentials the program sends here; the wrong-password test
        ' starts it with another password to get the failure.
        Dim service = StartFileService(served, "demo", "demo")
        Try
            Using watcher As New DialogWatcher(DialogResult.No), form As New Download()
                form.Show()
                RunIntegrate(form)
                Assert.Empty(watcher.Texts)
                Dim status = form.txtStatusBox.Text
                Assert.Contains("Getting Files..." & vbCrLf, status)
                Assert.Contains("Downloaded: p1.dat" & vbCrLf, status)
                Assert.Contains("Downloaded: p2.dat" & vbCrLf, status)
                Assert.Contains("Files Imported Successfully..", status)
                Assert.Equal(100, form.ProgressBar1.Value)
                Assert.True(form.btnIntegrate.Enabled)
                Assert.True(form.ExitToolStripMenuItem.Enabled)
            End Using
            Assert.Equal("one", File.ReadAllText(Path.Combine(files, "Purchases", "p1.dat")))
            Assert.Equal("two", File.ReadAllText(Path.Combine(files, "Purchases", "p2.dat")))
            Assert.Empty(Directory.GetFiles(Path.Combine(files, "Payments")))
            ' An empty served folder shows that each download was followed by a delete request,
            ' which the service answers by removing the file.
            Assert.Empty(Directory.GetFiles(Path.Combine(served, "purchases")))
        Finally
            StopProcess(service)
        End Try
    End Sub

    ''' <summary>
    ''' With a password the program does not send, every request gets 401. The run then reports the
    ''' connection message, asks the error-report question once (answered No), downloads nothing and
    ''' leaves the served file in place.
    ''' </summary>
    <Fact>
    Public Sub IntegrateWithAWrongPasswordGivesTheConnectionMessage()
        Dim dir = NewFolder()
        Dim served = Path.Combine(dir, "served"), files = Path.Combine(dir, "files")
        Directory.CreateDirectory(Path.Combine(served, "payments"))
        File.WriteAllText(Path.Combine(served, "payments", "p1.xml"), "one")
        SetSetting("LocalFiles", files & "\")
        Dim service = StartFileService(served, "demo", "other")
        Try
            Using watcher As New DialogWatcher(DialogResult.No), form As New Download()
                form.Show()
                RunIntegrate(form)
                Assert.Contains("Error:Connection to the server could not be established. Please check your internet settings and try again.", form.txtStatusBox.Text)
                Assert.DoesNotContain("Downloaded:", form.txtStatusBox.Text)
                Assert.Equal({"Integration Failed. Do you want to send Error Report to ValsaVex? "}, watcher.Texts)
                Assert.True(form.btnIntegrate.Enabled)
            End Using
            Assert.Empty(Directory.GetFiles(Path.Combine(files, "Payments")))
            Assert.True(File.Exists(Path.Combine(served, "payments", "p1.xml")))
        Finally
            StopProcess(service)
        End Try
    End Sub

    ''' <summary>Clicks Integrate and keeps the form's messages flowing until its download thread ends.</summary>
    Private Shared Sub RunIntegrate(ByVal form As Download)
        ' Integrate_Click only starts the work: it returns with Integrate and Exit disabled while
        ' a thread, kept in the private downloadThread field, runs the download.
        CallPrivate(form, "Integrate_Click", form, EventArgs.Empty)
        Assert.False(form.btnIntegrate.Enabled)
        Assert.False(form.ExitToolStripMenuItem.Enabled)
        Dim worker = CType(GetType(Download).GetField("downloadThread", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form), Thread)
        Dim deadline = DateTime.Now.AddSeconds(60)
        ' DoEvents keeps the form's messages flowing while the test thread waits, under a
        ' 60-second limit so a hung run fails instead of blocking. The last DoEvents handles
        ' whatever the thread queued just before ending.
        Do While worker.IsAlive
            Assert.True(DateTime.Now < deadline, "Integrate did not finish")
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Application.DoEvents()
    End Sub

End Class
