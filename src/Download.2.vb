Imports System.Threading
Imports System.Data.Odbc

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Download
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are disposed only on an explicit Dispose call (disposing True) and only
            ' when the designer created a container; the finalizer path passes False and skips
            ' this.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base Dispose runs in Finally, so it still runs if disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Download))
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnIntegrate = New System.Windows.Forms.Button
        Me.txtStatusBox = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SQLTesterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FilesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.Label4 = New System.Windows.Forms.Label
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.Image = CType(resources.GetObject("Label1.Image"), System.Drawing.Image)
        Me.Label1.Location = New System.Drawing.Point(0, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(150, 106)
        Me.Label1.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.Image = CType(resources.GetObject("Label2.Image"), System.Drawing.Image)
        Me.Label2.Location = New System.Drawing.Point(131, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(594, 106)
        Me.Label2.TabIndex = 4
        '
        'btnIntegrate
        '
        Me.btnIntegrate.Location = New System.Drawing.Point(40, 395)
        Me.btnIntegrate.Name = "btnIntegrate"
        Me.btnIntegrate.Size = New System.Drawing.Size(140, 23)
        Me.btnIntegrate.TabIndex = 0
        Me.btnIntegrate.Text = "Integrate"
        Me.btnIntegrate.UseVisualStyleBackColor = True
        '
        'txtStatusBox
        '
        Me.txtStatusBox.Location = New System.Drawing.Point(40, 193)
        Me.txtStatusBox.Multiline = True
        Me.txtStatusBox.Name = "txtStatusBox"
        Me.txtStatusBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtStatusBox.Size = New System.Drawing.Size(649, 159)
        Me.txtStatusBox.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(37, 162)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(181, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "1. Please log off all users from MYOB"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.ProgressBar1.Location = New System.Drawing.Point(40, 358)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(649, 23)
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar1.TabIndex = 6
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.ToolsToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.MenuStrip1.Size = New System.Drawing.Size(724, 24)
        Me.MenuStrip1.TabIndex = 7
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(35, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(103, 22)
        Me.ExitToolStripMenuItem.Text = "&Exit"
        '
        'ToolsToolStripMenuItem
        '
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OptionsToolStripMenuItem, Me.SQLTesterToolStripMenuItem, Me.FilesToolStripMenuItem})
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        Me.ToolsToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.ToolsToolStripMenuItem.Text = "&Tools"
        '
        'OptionsToolStripMenuItem
        '
        Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        Me.OptionsToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.OptionsToolStripMenuItem.Text = "&Settings"
        '
        'SQLTesterToolStripMenuItem
        '
        Me.SQLTesterToolStripMenuItem.Name = "SQLTesterToolStripMenuItem"
        Me.SQLTesterToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.SQLTesterToolStripMenuItem.Text = "&SQL Tester"
        '
        'FilesToolStripMenuItem
        '
        Me.FilesToolStripMenuItem.Name = "FilesToolStripMenuItem"
        Me.FilesToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.FilesToolStripMenuItem.Text = "&Browse Files"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AboutToolStripMenuItem, Me.ToolStripMenuItem1})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(40, 20)
        Me.HelpToolStripMenuItem.Text = "&Help"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.AboutToolStripMenuItem.Text = "&About..."
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(139, 22)
        Me.ToolStripMenuItem1.Text = "Online &Help"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(37, 139)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(417, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Please make a backup of your accounting file before running integration"
        '
        'Download
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(724, 423)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtStatusBox)
        Me.Controls.Add(Me.btnIntegrate)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(732, 457)
        Me.MinimumSize = New System.Drawing.Size(732, 457)
        Me.Name = "Download"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "ValsaVex Pty Ltd. - ValsaVex Financial Integration"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    ''' <summary>
    ''' LocalFiles must exist in the config, because it is read while the form is constructed. A
    ''' trailing backslash is ensured, so "C:\Data" becomes "C:\Data\".
    ''' </summary>
    Dim LocalDrive As String = IIf(System.Configuration.ConfigurationManager.AppSettings("LocalFiles").ToString().EndsWith("\"), System.Configuration.ConfigurationManager.AppSettings("LocalFiles").ToString(), System.Configuration.ConfigurationManager.AppSettings("LocalFiles").ToString() + "\")

    Dim dtCustomerCRPayments As CustomerCreditPayment = New CustomerCreditPayment()

    ''' <summary>
    ''' The setting is read again on every access rather than stored. A missing or empty
    ''' IntegrationType yields IntegrationType.None, which Integrate_Click sends to its Case Else
    ''' branch.
    ''' </summary>
    Private ReadOnly Property FinancialType() As IntegrationType
        Get
            Dim ftype As IntegrationType = IntegrationType.None

            If (System.Configuration.ConfigurationManager.AppSettings("IntegrationType") IsNot Nothing) AndAlso
                (System.Configuration.ConfigurationManager.AppSettings("IntegrationType") <> String.Empty) Then
                ' Enum.Parse is case-sensitive here, and the value is lowercased first, so the
                ' enum member names must be lowercase. An unrecognised value throws instead of
                ' falling back to None.
                ftype = [Enum].Parse(GetType(IntegrationType), System.Configuration.ConfigurationManager.AppSettings("IntegrationType").ToLower())
            End If

            Return ftype
        End Get
    End Property

    ''' <summary>
    ''' VB runs field initializers, including LocalDrive, before the rest of this body, so a missing
    ''' LocalFiles setting fails before any control exists. fileUtility is built after
    ''' InitializeComponent, so the form it receives already has its controls.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        fileUtility = New FileUtility(Me)
    End Sub

    Private Sub Integrate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIntegrate.Click
        ' The Settings form opens when IntegrationType is missing or empty. It also opens when
        ' UserName is missing, because VB string equality treats Nothing as "".
        If (System.Configuration.ConfigurationManager.AppSettings("IntegrationType") Is Nothing) OrElse
            (System.Configuration.ConfigurationManager.AppSettings("IntegrationType") = String.Empty) OrElse ("" = System.Configuration.ConfigurationManager.AppSettings("UserName")) Then
            ' Show returns at once instead of blocking like ShowDialog. The click ends here, and
            ' the user must click Integrate again once the settings are saved.
            frmSettings.Show()
            frmSettings.Focus()
            Exit Sub
        End If

        ' Reading FinancialType can throw from Enum.Parse inside this handler. None and every type
        ' other than myob take the Case Else branch.
        Select Case FinancialType
            Case IntegrationType.myob
                ' If the process is found, only a status message is written. Nothing is disabled
                ' and no thread starts, so the user can close the software and click again.
                If IsProcessOpen("Myob") Then
                    UpdateStatusMessage("Please make sure everyone has closed out your accounting software and try again.")
                Else
                    ' For MYOB, this jumps into the Case Else branch, so the download starts only
                    ' after the process check passes. Other integration types skip the check
                    ' entirely.
                    GoTo StartDownload
                End If

            Case Else
StartDownload:
                UpdateStatusMessage("Download Started...")
                ' The button is disabled before the thread starts, so a second click cannot start
                ' a second concurrent download.
                EnableIntegrateButtonInvoke(False)
                ' The download runs off the UI thread so the form stays responsive. By WinForms
                ' rules, any control update made from DownloadFiles has to be marshalled back to
                ' the UI thread. The new thread replaces any earlier reference held in
                ' downloadThread.
                downloadThread = New Thread(AddressOf DownloadFiles)
                downloadThread.Start()
        End Select
    End Sub

    ''' <summary>
    ''' The driver, database, credential, key and executable path fields must be set before this is
    ''' called. On success, the shared m_objOdbcConn is left open for other methods to use until
    ''' CloseMyob is called.
    ''' </summary>
    Public Function OpenMyob() As Boolean
        Try
            Dim strOdbcConn As String = ""
            ' Autocommit is off, so writes on this connection are not committed automatically.
            strOdbcConn = "Driver={" & strDriverName & "};" &
                "Database=" & strDatabase & ";" &
                "TYPE=MYOB;UID=" & strUserName & ";" &
                "PWD=" & strPassword & ";" &
                "KEY=" & strKey & ";" &
                "ACCESS_TYPE=READ_WRITE;" &
                "HOST_EXE_PATH=" & strMyobExe & ";" &
                "DRIVER_COMPLETION=DRIVER_PROMPT;" &
                "SQL_LOGIN_TIMEOUT=30;" &
                "SUPPRESS_WARNINGS=false;" &
                "SQL_ATTR_AUTOCOMMIT=0;"
            ' OdbcConnection refuses a new ConnectionString while it is open. A second OpenMyob
            ' call without CloseMyob therefore throws InvalidOperationException, which the general
            ' catch below wraps.
            m_objOdbcConn.ConnectionString = strOdbcConn
            m_objOdbcConn.Open()
        Catch ex As OdbcException
            ' Only an ODBC error whose message contains [hz080] (checked case-insensitively) is
            ' shown in the status box and reported as False. Every other failure is rethrown with
            ' the original as the inner exception.
            If (Not ex.Message.ToLower().IndexOf("[hz080]") = -1) Then
                UpdateStatusMessage(ex.Message)
                Return False
            Else
                Throw New Exception("Error occurred during opening connection. " & vbCrLf & ex.Message, ex)
            End If

        Catch ex As Exception
            ' Non-ODBC failures, such as that one, get the same message prefix as other unexpected
            ' ODBC errors, with the original kept as the inner exception.
            Throw New Exception("Error occurred during opening connection. " & vbCrLf & ex.Message, ex)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' OdbcConnection.Close can be called on a connection that is already closed without raising an
    ''' error. This makes CloseMyob tolerant of being called after a failed OpenMyob.
    ''' </summary>
    Public Sub CloseMyob()
        m_objOdbcConn.Close()
    End Sub
End Class
