Imports System.Net.Sockets
Imports System.Net
Imports System.Text
Imports System.Threading
Imports System.Runtime.InteropServices
Imports NetFwTypeLib

''' <summary>
''' Main window of the local connector. It runs the loopback HTTP listener that browser pages call,
''' parses each request, decrypts and runs the requested action, and keeps a TCP link to the TAPI
''' client. It also manages the tray icon, the hide/show and close behaviour of the window, and
''' update checks. Most of its state lives in fields that are shared between the UI thread and
''' several worker threads.
''' </summary>
Public Class frmMain
    'Connector4vx
    '//////////////////////////////////////////////////
    'Version:					v20
    'Datum:						03.09.2012
    '---------------------------------------------
    'Anpassung für neue Internetanbindung
    '#99: Senden von versteckten Called-Id's (am Port 17342)
    '#193: SECURITYLEVEL berücksichtigen beim Öffnen von UserModulen
    '//////////////////////////////////////////////////
    'Version:					v14
    'Datum:						15.07.2010
    '---------------------------------------------
    '17281: Starten des Online-Viewers
    '011007: Wenn keine Einstellungen vorhanden, defaultport "9295"
    '011272: Auf dem Mac wird kein Login-Dialog angezeigt
    '010591: .doc-Dateien auf reinem Lesezugriff mit mehreren
    '          Benutzern starten
    '012805: Ausgabe von Replace6 äöü für PROCESSJS
    '---------------------------------------------
    'Version:					v13
    'Datum:						20.05.2010
    '---------------------------------------------
    'Anpassung an SECURITYLEVEL
    'Kommandozeilenparameter für Port

#Region "Public-Declarations"
    'Declares
    Const ConnectorVersion As Integer = 20
    Const sTeamViewerFileName As String = "teamviewerqs.exe"
    Const sServerDescription As String = "selnoTor Connector 4VX"
#End Region

#Region "Private-Declarations"
    'bools
    Private bOnStartup As Boolean = True
    ''' <summary>
    ''' Set once shutdown has begun in CloseApplication. SetStatusText checks it so that no text is
    ''' written to the form while it is being torn down.
    ''' </summary>
    Private bOnClose As Boolean
    ''' <summary>
    ''' Lets one close request pass without effect. FormClosing and CloseApplication each clear it
    ''' and return instead of acting. StartUp, HideWindow and ni_Click set it again, and butBeenden
    ''' clears it so that the exit button always reaches the confirmation prompt.
    ''' </summary>
    Private bDoNotClose As Boolean

    'ints
    Private LastWindowState As Integer
    ''' <summary>
    ''' Size of the window the last time it was visible in Normal state. frmMain_Resize records it
    ''' and ni_Click restores it when the window is shown again from the tray.
    ''' </summary>
    Private LastWindowWidth As Integer
    Private LastWindowHeight As Integer
    ''' <summary>
    ''' Minimum size limits. StartUp fixes the width from the button layout, and RefreshWindow
    ''' recomputes the height whenever the status box is toggled.
    ''' </summary>
    Private WindowMinimumWidth As Integer
    Private WindowMinimumHeight As Integer

    'strings
    Private sNotifyIconText As String
#End Region

#Region "WebInterface-Declarations"
    'events
    Public Shared Event RefreshStatus(ByVal sStatus As String)

    'strings
    Private Shared sOpenFileTeamViewer As String

    'threading
    Private thWebInterfaceMain As Thread
#End Region

#Region "TcpListener-Declarations"
    Private thTcpListenerMain As Thread
    Private server As TcpListener
    Private clientSocket As TcpClient
    ''' <summary>
    ''' Writer on the TAPI client connection. It is Shared because the Shared CallNumber writes dial
    ''' commands through it. It is Nothing while no registered connection exists.
    ''' </summary>
    Private Shared streamw As System.IO.StreamWriter
#End Region

#Region "Listening-Thread-Declarations"
    Private stream As NetworkStream
    Private streamr As System.IO.StreamReader

    Private client As TcpClient
    ''' <summary>
    ''' Initial thread object that is never started. StartUp replaces it only when a dialer port is
    ''' resolved. The IsAlive wait in CloseApplication therefore passes at once when no listener was
    ''' ever started.
    ''' </summary>
    Private thInitListener As New Thread(AddressOf InitListener)
    Private thListen As Thread

    'bools
    Private bOnInitListener As Boolean
    ''' <summary>
    ''' Set when the TAPI connection attempt gives up, either because Connected was false or because
    ''' the host could not be resolved. Cleared at the start of each InitListener run.
    ''' </summary>
    Private bInitListener_Failed As Boolean

    'strings
    Private sDialer_Port As String = ""
#End Region

#Region "General-Declarations"
    'Icons
    Private niIconNormal As Icon
    Private niIconAktiv As Icon

    'internal
    Private WithEvents tmr As New Timers.Timer()

    Private Shared Last_UserNummer As Integer
    Private Shared Last_LfdNr_AktUser As Integer
#End Region

    ''' <summary>
    ''' Connector port taken from the first command-line argument. A value of 0 means no usable
    ''' argument was given, so the listener uses the fixed default port and the TAPI port is read
    ''' from the "Client" INI section.
    ''' </summary>
    Private iPortFromCommandLine As Integer
    Private bOnLoad As Boolean = True

    ''' <summary>
    ''' Becomes True the first time a USVERSION or USVERSIONJS request arrives. WebVersionChecked
    ''' refuses file and module actions until then.
    ''' </summary>
    Private Shared bWebVersionChecked As Boolean = False
    ''' <summary>
    ''' Request kinds that GetInputType recognises in the path of the HTTP request line. Each kind
    ''' selects both a response header and a response body in GetHeader and GetDataToSend.
    ''' </summary>
    Public Enum UWI_Type
        HTML
        JS
        PROCESS
        PROCESSJS
        UNDEFINED
        VERSION
        USVERSION
        USVERSIONJS
    End Enum
    ''' <summary>
    ''' Result reported back for PROCESS-type requests. NONE is kept when a request carries no
    ''' payload to run.
    ''' </summary>
    Public Enum UWI_Answer
        OK
        FAILED
        NONE
    End Enum
    ''' <summary>
    ''' Set by CheckWebVersion when the major number of the reported web version is 13 or higher.
    ''' </summary>
    Private Shared bIsX3 As Boolean = False

    ''' <summary>
    ''' These three arrays are passed on every OpenSaveFileThread call to cIO.OpenSaveFile, so they
    ''' persist across file-open requests for the whole session.
    ''' </summary>
    Private Shared sOpenedFiles() As String
    Private Shared dLastWriteTimeServer() As Date
    Private Shared iSecurityLevelServer() As Integer

#Region "Messages"
    ''' <summary>
    ''' Win32 message numbers: WM_QUERYENDSESSION is sent when Windows ends the session, and
    ''' WM_SETTEXT is sent when the window caption is set. WndProc reacts to both.
    ''' </summary>
    Const WM_QUERYENDSESSION As Integer = &H11
    Const WM_SETTEXT As Integer = &HC
    Private bOnShutdown As Boolean = False
#End Region

    Private sUpdatePath As String
    Private sAppPath As String
    Private sAppDataPath As String
    Private sLocalINIPath As String
    Private bStart_tmrUpdate As Boolean
    Private bUpdateAborted As Boolean
    Private Shared LastUserNummer As Integer = 0

    ''' <summary>
    ''' Embedded HTML page, with its version placeholder already replaced, sent as the body of
    ''' HTML-type responses. ReadInterfaceData fills it once at startup.
    ''' </summary>
    Private Shared sDataToSendHTML As String = ""

#Region "Telephony"
    ''' <summary>
    ''' Shared flag that spaces out telephony module launches. A launch that starts while another is
    ''' still in progress waits 5 seconds first.
    ''' </summary>
    Private Shared bOnStartTelephony As Boolean = False
#End Region

    ''' <summary>
    ''' Prevents CloseApplication from stacking a second confirmation dialog while one is already
    ''' open.
    ''' </summary>
    Private bMsgBoxOpen As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Me.Text = sServerDescription
    End Sub
    ''' <summary>
    ''' Unless a shutdown is in progress, every close request is cancelled. After startup, the first
    ''' request while bDoNotClose is set only clears that flag. Any later request minimizes the
    ''' window, and frmMain_Resize then hides it to the tray.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If bOnShutdown = False Then
            e.Cancel = True

            If bOnStartup = False And bDoNotClose = True Then
                bDoNotClose = False
            Else
                Me.WindowState = FormWindowState.Minimized
            End If
        End If
    End Sub
    ''' <summary>
    ''' Full application exit. Outside a shutdown, it first consumes a pending bDoNotClose, then
    ''' asks the user to confirm. It then closes every socket and stream, waits for the TAPI threads
    ''' to finish, and ends the process through CloseApp.
    ''' </summary>
    Public Sub CloseApplication()
        If bOnClose = True Then Exit Sub
        If bOnShutdown = False Then
            If bDoNotClose = True Then
                bDoNotClose = False
                Exit Sub
            End If

            Me.TopMost = True
            Me.BringToFront()
            Me.Activate()
            Me.TopMost = False

            ' A second call while the dialog is still open returns here, so only one prompt can be
            ' shown.
            If bMsgBoxOpen = True Then Exit Sub
            bMsgBoxOpen = True

            If MessageBox.Show("selnoTor Connector 4VX wirklich beenden?", "selnotor Connector 4VX beenden", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                bMsgBoxOpen = False
                Exit Sub
            End If
        End If

        ' Setting bOnShutdown here makes FormClosing stop cancelling, and it makes the Listen and
        ' InitListener threads exit instead of reconnecting when their sockets are closed below.
        bOnClose = True
        bOnShutdown = True

        Me.Cursor = Cursors.WaitCursor

        lblStatus.Text = "Connector 4VX wird beendet..."
        lblStatus.Refresh()

        butOnlineViewer.Enabled = False
        butAusblenden.Enabled = False
        butBeenden.Enabled = False

        Try
            If Not thTcpListenerMain Is Nothing Then thTcpListenerMain = Nothing
        Catch ex As Exception
        End Try

        Try
            If Not clientSocket Is Nothing Then
                clientSocket.Close()
                clientSocket = Nothing
            End If
        Catch ex As Exception
        End Try

        Try
            If Not server Is Nothing Then
                server.Stop()
                server = Nothing
            End If
        Catch ex As Exception
        End Try

        Try : streamw.Close() : Catch : End Try
        Try : streamr.Close() : Catch : End Try
        Try : client.Close() : Catch : End Try
        streamw = Nothing
        streamr = Nothing
        client = Nothing

        ' Pumps messages while waiting, so that Invoke calls from these threads to the UI
        ' (StatusText) can finish and let the threads end instead of deadlocking.
        If Not thListen Is Nothing Then
            While thListen.IsAlive = True
                Application.DoEvents()
                Threading.Thread.Sleep(500)
            End While
        End If
        If Not thInitListener Is Nothing Then
            While thInitListener.IsAlive = True
                Application.DoEvents()
                Threading.Thread.Sleep(500)
            End While
        End If

        Me.Opacity = 0
        Me.Visible = False
        CloseApp()
    End Sub
    Private bOnLoad_Visible As Boolean
    ''' <summary>
    ''' StartUp runs only on the first change of visibility. The flag blocks it from running again
    ''' on later hide/show cycles.
    ''' </summary>
    Private Sub frmMain_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        If bOnLoad_Visible = True Then Exit Sub
        bOnLoad_Visible = True

        StartUp()
    End Sub

    ''' <summary>
    ''' Returns True when no firewall work is needed: the addfwrule.exe helper is absent, or a rule
    ''' or authorized-application entry already exists for sProgramPath. The HnetCfg.FwPolicy2 COM
    ''' object is tried first. If it cannot be created, the older HnetCfg.FwMgr
    ''' authorized-applications list is queried. False is returned only when the helper exists and
    ''' no match was found, and StartUp then runs the helper.
    ''' </summary>
    Private Function CheckFirewallProgram(ByVal sProgramPath As String) As Boolean
        Try
            If Not System.IO.File.Exists(Application.StartupPath & "\addfwrule.exe") Then Return True
        Catch ex As Exception
            Return True
        End Try

        Dim fwPolicy2 As INetFwPolicy2
        Try
            fwPolicy2 = CType(Activator.CreateInstance(Type.GetTypeFromProgID("HnetCfg.FwPolicy2")), INetFwPolicy2)
        Catch
            fwPolicy2 = Nothing
        End Try

        If fwPolicy2 Is Nothing Then
            'XP
            Try
                Dim netFwMgr As INetFwMgr = DirectCast(Activator.CreateInstance(Type.GetTypeFromProgID("HnetCfg.FwMgr")), INetFwMgr)
                Dim objAuthorizedApplication As INetFwAuthorizedApplication = netFwMgr.LocalPolicy.CurrentProfile.AuthorizedApplications.Item(sProgramPath)
                If Not objAuthorizedApplication Is Nothing Then
                    Return True
                End If
            Catch
            End Try
        Else
            'Vista/Win7
            Try
                Dim fwRule As INetFwRule = Nothing
                ' Rules are compared case-insensitively by their ApplicationName. A rule whose
                ' ApplicationName is Nothing throws inside the inner Try and is skipped.
                Dim ie As System.Collections.IEnumerator = fwPolicy2.Rules.GetEnumerator
                While ie.MoveNext
                    Try
                        fwRule = DirectCast(ie.Current, INetFwRule)
                        If fwRule.ApplicationName.ToUpper = sProgramPath.ToUpper Then Return True
                    Catch
                    End Try
                End While
            Catch
            End Try
        End If

        Return False
    End Function

    ''' <summary>
    ''' One-time initialisation. It sets up the tray icon and the layout, then resolves the
    ''' connector port from the command line and registers firewall access. It loads the embedded
    ''' HTML, starts the browser listener thread, resolves the TAPI dialer port from TAPI.ini, and
    ''' starts the TAPI connection thread. Clicks on the tray icon are accepted only after all of
    ''' this is done.
    ''' </summary>
    Private Sub StartUp()
        Me.ShowInTaskbar = False
        Me.TopMost = False
        Me.Opacity = 0

        'Icons
        niIconNormal = New Icon(System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("selnoTor.connector4vx.normal.ico"))
        niIconAktiv = New Icon(System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("selnoTor.connector4vx.aktiv.ico"))
        Try : ni.Icon = niIconNormal : Catch : End Try
        sNotifyIconText = sServerDescription
        ni.Text = sNotifyIconText
        ni.Visible = True

        txtStatus.Visible = cAllgemein.bShowStatus

        ' Controls are stacked from the top by measured heights with fixed gaps, so a change in
        ' one control's height moves everything below it.
        lblStatus.Top = 10
        lblPort.Top = lblStatus.Top + lblStatus.Height - lblPort.Height + 8
        picLine1.Top = lblStatus.Top + lblStatus.Height + 8
        lblVersion.Top = picLine1.Top + picLine1.Height + 8
        lblCopyright.Top = lblVersion.Top + lblVersion.Height + 4
        picLine2.Top = lblCopyright.Top + lblCopyright.Height + 8
        lnkDataPath.Top = picLine2.Top + picLine2.Height + 8
        lnkTempPath.Top = lnkDataPath.Top + lnkDataPath.Height + 2
        lnkWebsite.Top = lnkTempPath.Top
        txtStatus.Top = lnkTempPath.Top + lnkTempPath.Height + 10
        picLine1.Height = 1
        picLine2.Height = 1

        butAusblenden.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        butBeenden.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)

        Dim WidthDifferenceBorder As Integer = Me.Width - Me.ClientSize.Width
        ' The window width mirrors the left margin of butOnlineViewer on the right side of
        ' butBeenden. For example, butBeenden at 300 with width 90, a left margin of 12 and a
        ' border of 16 gives a width of 300 + 90 + 12 + 16 = 418.
        Me.Width = butBeenden.Left + butBeenden.Width + butOnlineViewer.Left + WidthDifferenceBorder
        WindowMinimumWidth = Me.Width
        Me.Height = 405
        RefreshWindow()

        LastWindowWidth = Me.Width
        LastWindowHeight = Me.Height

        Me.CenterToScreen()

        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.WindowState = FormWindowState.Minimized

        'Starten nur im Programmverzeichnis von selnoTor!
        If System.IO.File.Exists(Application.StartupPath & "\usInterfaces.dll") = False Then
            ' The process ends with End right after this message when usInterfaces.dll is not next
            ' to the executable.
            MessageBox.Show("Der " & sServerDescription & " kann nur im Programmverzeichnis ausgeführt werden!", "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End
        End If

        lblVersion.Text = "Version " & cAllgemein.GetVersion()

        ' WndProc compares the window caption with this text. Setting the caption to exactly "U"
        ' through WM_SETTEXT shuts the connector down without a prompt.
        cAllgemein.sWindowsTextCharToCheck = "U"
        '#########################################################################################################################
        'Check on CommandLine-Args
        '##########################################
        If Environment.GetCommandLineArgs().GetLength(0) > 1 Then 'Commandlineparameters
            ' Only the first argument is read. A numeric value is made positive, so "-17400"
            ' becomes 17400, and values above 65535 end the program. Non-numeric text falls back
            ' to 0, which means the default port.
            Dim sArg1 As String = Environment.GetCommandLineArgs(1) 'Port for Connector
            If IsNumeric(sArg1) = True Then
                iPortFromCommandLine = CType(sArg1, Integer)
                Try
                    iPortFromCommandLine = Math.Abs(iPortFromCommandLine)
                    If iPortFromCommandLine > 65535 Then
                        MessageBox.Show("Ungültiger Connector-Port: " & iPortFromCommandLine & " (maximaler Wert: 65535)", sServerDescription, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        CloseApp() : Exit Sub
                    End If
                Catch ex As Exception
                    iPortFromCommandLine = 0
                End Try
            Else
                iPortFromCommandLine = 0
            End If
        End If
        ' Port 0 is shown as 17342 because TcpListenerMain binds to that port when no command-line
        ' port was given.
        cSettings.sConnector_Port = iPortFromCommandLine
        If iPortFromCommandLine = 0 Then
            lblPort.Text = "Port: 17342"
        Else
            lblPort.Text = "Port: " & iPortFromCommandLine
        End If
        ' The helper is started with the executable path as its argument, and startup waits for it
        ' to exit. If it cannot be started, the application ends.
        If CheckFirewallProgram(Application.ExecutablePath) = False Then
            Dim processStartUAC As System.Diagnostics.Process
            Try
                processStartUAC = Process.Start(Application.StartupPath & "\addfwrule.exe", Application.ExecutablePath)
                processStartUAC.WaitForExit()
            Catch
                CloseApp() : Exit Sub
            End Try
        End If
        '#########################################################################################################################

        '#########################################################################################################################
        tmr.Interval = 200
        ' The timer stays disabled until a browser connection arrives. Each connection starts it,
        ' and tmr_Tick stops it after one 200 ms interval to switch the tray icon back to normal.
        tmr.Enabled = False
        tmr.AutoReset = True
        AddHandler tmr.Elapsed, AddressOf tmr_Tick

        AddHandler RefreshStatus, AddressOf RefreshStatusText
        '#########################################################################################################################

        ReadInterfaceData()

        ' The HTML page is loaded before the listener thread starts, so the first HTML response
        ' already has content.
        cAllgemein.ReadSettings(True)
        If cAllgemein.m_DataPath = "" Then
            lnkDataPath.Visible = False
        End If

        If cIO.GetPath.Temp() = "" Then
            lnkTempPath.Visible = False
        End If

        sAppPath = cIO.PreparePath(Application.StartupPath)
        sLocalINIPath = cIO.LocalINIPath(Application.StartupPath)

        bOnLoad = False
        '##########################################
        'Prepare Webinterface for selnoTor
        '##########################################
        thWebInterfaceMain = New Threading.Thread(AddressOf StartTcpListener)
        ' A background thread, so it does not keep the process alive. Its only task is to start
        ' TcpListenerMain on a further background thread.
        thWebInterfaceMain.IsBackground = True
        thWebInterfaceMain.Start()
        '##########################################
        Dim sTapiIniFile As String = cSettings.GetAppDataPath() & "TAPI.ini"
        cSettings.sINI_File = sTapiIniFile

        ' When the connector runs with an explicit port and TAPI.ini is missing,
        ' IncrementPortValue is written as "0", so the key exists with its "disabled" value.
        If System.IO.File.Exists(sTapiIniFile) = False AndAlso iPortFromCommandLine <> 0 AndAlso cSettings.GetIniItem("IncrementPortValue", "Client") = "" Then
            cSettings.WriteIniItem("IncrementPortValue", "0", "Client")
        End If

        'Check dialer_port
        If System.IO.File.Exists(sTapiIniFile) = True Then
            ' Without a command-line port, Dialer_Port comes from the "Client" section. An empty
            ' value gets "9295" written back and is later defaulted to 9295 in memory. A
            ' non-numeric value is discarded.
            If iPortFromCommandLine = 0 Then
                sDialer_Port = cSettings.GetIniItem("Dialer_Port", "Client")
                If sDialer_Port = "" Then
                    cSettings.WriteIniItem("Dialer_Port", "9295", "Client")
                ElseIf IsNumeric(sDialer_Port) = False Then
                    sDialer_Port = ""
                End If
            Else
                'Usage with additional TAPI-Client by Series: Iniitem "Dialer_Port" cannot be used! Calculate with "IncrementPortValue"
                sDialer_Port = cSettings.GetIniItem("Dialer_Port", iPortFromCommandLine.ToString)
                ' With a command-line port, the INI section is named after that port. A missing
                ' key is created as "0", and "0" means "not set" here, which leads to the
                ' increment calculation below.
                If sDialer_Port = "" Then
                    cSettings.WriteIniItem("Dialer_Port", "0", iPortFromCommandLine.ToString)
                ElseIf sDialer_Port = "0" Then
                    sDialer_Port = ""
                End If

                ' The fallback dialer port is the connector port plus IncrementPortValue from the
                ' "Client" section. For example, port 17400 with an increment of 5 gives 17405. An
                ' increment that is empty, "0" or non-numeric leaves sDialer_Port empty, so no
                ' TAPI connection is attempted.
                If sDialer_Port = "" Or IsNumeric(sDialer_Port) = False Then
                    Dim sIncrementPortValue As String = ""

                    sIncrementPortValue = cSettings.GetIniItem("IncrementPortValue", "Client")
                    If sIncrementPortValue = "" Then
                        cSettings.WriteIniItem("IncrementPortValue", "0", "Client")
                    ElseIf sIncrementPortValue = "0" Then
                        sIncrementPortValue = ""
                    ElseIf IsNumeric(sIncrementPortValue) = False Then
                        sIncrementPortValue = ""
                    End If

                    If sIncrementPortValue <> "" Then
                        Try
                            Dim iIncrementPortValue As Integer
                            iIncrementPortValue = CType(sIncrementPortValue, Integer)
                            sDialer_Port = CType(iPortFromCommandLine + iIncrementPortValue, String)
                        Catch
                        End Try
                    End If
                End If
            End If
        End If

        'Check dialer_port on default-value
        If sDialer_Port = "" And iPortFromCommandLine = 0 Then
            ' The default applies only without a command-line port. With an explicit port, an
            ' unresolved dialer port stays empty.
            sDialer_Port = "9295"
        End If

        If sDialer_Port <> "" Then
            If IsNumeric(sDialer_Port) = True Then
                Try
                    Dim iDialer_Port As Integer
                    ' The value is normalised through Val, Fix and Abs. For example, "-9295.7"
                    ' becomes 9295. Values above 65535 are logged and cleared, which disables the
                    ' TAPI connection.
                    iDialer_Port = Math.Abs(CType(Fix(Val(sDialer_Port)), Integer))
                    If iDialer_Port > 65535 Then
                        StatusText("Port für TAPI-Client ist ungültig: " & sDialer_Port & " (maximaler Wert: 65535)")
                        sDialer_Port = ""
                    Else
                        sDialer_Port = CType(iDialer_Port, String)
                    End If
                Catch ex As Exception
                    sDialer_Port = ""
                End Try
            Else
                StatusText("Port für TAPI-Client ist ungültig: " & sDialer_Port)
                sDialer_Port = ""
            End If
        End If

        cSettings.sDialer_Port = sDialer_Port
        'Start Listener
        If sDialer_Port <> "" Then
            ' The TAPI connection is started only when a valid port remains after all the checks
            ' above.
            thInitListener = New Thread(AddressOf InitListener)
            thInitListener.Start()
        End If

        '#########################################################################################################################
        bDoNotClose = True
        ' Clearing bOnStartup lets ni_Click respond, and it releases the wait loop in
        ' InitAfterLogin.
        bOnStartup = False
        AddHandler ni.Click, AddressOf ni_Click
    End Sub
    Private bInitAfterLogin As Boolean
    ''' <summary>
    ''' Runs once, on the UI thread, after the first browser connection. It re-reads settings,
    ''' derives the update folder from the data path, and then either handles a leftover update.err
    ''' or starts the periodic update check. Nothing beyond the info text happens when no data path
    ''' is configured.
    ''' </summary>
    Private Sub InitAfterLogin(ByVal sInfoText As String)
        If bInitAfterLogin = True Then Exit Sub
        bInitAfterLogin = True

        SetInfoText(sInfoText)

        cAllgemein.ReadSettings(False)

        If cAllgemein.m_DataPath = "" Then
            lnkDataPath.Visible = False
        Else
            lnkDataPath.Visible = True

            sUpdatePath = cIO.PreparePath(cAllgemein.m_DataPath) & "updates_v7"

            'Warten bis bOnStartup = False so dass die tmr-Events in RefreshStatusText greifen
            While True
                ' Waiting here keeps the update logic from running before StartUp has finished.
                Application.DoEvents()
                If bOnStartup = False Then Exit While
                Threading.Thread.Sleep(200)
            End While

            ' An update.err next to the executable means an update did not complete. The user may
            ' restart the updater, and the connector closes itself and the related windows in
            ' either case, unless the updater cannot be started.
            If System.IO.File.Exists(cIO.PreparePath(Application.StartupPath) & "update.err") Then
                Me.TopMost = True
                Me.BringToFront()
                Me.Activate()
                Me.BringToFront()
                If MessageBox.Show(Me, cLanguage.GetLngString(2524, Nothing) & vbNewLine & cLanguage.GetLngString(2525, Nothing), cLanguage.GetLngString(2523, Nothing), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    CopyUpdate_EXE()

                    Try
                        Diagnostics.Process.Start(sLocalINIPath & "update_client.exe", cAllgemein.StartArguments & "|AUTOMATIC")
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, cLanguage.GetLngString(266, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End Try
                End If

                CloseApps()
                CloseApp()
                Exit Sub
            End If

            ' CheckUpdate clears bStart_tmrUpdate when it finds an update, so the periodic timer
            ' starts only when no update was offered right now.
            bStart_tmrUpdate = True
            CheckUpdate(True)

            If bStart_tmrUpdate = True Then tmrUpdate.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Hides the window without closing it. It becomes fully transparent, leaves the taskbar and
    ''' takes the tool-window style. ni_Click reverses each of these changes.
    ''' </summary>
    Private Sub HideWindow()
        'Window ausblenden
        Me.Opacity = 0
        Me.MinimumSize = New Size(WindowMinimumWidth, WindowMinimumHeight)
        Me.ShowInTaskbar = False
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow
        bDoNotClose = True
    End Sub
    ''' <summary>
    ''' Connects to the local TAPI client on sDialer_Port and performs the REGISTER_CONNECTOR
    ''' handshake. After a failed handshake it retries every second. Other socket errors retry at
    ''' once, and a host-resolution error (Winsock 11001) stops the attempts. On success it hands
    ''' the connection to a new Listen thread and exits.
    ''' </summary>
    Private Sub InitListener()
        'InitListener
        If bOnShutdown = True Then Exit Sub
        Dim bFirstConnect As Boolean = True
        bInitListener_Failed = False
        While True
            If bOnShutdown = True Then Exit Sub
            Try
                bOnInitListener = True
                ' Any earlier reader thread is aborted before client and the streams are replaced,
                ' so only one Listen thread uses the shared streams.
                If Not thListen Is Nothing Then thListen.Abort()
                If bFirstConnect = True Then StatusText("Verbindung zu TAPI-Client wird hergestellt...(Port " & sDialer_Port & ")")
                client = New TcpClient
                client.Connect(System.Net.IPAddress.Parse("127.0.0.1"), sDialer_Port)
                If client.Connected = True Then
                    StatusText("TAPI-Client wird registriert...")
                    stream = client.GetStream()
                    streamw = New System.IO.StreamWriter(stream)
                    streamr = New System.IO.StreamReader(stream)
                    ' On a failed handshake, every resource is closed and cleared, so the next
                    ' pass starts with a new TcpClient.
                    If Register() = False Then
                        'Close
                        If Not streamw Is Nothing Then
                            Try : streamw.Close() : Catch : End Try
                            streamw = Nothing
                        End If
                        If Not streamr Is Nothing Then
                            Try : streamr.Close() : Catch : End Try
                            streamr = Nothing
                        End If
                        If Not client Is Nothing Then
                            Try : client.Close() : Catch : End Try
                            client = Nothing
                        End If

                        'Retry
                        Threading.Thread.Sleep(1000)
                    Else
                        StatusText("Verbindung zu TAPI-Client erfolgreich hergestellt.")
                        ' streamw and streamr stay open for the Listen thread. CallNumber also
                        ' writes to streamw from the request threads.
                        thListen = New Threading.Thread(AddressOf Listen)
                        thListen.Start()
                        bInitListener_Failed = False
                        bOnInitListener = False
                        Exit While
                    End If
                Else
                    StatusText("Verbindung zu TAPI-Client fehlgeschlagen.")
                    bInitListener_Failed = True
                    bOnInitListener = False
                    Exit While
                End If
            Catch e As SocketException
                If e.ErrorCode = 11001 Then
                    bInitListener_Failed = True
                    bOnInitListener = False
                    Exit Sub
                Else
                    'Retry
                End If
            End Try
            bFirstConnect = False
        End While
        bOnInitListener = False
    End Sub
    ''' <summary>
    ''' Handler for the Shared RefreshStatus event, which is raised from listener and client
    ''' threads. Invoke marshals the text to the UI thread, and nothing is written unless the status
    ''' box is enabled.
    ''' </summary>
    Private Sub RefreshStatusText(ByVal sStatus As String)
        If cAllgemein.bShowStatus = False Then Exit Sub
        Invoke(New Action(Of String)(AddressOf SetStatusText), sStatus)
    End Sub
    Private Sub InfoText(ByVal sInfoText As String)
        Invoke(New Action(Of String)(AddressOf SetInfoText), sInfoText)
    End Sub
    Private Sub SetInfoText(ByVal sInfoText As String)
        lblStatus.Text = sInfoText
    End Sub
    ''' <summary>
    ''' Unlike RefreshStatusText, this always logs, even when the status box is hidden, because the
    ''' text is appended to the hidden TextBox.
    ''' </summary>
    Private Sub StatusText(ByVal sStatusText As String)
        Invoke(New Action(Of String)(AddressOf SetStatusText), sStatusText)
    End Sub
    ''' <summary>
    ''' Appends one line and scrolls to the end. After bOnClose is set it does nothing, so late
    ''' calls from threads cannot touch controls that are being closed.
    ''' </summary>
    Private Sub SetStatusText(ByVal sStatusText As String)
        If bOnClose = True Then Exit Sub
        txtStatus.Text &= sStatusText & vbNewLine
        txtStatus.SelectionStart = txtStatus.Text.Length
        txtStatus.ScrollToCaret()
    End Sub
    ''' <summary>
    ''' Keeps the TAPI connection open by reading and discarding lines until the peer closes it. A
    ''' Nothing line is turned into an exception, so that end-of-stream and socket errors both take
    ''' the reconnect path.
    ''' </summary>
    Private Sub Listen()
        Try
            Dim line As String
            While client.Connected = True
                'line
                line = streamr.ReadLine
                If line Is Nothing Then Throw New System.IO.IOException("Verbindung getrennt") 'Gegenstelle hat die Verbindung beendet: neu verbinden
            End While
        Catch
            ' Unless the application is shutting down, everything is closed and a new InitListener
            ' thread starts the connect-and-register cycle again.
            If bOnShutdown = True Then Exit Sub
            Try : streamw.Close() : Catch : End Try
            Try : streamr.Close() : Catch : End Try
            Try : client.Close() : Catch : End Try
            client = New System.Net.Sockets.TcpClient
            thInitListener = New System.Threading.Thread(AddressOf InitListener)
            thInitListener.Start()
        End Try
    End Sub
    ''' <summary>
    ''' Sends REGISTER_CONNECTOR and accepts only the exact reply REGISTER_CONNECTOR_OK on the next
    ''' line. Any other reply, end of stream or exception returns False, and InitListener then
    ''' retries.
    ''' </summary>
    Private Function Register() As Boolean
        Try
            Dim line As String
            If Not streamw Is Nothing Then
                streamw.WriteLine("REGISTER_CONNECTOR")
                streamw.Flush()
            End If
            line = streamr.ReadLine
            If line = "REGISTER_CONNECTOR_OK" Then
                Return True
            Else
                'unbekannte Antwort vom Client
            End If
        Catch
            'irgendein Fehler
        End Try
        Return False
    End Function


#Region "TcpListener"
    ''' <summary>
    ''' Only starts the accept loop on a background thread, so that the thread which calls it
    ''' returns at once.
    ''' </summary>
    Private Sub StartTcpListener()
        thTcpListenerMain = New Threading.Thread(AddressOf TcpListenerMain)
        thTcpListenerMain.IsBackground = True
        thTcpListenerMain.Start()
    End Sub
    ''' <summary>
    ''' Accepts browser connections on the loopback address, on the command-line port or 17342. Each
    ''' accepted socket flashes the active tray icon and is handed to a ConnectedClient thread. The
    ''' first connection also triggers InitAfterLogin. If the port cannot be bound, the process
    ''' ends. Other socket errors are logged, and the listener stops.
    ''' </summary>
    Private Sub TcpListenerMain()
        Dim iPort As Integer
        Try
            Dim ipaLocal As System.Net.IPAddress = System.Net.IPAddress.Loopback 'nur der Browser dieses Rechners
            If iPortFromCommandLine = 0 Then
                iPort = 17342
            Else
                iPort = iPortFromCommandLine
            End If
            sNotifyIconText = sServerDescription & vbNewLine & "(Port: " & iPort & ")"
            ni.Text = sNotifyIconText

            Dim bOpacityOnStartup As Boolean
            ' Records whether the window was hidden when listening began. On the first connection,
            ' the tray icon is then cleared once before the active icon is set.
            If Me.Opacity = 0 Then bOpacityOnStartup = True

            server = New TcpListener(ipaLocal, iPort)
            server.Start()
            InfoText("Warte auf Verbindung...")
            While True
                clientSocket = server.AcceptTcpClient()
                If bOpacityOnStartup = True Then
                    bOpacityOnStartup = False
                    Try : ni.Icon = Nothing : Catch : End Try
                End If
                Try : ni.Icon = niIconAktiv : Catch : End Try
                ni.Visible = True
                ' Restarting the timer on each connection keeps the active icon for 200 ms after
                ' the most recent request.
                tmr.Enabled = True
                tmr.Start()
                Dim clientThread As ConnectedClient = New ConnectedClient()
                AddHandler clientThread.RefreshStatus, AddressOf RefreshStatusText
                clientThread.StartClient(clientSocket)

                ' The flag makes InitAfterLogin start only once. It runs on its own thread because
                ' Invoke blocks until the UI thread finishes, and the accept loop must keep
                ' running meanwhile.
                If bInitAfterLogin_TcpIsAlive = False Then
                    bInitAfterLogin_TcpIsAlive = True
                    Dim thInitAfterLogin As New Thread(AddressOf InitAfterLogin_Thread)
                    thInitAfterLogin.Start()
                End If
            End While
        Catch e As SocketException
            ' In these cases, the tray icon is removed and the process ends with End after the
            ' message, so the code after the Catch is never reached.
            If e.ErrorCode = 10013 Or e.ErrorCode = 10048 Then
                'Netzwerkrechte fehlen OR Port besetzt
                'Selnotor Connector 4VX ist schon geöffnet
                Try
                    Me.ni.Icon = Nothing
                Catch ex As Exception
                End Try
                MessageBox.Show("Der " & sServerDescription & " kann mit Port " & iPort & " nicht gestartet werden, da dieser bereits von einem anderen Programm verwendet wird.", "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If
            RaiseEvent RefreshStatus("Socket-Exception: " & e.Message)
        End Try

        Try
            If Not server Is Nothing Then
                server.Stop()
                server = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private bInitAfterLogin_TcpIsAlive As Boolean
    ''' <summary>
    ''' Marshals InitAfterLogin onto the UI thread. Invoke blocks this thread until the call
    ''' returns.
    ''' </summary>
    Private Sub InitAfterLogin_Thread()
        Invoke(New Action(Of String)(AddressOf InitAfterLogin), "Connector 4VX ist aktiv.")
    End Sub
#End Region
    ''' <summary>
    ''' Classifies an HTTP request line by its path. Only requests beginning with "GET " count, and
    ''' the path is compared in upper case. For prefixed paths, sProcessData receives the rest of
    ''' the path from the original-case text. For example, "GET /PROCESS/ab/cd/7 HTTP/1.1" gives
    ''' PROCESS with "ab/cd/7". USVERSION requests also record the web version here.
    ''' </summary>
    Private Shared Function GetInputType(ByVal data As String, ByRef sProcessData As String) As UWI_Type
        Dim start, [end], length As Integer
        sProcessData = ""

        data = data.Trim
        Dim data_UpperCase As String
        data_UpperCase = data.ToUpper

        If data_UpperCase.StartsWith("GET ") Then
            start = data_UpperCase.IndexOf("/")
            ' The first "/" must come after "GET ", so at index 4 or later. Requests with no space
            ' after the path are UNDEFINED.
            If start > 3 Then
                Dim substring As String
                substring = data_UpperCase.Substring(start + 1)
                [end] = substring.IndexOf(" ")
                If [end] > -1 Then
                    substring = substring.Substring(0, [end])

                    Dim action_trimmed As String
                    ' Encoded spaces are removed only for the exact-match actions. The prefix
                    ' tests below use the raw path segment.
                    action_trimmed = substring.Replace("%20", "").Trim()

                    If action_trimmed = "GET_VERSION" Then
                        Return UWI_Type.VERSION 'VERSION-Check
                    End If

                    If action_trimmed = "" OrElse action_trimmed = "START" OrElse action_trimmed = "HTTPS" Then
                        'Test auf erfolgreiche Connector-Installation
                        RaiseEvent RefreshStatus("empfangener Typ: HTML")
                        Return UWI_Type.HTML
                    ElseIf action_trimmed = "JS" Then
                        RaiseEvent RefreshStatus("empfangener Typ: JS")
                        Return UWI_Type.JS
                    ElseIf substring.StartsWith("PROCESS/") Then
                        RaiseEvent RefreshStatus("empfangener Typ: PROCESS")
                        ' Offsets point into the original data. For "GET /PROCESS/ab/cd/7
                        ' HTTP/1.1", start is 4 and end is 15, so length is 4 + 1 + 8 = 13 and the
                        ' count is 4 + 1 + 15 − 13 = 7, which yields "ab/cd/7".
                        length = start + 1 + "PROCESS/".Length
                        sProcessData = data.Substring(length, start + 1 + [end] - length)
                        RaiseEvent RefreshStatus("empfangene Daten: " & sProcessData)
                        Return UWI_Type.PROCESS
                    ElseIf substring.StartsWith("PROCESSJS/") Then
                        RaiseEvent RefreshStatus("empfangener Typ: PROCESSJS")
                        length = start + 1 + "PROCESSJS/".Length
                        sProcessData = data.Substring(length, start + 1 + [end] - length)
                        RaiseEvent RefreshStatus("empfangene Daten: " & sProcessData)
                        Return UWI_Type.PROCESSJS
                    ElseIf substring.StartsWith("USVERSION/") Then
                        RaiseEvent RefreshStatus("empfangener Typ: USVERSION")
                        length = start + 1 + "USVERSION/".Length
                        sProcessData = data.Substring(length, start + 1 + [end] - length)
                        CheckWebVersion(sProcessData)
                        RaiseEvent RefreshStatus("empfangene Daten: " & sProcessData)
                        Return UWI_Type.USVERSION
                    ElseIf substring.StartsWith("USVERSIONJS/") Then
                        RaiseEvent RefreshStatus("empfangener Typ: USVERSIONJS")
                        length = start + 1 + "USVERSIONJS/".Length
                        sProcessData = data.Substring(length, start + 1 + [end] - length)
                        CheckWebVersion(sProcessData)
                        RaiseEvent RefreshStatus("empfangene Daten: " & sProcessData)
                        Return UWI_Type.USVERSIONJS
                    Else
                        RaiseEvent RefreshStatus("empfangener Typ: UNDEFINED - " & substring)
                        Return UWI_Type.UNDEFINED
                    End If
                Else
                    Return UWI_Type.UNDEFINED
                End If
            Else
                Return UWI_Type.UNDEFINED
            End If
        End If

        Return UWI_Type.UNDEFINED
    End Function
    ''' <summary>
    ''' Marks the web version as received, then parses the text before the first dot as the major
    ''' number. For example, "13.2" gives 13, which sets bIsX3. Text without a dot sets only the
    ''' flag.
    ''' </summary>
    Private Shared Sub CheckWebVersion(ByVal s As String)
        bWebVersionChecked = True

        If s.IndexOf(".") > -1 Then
            s = s.Substring(0, s.IndexOf("."))
            Dim iWebVersion As Integer
            iWebVersion = CType(cConvert.ConvertToLong(s), Integer)

            If iWebVersion >= 13 Then bIsX3 = True
        End If
    End Sub
    ''' <summary>
    ''' Gate for file and module actions. Until a version request has arrived, the user is asked to
    ''' reload the page, and the callers return True without acting.
    ''' </summary>
    Private Shared Function WebVersionChecked() As Boolean
        If bWebVersionChecked = False Then
            cIO.ShowMessage("Der selnoTor Connector 4VX ist nicht aktiv. Bitte klicken Sie im Browser auf das selnoTor-Logo oder aktualisieren Sie die Browser-Seite.", "Hinweis", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        Return bWebVersionChecked
    End Function
    ''' <summary>
    ''' Reads the embedded html.txt resource line by line with the system default encoding and
    ''' stores it with #VERSION# replaced by ConnectorVersion. A missing resource leaves
    ''' sDataToSendHTML empty, so HTML responses carry only the header.
    ''' </summary>
    Private Sub ReadInterfaceData()
        Dim sFiles(2) As String

        Dim sData As String = ""
        sFiles(0) = "html.txt"

        sData = ""

        Try
            Dim FileStream As System.IO.Stream
            FileStream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("selnoTor.connector4vx." & sFiles(0))

            If FileStream Is Nothing Then
                MessageBox.Show("Die Datei '" & sFiles(0) & "' konnte nicht gefunden werden")
                Exit Sub
            End If

            Dim reader As New System.IO.StreamReader(FileStream, Encoding.Default)
            Dim sLine As String = ""
            While True
                sLine = reader.ReadLine
                If sLine Is Nothing Then Exit While
                sData &= sLine & vbNewLine
            End While
            reader.Close()

            sDataToSendHTML = sData.Replace("#VERSION#", ConnectorVersion)
        Catch ex As Exception
            MessageBox.Show("ReadInterfaceData: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the complete response text. HTML appends the stored page, VERSION appends the version
    ''' number, and the other kinds take everything, including any body, from GetHeader.
    ''' </summary>
    Private Shared Function GetDataToSend(ByVal uwiType As UWI_Type, Optional ByVal uwiAnswer As UWI_Answer = UWI_Answer.NONE, Optional ByVal sFileNotExists As String = "", Optional ByVal sTheId As String = "") As String
        Dim sDataToSend As String

        Select Case uwiType
            Case UWI_Type.HTML
                sDataToSend = GetHeader(uwiType) & sDataToSendHTML
            Case UWI_Type.JS, UWI_Type.USVERSION, UWI_Type.USVERSIONJS
                sDataToSend = GetHeader(uwiType)
            Case UWI_Type.PROCESS, UWI_Type.PROCESSJS
                sDataToSend = GetHeader(uwiType, uwiAnswer, sFileNotExists, sTheId)
            Case UWI_Type.UNDEFINED
                sDataToSend = GetHeader(uwiType)
            Case UWI_Type.VERSION
                sDataToSend = GetHeader(uwiType) & ConnectorVersion.ToString
        End Select

        Return sDataToSend
    End Function
    ''' <summary>
    ''' Shows the hidden window again from the tray, restoring the last normal size and state and
    ''' refreshing the data-path link. It is ignored until startup has finished. If the user earlier
    ''' declined an update and the periodic timer is off, the update prompt is shown again after a
    ''' short pause that pumps messages.
    ''' </summary>
    Private Sub ni_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If bOnLoad = True Then Exit Sub
        If bOnStartup = True Then Exit Sub

        Me.SuspendLayout()
        If Me.Opacity = 0 Then
            cAllgemein.ReadSettings(True)
            If cAllgemein.m_DataPath = "" Then
                lnkDataPath.Visible = False
            Else
                lnkDataPath.Visible = True
            End If

            Me.ShowInTaskbar = True
            Me.MinimumSize = New Size(WindowMinimumWidth, WindowMinimumHeight)
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
            Me.Height = LastWindowHeight
            Me.Width = LastWindowWidth
            Me.WindowState = LastWindowState
            Me.Opacity = 1
            Me.Visible = True
            bDoNotClose = True
        End If
        Me.BringToFront()
        Me.Activate()
        Me.Refresh()
        Me.ResumeLayout(True)

        If bUpdateAborted = True And Me.Opacity = 1 And tmrUpdate.Enabled = False Then
            For i As Integer = 1 To 5
                Application.DoEvents()
                Threading.Thread.Sleep(100)
            Next

            CheckUpdate(False)
        End If
    End Sub
    ''' <summary>
    ''' Returns HTTP/1.0 header text, with a body for PROCESS kinds. PROCESS gets plain text, such
    ''' as "ok", "failed" or "fail:&lt;payload&gt;". PROCESSJS gets a JavaScript call with the
    ''' request id; for example, an OK result for id 7 gives "reply_msg('ok', '7');". JS and
    ''' UNDEFINED get 404. The version kinds get 200 with no body.
    ''' </summary>
    Private Shared Function GetHeader(ByVal uwiType As UWI_Type, Optional ByVal uwiAnswer As UWI_Answer = UWI_Answer.NONE, Optional ByVal sFileNotExists As String = "", Optional ByVal sTheId As String = "") As String
        Dim sHeaderToSend As String = ""
        Select Case uwiType
            Case UWI_Type.VERSION
                sHeaderToSend &= "HTTP/1.0 200 OK" & vbNewLine & "Content-Type: text/plain" & vbNewLine & "Connection: close" & vbNewLine & _
                                 "Cache-Control: no-cache" & vbNewLine & "Pragma: no-cache" & vbNewLine & "Server: selnoTor Connector 4VX" & vbNewLine & vbNewLine
            Case UWI_Type.HTML
                sHeaderToSend &= "HTTP/1.0 200 OK" & vbNewLine & "Content-Type: text/html" & vbNewLine & "Connection: close" & vbNewLine & _
                                 "Cache-Control: no-cache" & vbNewLine & "Pragma: no-cache" & vbNewLine & "Server: selnoTor Connector 4VX" & vbNewLine & vbNewLine
            Case UWI_Type.JS
                sHeaderToSend &= "HTTP/1.0 404 Not Found" & vbNewLine & vbNewLine
            Case UWI_Type.UNDEFINED
                sHeaderToSend &= "HTTP/1.0 404 Not Found" & vbNewLine & vbNewLine
            ' sFileNotExists carries the original encrypted payload, not a decoded path, so the
            ' page receives back exactly what it sent.
            Case UWI_Type.PROCESS, UWI_Type.PROCESSJS
                sHeaderToSend &= "HTTP/1.0 200 OK" & vbNewLine & "Connection: close" & vbNewLine & _
                                 "Cache-Control: no-cache" & vbNewLine & "Pragma: no-cache" & vbNewLine & "Server: selnoTor Connector 4VX" & vbNewLine & vbNewLine
                If uwiType = UWI_Type.PROCESS Then
                    If uwiAnswer = UWI_Answer.OK Then
                        sHeaderToSend &= "ok"
                    ElseIf sFileNotExists <> "" Then
                        sHeaderToSend &= "fail:" & sFileNotExists
                    Else
                        sHeaderToSend &= "failed"
                    End If
                Else
                    If uwiAnswer = UWI_Answer.OK Then
                        sHeaderToSend &= "reply_msg('ok', '" & sTheId & "');"
                    ElseIf sFileNotExists <> "" Then
                        sHeaderToSend &= "reply_msg('fail:" & sFileNotExists & "', '" & sTheId & "');"
                    Else
                        sHeaderToSend &= "reply_msg('failed', '" & sTheId & "');"
                    End If
                End If

            Case UWI_Type.USVERSION, UWI_Type.USVERSIONJS
                sHeaderToSend &= "HTTP/1.0 200 OK" & vbNewLine & vbNewLine

        End Select

        Return sHeaderToSend
    End Function
    ''' <summary>
    ''' Ctrl+Shift+Alt+F12 toggles the status log box and resizes the window to match. Escape
    ''' requests a close, which FormClosing turns into consuming bDoNotClose or minimizing.
    ''' </summary>
    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If Me.Visible = False Then Exit Sub

        If e.Shift = True And e.Control = True And e.Alt = True Then
            If e.KeyCode = Windows.Forms.Keys.F12 Then
                cAllgemein.bShowStatus = Not cAllgemein.bShowStatus
                RefreshWindow()
            End If
        End If

        If e.KeyCode = Windows.Forms.Keys.Escape Then
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Sizes the window for the current status setting. With the log shown, the window starts at
    ''' 420 high, can grow freely, and the text box fills down to 10 px above the buttons. Without
    ''' it, the minimum and maximum are both set to a height that ends just below the temp-path link
    ''' plus the button band and 18 px, which locks the size.
    ''' </summary>
    Private Sub RefreshWindow()
        txtStatus.Visible = cAllgemein.bShowStatus

        If cAllgemein.bShowStatus = True Then
            WindowMinimumHeight = 420
            Me.MinimumSize = New Size(WindowMinimumWidth, WindowMinimumHeight)
            Me.MaximumSize = New Size(0, 0)
            Me.Height = WindowMinimumHeight
            Me.Width = WindowMinimumWidth
            txtStatus.Height = butBeenden.Top - txtStatus.Top - 10
        Else
            ' The outer height is the border overhead, plus the bottom of lnkTempPath, plus the
            ' distance from butBeenden to the bottom of the client area, plus 18.
            WindowMinimumHeight = Me.Height - Me.ClientSize.Height + lnkTempPath.Top + lnkTempPath.Height + (ClientSize.Height - butBeenden.Top) + 18
            Me.MinimumSize = New Size(WindowMinimumWidth, WindowMinimumHeight)
            Me.MaximumSize = Me.MinimumSize
            Me.Height = WindowMinimumHeight
            Me.Width = WindowMinimumWidth
        End If
    End Sub
    ''' <summary>
    ''' Elapsed fires once per connection burst because the handler stops the timer. It switches the
    ''' tray icon back to the normal image.
    ''' </summary>
    Private Sub tmr_Tick(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        tmr.Stop()
        tmr.Enabled = False

        Try : ni.Icon = niIconNormal : Catch : End Try
        ni.Visible = True
    End Sub
    ''' <summary>
    ''' Runs one decrypted request. The payload is "hexAction/hexData[/id]", and each hex part is
    ''' decoded by DCPD. The action name selects the branch, and the optional third part becomes
    ''' sTheId for JS replies. True means success or a deliberate no-op. False means missing parts,
    ''' an unknown action, or a failed open, in which case sFileNotExists receives the whole
    ''' payload.
    ''' </summary>
    Private Shared Function ProcessData(ByVal sProcessDataEncrypted As String, ByRef sFileNotExists As String, ByRef sTheId As String) As Boolean
        Dim sArgsSplit() As String = sProcessDataEncrypted.Split("/")

        ' A payload without a "/" (one part) or shorter than two characters skips all handling and
        ' returns False.
        If sProcessDataEncrypted.Length > 1 AndAlso sArgsSplit.Length > 1 Then
            Dim sProcess, sData As String
            Dim bytesAction() As Byte
            Dim bytesData() As Byte

            Dim sConvertToHex_Action As String = ""
            Dim sConvertToHex_Data As String = ""

            sProcess = DCPD(sArgsSplit(0)).Trim

            If sProcess <> "" Then

                ' With the status log on, the decoded action is logged as hex bytes. For example,
                ' "OPEN" is logged as "4F 50 45 4E".
                If cAllgemein.bShowStatus = True Then
                    Try
                        bytesAction = System.Text.Encoding.ASCII.GetBytes(sProcess)
                        For Each byteAction As Byte In bytesAction
                            sConvertToHex_Action &= byteAction.ToString("x").ToUpper & " "
                        Next
                        RaiseEvent RefreshStatus("Action: " & sConvertToHex_Action)
                    Catch ex As Exception
                        RaiseEvent RefreshStatus("Action: Error Convert To Hex")
                    End Try
                End If

                sData = DCPD(sArgsSplit(1)).Trim

                If sData <> "" Then
                    If cAllgemein.bShowStatus = True Then
                        Try
                            bytesData = System.Text.Encoding.ASCII.GetBytes(sData)
                            For Each byteData As Byte In bytesData
                                sConvertToHex_Data &= byteData.ToString("x").ToUpper & " "
                            Next
                            RaiseEvent RefreshStatus("Data: " & sConvertToHex_Data)
                        Catch ex As Exception
                            RaiseEvent RefreshStatus("Data: Error Convert To Hex")
                        End Try
                    End If

                    ' The id keeps the original case and is not decrypted. It is only echoed into
                    ' PROCESSJS replies.
                    If sArgsSplit.Length >= 3 Then sTheId = sArgsSplit(2).Trim

                    '########################################################################
                    Select Case sProcess.ToUpper
                        ' Replaces the whole server-to-local path mapping table used by the
                        ' path-translation helpers in cIO. Each "|"-separated entry is
                        ' "server>local". Backslashes replace slashes, and cIO.PreparePath
                        ' normalises both sides. The request is reported as successful even if
                        ' parsing throws.
                        Case "FOLDERINFO"
                            'Setzt sich aus mehreren Strings zusammen, die jeweils mit einem Pipe zusammengesetzt sind
                            'Vorsicht: Die Buchstaben vom verwendeten Pfad muss lowercase sein, sonst tritt, bei Groß-/ Kleinschreibung
                            '          zwischen Server und lokalem Computer, ein Problem beim Replacen auf.
                            'Erster Teil: "UNC: \\SERVER\share\..."
                            'Zweiter Teil: "rufnummerLocal>rufnummerGlobal"
                            'Zusammengesetzt: "UNC: \\SERVER\share\...>C:\Programme\selnotor 6\...|rufnummerLocal>rufnummerGlobal"
                            'Wird ein Folder geöffnet, dann wird von der entsprechenden Klasse auf die Funktion "GetWindowsFile()" zurückgegriffen,
                            'dort im sFilePathsToReplace() übereinstimmender Folder gesucht und dementsprechend ersetzt.
                            '------------------------------------------------------------------------------------------------------------
                            Try
                                'sProcessData = "UNC: \\SERVER\share\...>C:\Programme\selnotor 6\...|rufnummerLocal>rufnummerGlobal"
                                'sFilePathsToReplace(0,0) = "UNC: \\SERVER\share\..."
                                'sFilePathsToReplace(0,1) = "C:\Programme\selnotor 6\..."

                                'Entschlüsselte Freigabepfade ersetzen und muss lowercase sein, da ersetzter String  in lowercase ist

                                sData = Replace(sData, "WIN>", "", 1, -1, CompareMethod.Text)
                                sData = Replace(sData, "MAC>", "", 1, -1, CompareMethod.Text)

                                ' A trailing "|" would otherwise produce an empty last entry, and
                                ' with it an unfilled row in the table.
                                If sData.EndsWith("|") Then
                                    sData = sData.Substring(0, sData.Length - 1)
                                End If

                                Dim sFilePathsSplit() As String = sData.Split("|")

                                If Not sFilePathsSplit Is Nothing AndAlso sFilePathsSplit.Length > 0 Then
                                    ' The table always gets one row per entry. Entries that do not
                                    ' split into exactly two parts leave their row as Nothing.
                                    ReDim cIO.sFilePathsToReplace(sFilePathsSplit.Length - 1, 1)

                                    Dim i As Integer
                                    Dim sFilePathSplit() As String

                                    For i = 0 To sFilePathsSplit.Length - 1
                                        sFilePathSplit = sFilePathsSplit(i).Split(">")
                                        If sFilePathSplit.Length = 2 Then
                                            cIO.sFilePathsToReplace(i, 0) = cIO.PreparePath(sFilePathSplit(0).Replace("/", "\"))
                                            cIO.sFilePathsToReplace(i, 1) = cIO.PreparePath(sFilePathSplit(1).Replace("/", "\"))
                                        End If
                                    Next i
                                End If
                            Catch ex As Exception
                                MessageBox.Show("FOLDERINFO:" & vbNewLine & vbNewLine & ex.Message, "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End Try

                            ' FOLDERINFO needs no version check and always answers OK.
                            Return True

                        ' Despite its name, this branch tests for a file and opens Explorer with
                        ' that file selected. If the path does not exist as given, each mapping
                        ' row is tried in turn. The first one whose translated path exists is
                        ' used.
                        Case "OPENFOLDER"
                            If WebVersionChecked() = False Then Return True

                            Dim sFolder As String

                            sFolder = cIO.GetAbsolutePath(sData)
                            sFolder = sFolder.Replace("/", "\")

                            Try
                                If System.IO.File.Exists(sFolder) = True Then
                                    Dim proWindowsFile As New System.Diagnostics.ProcessStartInfo
                                    With proWindowsFile
                                        .FileName = "explorer.exe"
                                        .Arguments = "/select,""" & sFolder & """"
                                    End With
                                    Dim prgWindowsFile As System.Diagnostics.Process
                                    prgWindowsFile = System.Diagnostics.Process.Start(proWindowsFile)
                                    Return True
                                Else
                                    'Versuch, evtl. als Folder in FilePathsToReplace() einen gültigen Replace zu finden
                                    If Not cIO.sFilePathsToReplace Is Nothing AndAlso cIO.sFilePathsToReplace.Length > 0 Then
                                        Dim i As Integer
                                        Dim sChangedFile As String
                                        For i = 0 To cIO.sFilePathsToReplace.GetLength(0) - 1
                                            ' Only the first occurrence is replaced,
                                            ' case-insensitively. For example, "\\SRV\share\a.doc"
                                            ' with the row ("\\srv\share\", "C:\data\") gives
                                            ' "C:\data\a.doc".
                                            sChangedFile = Replace(sFolder, cIO.sFilePathsToReplace(i, 0), cIO.sFilePathsToReplace(i, 1), 1, 1, CompareMethod.Text)
                                            If System.IO.File.Exists(sChangedFile) = True Then
                                                Dim proWindowsFile As New System.Diagnostics.ProcessStartInfo
                                                With proWindowsFile
                                                    .FileName = "explorer.exe"
                                                    .Arguments = "/select,""" & sChangedFile & """"
                                                End With
                                                Dim prgWindowsFile As System.Diagnostics.Process
                                                prgWindowsFile = System.Diagnostics.Process.Start(proWindowsFile)
                                                Return True
                                            End If
                                        Next i
                                    End If

                                    ' Returning False makes the response report "fail:" or
                                    ' "failed" together with the original payload.
                                    sFileNotExists = sProcessDataEncrypted
                                    Return False
                                End If
                            Catch
                                sFileNotExists = sProcessDataEncrypted
                                Return False
                            End Try

                        ' Success depends only on the Boolean returned by cIO.OpenFile.
                        Case "OPEN"
                            If WebVersionChecked() = False Then Return True

                            If cIO.OpenFile(sData) = True Then
                                Return True
                            Else
                                sFileNotExists = sProcessDataEncrypted
                                Return False
                            End If

                        ' The action suffix selects security level 1 or 2. cIO.GetWindowsFile
                        ' translates the path, and the open itself runs on a new thread, so the
                        ' request answers OK before the file has actually been opened.
                        Case "OPENSEC1", "OPENSEC2"
                            If WebVersionChecked() = False Then Return True

                            Dim sFile As String = ""
                            Dim iSecurityLevel As Integer

                            sFile = sData

                            Select Case sProcess.ToUpper
                                Case "OPENSEC1"
                                    iSecurityLevel = 1
                                Case "OPENSEC2"
                                    iSecurityLevel = 2
                            End Select

                            'sFile is uncached UNC-PATH
                            sFile = cIO.GetWindowsFile(sFile)

                            If sFile <> "" Then
                                ' Thread.Start takes a single object, so the path and level travel
                                ' as "path|level", and OpenSaveFileThread splits them apart again.
                                Dim ThreadOpenSaveFile As New Thread(AddressOf OpenSaveFileThread)
                                ThreadOpenSaveFile.Start(sFile & "|" & iSecurityLevel)
                                Return True
                            Else
                                sFileNotExists = sProcessDataEncrypted
                                Return False
                            End If

                        ' Same path translation and threading as the OPENSEC branch, but the file
                        ' is opened as a password-free copy through OpenReadonlyFileThread.
                        Case "OPENSEC1READONLY", "OPENSEC2READONLY"
                            If WebVersionChecked() = False Then Return True

                            Dim sFile As String = ""
                            Dim iSecurityLevel As Integer

                            sFile = sData

                            Select Case sProcess.ToUpper
                                Case "OPENSEC1READONLY"
                                    iSecurityLevel = 1
                                Case "OPENSEC2READONLY"
                                    iSecurityLevel = 2
                            End Select

                            sFile = cIO.GetWindowsFile(sFile)

                            If sFile <> "" Then
                                Dim ThreadOpenReadonlyFile As New Thread(AddressOf OpenReadonlyFileThread)
                                ThreadOpenReadonlyFile.Start(sFile & "|" & iSecurityLevel)
                                Return True
                            Else
                                sFileNotExists = sProcessDataEncrypted
                                Return False
                            End If

                        ' Data is "|"-separated. The first three fields must be numeric: user
                        ' number, running number and module id. The module id decides what is
                        ' started.
                        Case "MODULE" '###################################################
                            'Mehrere Teile
                            '1/user.Nummer
                            '2/user.LfdNr_AktUser
                            '3/Module
                            '4/Dialer_Port
                            'Optional:
                            '4/Dialer_Port
                            '5/user.Nummer
                            '6/user.LfdNr_AktUser
                            Dim sSplit() As String = sData.Split("|")
                            ' Only the first three fields are checked for being numeric. Later
                            ' fields carry free text such as ports and file names.
                            If sSplit.Length > 1 Then
                                Dim i As Integer
                                For i = 0 To sSplit.Length - 1
                                    If i < 3 Then
                                        If IsNumeric(sSplit(i)) = False Then Return False
                                    Else
                                        'nicht numerisch im Data-Bereich
                                    End If
                                Next

                                Dim iUserNummer As Integer
                                Dim iLfdNr_AktUser As Integer
                                Dim iModule As Integer
                                Dim sModuleName As String = ""
                                iUserNummer = CType(sSplit(0), Integer)
                                iLfdNr_AktUser = CType(sSplit(1), Integer)
                                iModule = CType(sSplit(2), Integer)

                                ' Only module 10 requires the version check before it is handled.
                                If iModule = 10 AndAlso WebVersionChecked() = False Then Return True
                                '###############################################################
                                Select Case iModule
                                    Case 0 'Telephony
                                        ' Telephony work is reset only when the user number
                                        ' changes. Old temp files are cleaned up in the
                                        ' background, and the running telephony and sync helpers
                                        ' are closed.
                                        If iUserNummer <> LastUserNummer Then
                                            LastUserNummer = iUserNummer

                                            Dim thDelOldTempFile As New Thread(AddressOf DeleteOldTempFiles)
                                            thDelOldTempFile.Start()

                                            If cSettings.sDialer_Port = "" Then Return True

                                            ' For each helper, when the new user number is 0 and
                                            ' the check-mode CloseProcess call returns True,
                                            ' nothing more is done. Otherwise the helper gets a
                                            ' close request, then one second, then a forced kill.
                                            Dim bOk As Boolean = True : If LastUserNummer = 0 AndAlso cAllgemein.CloseProcess("selnoTor TAPI", "telephony.exe", True) = True Then bOk = False
                                            If bOk = True Then cAllgemein.CloseProcess("selnoTor TAPI", "telephony.exe", False) : Threading.Thread.Sleep(1000) : cAllgemein.KillProcess("telephony.exe", False)
                                            bOk = True : If LastUserNummer = 0 AndAlso cAllgemein.CloseProcess("selnoTor SYNC", "outlooksync.exe", True) = True Then bOk = False
                                            If bOk = True Then cAllgemein.CloseProcess("selnoTor SYNC", "outlooksync.exe", False) : Threading.Thread.Sleep(1000) : cAllgemein.KillProcess("outlooksync.exe", False)
                                        End If

                                        If cSettings.sDialer_Port = "" Then Return True

                                        ' More than 13 fields are required. The module argument is
                                        ' rebuilt as "connectorPort|dialerPort|userNumber"
                                        ' followed by every field from index 7 onward.
                                        If sSplit.Length > 13 Then
                                            'Letzter Znahl Params für dieses Modul muss bei Dialer_Port anfangen, Danach für jedes Outlook-File ein Eintrag in Length
                                            sProcessDataEncrypted = cSettings.sConnector_Port & "|" & cSettings.sDialer_Port & "|" & iUserNummer
                                            ' The loop runs one step past the last index, and the
                                            ' Length check skips that extra step. For example, 15
                                            ' fields append indices 7 through 14.
                                            For i = 7 To sSplit.Length
                                                If sSplit.Length > i Then
                                                    sProcessDataEncrypted &= "|" & sSplit(i)
                                                End If
                                            Next i
                                            sModuleName = "telephony.exe"

                                            ' If another telephony start is still within its
                                            ' post-launch wait, this one first waits 5 seconds.
                                            If bOnStartTelephony = True Then Threading.Thread.Sleep(5000)
                                            bOnStartTelephony = True
                                        Else
                                            Return True
                                        End If

                                    ' Modules 10 and 24 set no module name, so they fall through
                                    ' to the final Return True without starting anything.
                                    Case 10 'selnoTor Web

                                    Case 24 'selnoTor Construct

                                    Case 100 'selnoTor SafeDial
                                        If sSplit.Length > 3 Then
                                            ' The fourth field is sent to the TAPI client as a
                                            ' dial command. Without an open TAPI connection,
                                            ' nothing is sent, but OK is still returned.
                                            CallNumber(sSplit(3))
                                        End If

                                        Return True

                                    Case 200
                                        ' Runs synchronously on the request thread, so the HTTP
                                        ' reply waits until StartTeamViewer returns.
                                        StartTeamViewer()

                                    Case Else
                                        'unbekanntes Modul
                                        cIO.ShowMessage("Der selnoTor Connector 4VX ist nicht mit dieser selnoTor-Version kompatibel.", "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        Return True
                                End Select

                                'Modul starten
                                If sModuleName <> "" Then
                                    ' The module is started from the application folder with the
                                    ' rebuilt argument string. The following 5-second wait keeps
                                    ' bOnStartTelephony set while the new process starts.
                                    sModuleName = Application.StartupPath & "\" & sModuleName
                                    cIO.OpenModule(sModuleName, sProcessDataEncrypted)
                                    If bOnStartTelephony = True Then Threading.Thread.Sleep(5000) : bOnStartTelephony = False
                                End If
                                Return True
                            Else
                                Return False
                            End If
                    End Select
                    '########################################################################
                Else
                    'kein Data-Bereich
                End If
            Else
                'kein Process gefunden
            End If
        Else
            'keine Daten vorhanden
        End If

        Return False
    End Function

    ''' <summary>
    ''' Deletes files created more than 14 days ago from ten temp folders, using only each folder's
    ''' top level. It then removes the four attachment and zip folders if they have no files left.
    ''' Every failure is ignored, so a locked file or folder is simply skipped.
    ''' </summary>
    Private Shared Sub DeleteOldTempFiles()
        Dim sFolders(9) As String

        sFolders(0) = cIO.GetPath.Temp()

        sFolders(1) = cIO.GetPath.Temp() & "_AttachmentFiles"
        sFolders(2) = cIO.GetPath.Temp() & "_UnzippedFiles"
        sFolders(3) = cIO.GetPath.Temp() & "_ZippedFiles"
        sFolders(4) = cIO.GetPath.Temp() & "zip_tmp"

        sFolders(5) = cIO.GetPath.TempDocuments()
        sFolders(6) = cIO.GetPath.TempDocuments() & "Temp"

        sFolders(7) = cIO.GetPath.TempTemplates()
        sFolders(8) = cIO.GetPath.TempTemplates() & "Temp"

        sFolders(9) = cIO.GetPath.TempReadonly()

        '#########################################################
        Dim dLonger As Date = Now.AddDays(-14)

        Dim sFilesInFolder() As String
        Dim i As Integer
        Dim i2 As Integer

        ' The cut-off is fixed once per run. A file created 15 days ago is deleted, and one
        ' created 13 days ago is kept.
        For i2 = 0 To 9
            Try
                If System.IO.Directory.Exists(sFolders(i2)) = True Then
                    sFilesInFolder = System.IO.Directory.GetFiles(sFolders(i2))

                    For i = sFilesInFolder.GetLowerBound(0) To sFilesInFolder.GetUpperBound(0)
                        Try
                            If System.IO.File.GetCreationTime(sFilesInFolder(i)) < dLonger Then System.IO.File.Delete(sFilesInFolder(i))
                        Catch
                        End Try
                    Next i
                End If
            Catch
            End Try
        Next i2

        ' Only indices 1 to 4 are removed when empty. Directory.Delete is not recursive, so a
        ' folder that still has subfolders throws, and the error is ignored.
        For i2 = 1 To 4
            Try
                If System.IO.Directory.Exists(sFolders(i2)) = True Then
                    sFilesInFolder = System.IO.Directory.GetFiles(sFolders(i2))
                    If sFilesInFolder.GetUpperBound(0) = -1 Then
                        Try : System.IO.Directory.Delete(sFolders(i2)) : Catch : End Try
                    End If
                End If
            Catch
            End Try
        Next i2
    End Sub
    '###############################################################
    Private Shared Sub OpenSaveFileThread(ByVal sOpenSaveFileParams As String)
        ' Thread entry for OPENSEC. The "path|level" argument is split, and the class-level arrays
        ' are passed along so that cIO.OpenSaveFile can use the same arrays on every call.
        Dim sSplit() As String = sOpenSaveFileParams.Split("|")
        Dim sFile As String = sSplit(0)
        Dim iSecurityLevel As Integer = CType(sSplit(1), Integer)

        cIO.OpenSaveFile(sFile, iSecurityLevel, sOpenedFiles, dLastWriteTimeServer, iSecurityLevelServer)
    End Sub
    ''' <summary>
    ''' Thread entry for the read-only opens. The temp read-only folder is created if needed, then
    ''' the file is dispatched by extension. Only .doc goes to Word and only .xls goes to Excel; any
    ''' other extension is silently ignored.
    ''' </summary>
    Private Shared Sub OpenReadonlyFileThread(ByVal sOpenReadonlyFileParams As String)
        Dim sSplit() As String = sOpenReadonlyFileParams.Split("|")
        Dim sFile As String = sSplit(0)
        Dim iSecurityLevel As Integer = CType(sSplit(1), Integer)

        ' Level 0 is mapped to 3, which is the case that opens the document with an empty
        ' password.
        If iSecurityLevel = 0 Then iSecurityLevel = 3

        Dim sTempReadonlyFolder As String = cIO.GetPath.TempReadonly()

        Try
            If System.IO.Directory.Exists(sTempReadonlyFolder) = False Then
                Try
                    System.IO.Directory.CreateDirectory(sTempReadonlyFolder)
                Catch ex As Exception
                    cIO.ShowMessage(ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End Try
            End If
        Catch
        End Try

        Dim oFile As System.IO.FileInfo = New System.IO.FileInfo(sFile)
        Select Case oFile.Extension.ToLower
            Case ".doc"
                OpenReadonlyWordFile(iSecurityLevel, sFile)
            Case ".xls"
                OpenReadonlyExcelFile(iSecurityLevel, sFile)
            Case Else
                'nicht öffenbares File
        End Select
    End Sub
    ''' <summary>
    ''' Opens the document through Word automation with the password for its security level. It
    ''' saves a copy named "READONLY_&lt;name&gt;" in the temp read-only folder with an empty open
    ''' password, quits Word, and opens the copy with cIO.OpenFile. Any error closes the document,
    ''' quits Word and shows the message.
    ''' </summary>
    Private Shared Sub OpenReadonlyWordFile(ByVal iSecurityLevel As Integer, ByVal sFile As String)
        Dim oWd As Microsoft.Office.Interop.Word.Application
        Try
            Dim sReadonlyWordFile As String = cIO.GetPath.TempReadonly() & "READONLY_" & cIO.GetFileNameFromPath(sFile)

            Try
                ' An existing copy from an earlier open is deleted first. If it is still in use,
                ' the open stops with an error message.
                If System.IO.File.Exists(sReadonlyWordFile) = True Then System.IO.File.Delete(sReadonlyWordFile)
            Catch ex As Exception
                cIO.ShowMessage(ex.Message, "ERROR - Word", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try

            oWd = New Microsoft.Office.Interop.Word.Application

            With oWd
                .DisplayAlerts = Microsoft.Office.Interop.Word.WdAlertLevel.wdAlertsNone

                ' Only levels 1, 2 and 3 open a document. Any other level leaves no active
                ' document, so ActiveDocument below throws and the Catch cleans up.
                Select Case iSecurityLevel
                    Case 3
                        .Documents.Open(sFile, , , False, "")
                    Case 2
                        .Documents.Open(sFile, , , False, "<WORD_PASSWORD_LEVEL2>")
                    Case 1
                        .Documents.Open(sFile, , , False, "<WORD_PASSWORD_LEVEL1>")
                End Select

                ' The fourth SaveAs argument is Password, so the copy is written without an open
                ' password.
                .ActiveDocument.SaveAs(sReadonlyWordFile, , , "")

                .ActiveDocument.Close(False)
                .DisplayAlerts = Microsoft.Office.Interop.Word.WdAlertLevel.wdAlertsAll
            End With

            oWd.Quit(False)
            oWd = Nothing

            cIO.OpenFile(sReadonlyWordFile)
        Catch ex As Exception
            Try
                oWd.ActiveDocument.Close(False)
            Catch
            End Try
            Try
                oWd.Quit(False)
                oWd = Nothing
            Catch
            End Try

            cIO.ShowMessage(ex.Message, "ERROR - Word", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Excel counterpart of OpenReadonlyWordFile. It opens the workbook with the level's password,
    ''' runs its Auto_Open macros, saves a password-free "READONLY_" copy, quits and releases Excel,
    ''' and then opens the copy. The thread culture is switched to en-US for the interop calls and
    ''' restored on both the success and the error path.
    ''' </summary>
    Private Shared Sub OpenReadonlyExcelFile(ByVal iSecurityLevel As Integer, ByVal sFile As String)
        Dim oXL As Microsoft.Office.Interop.Excel.Application
        Dim sReadonlyExcelFile As String
        Dim ciCurrentThreadCulture As System.Globalization.CultureInfo = Nothing

        Try
            sReadonlyExcelFile = cIO.GetPath.TempReadonly() & "READONLY_" & cIO.GetFileNameFromPath(sFile)
            ' Square brackets in the name become hyphens. For example, "Report[1].xls" becomes
            ' "READONLY_Report-1-.xls".
            sReadonlyExcelFile = sReadonlyExcelFile.Replace("[", "-")
            sReadonlyExcelFile = sReadonlyExcelFile.Replace("]", "-")

            Try
                If System.IO.File.Exists(sReadonlyExcelFile) = True Then System.IO.File.Delete(sReadonlyExcelFile)
            Catch ex As Exception
                cIO.ShowMessage(ex.Message, "ERROR - Excel", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try

            ciCurrentThreadCulture = Threading.Thread.CurrentThread.CurrentCulture
            ' The original culture is kept in ciCurrentThreadCulture, so that both exits of the
            ' method can restore it.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")

            oXL = New Microsoft.Office.Interop.Excel.Application
            With oXL
                .DisplayAlerts = False
                .UserControl = True

                Select Case iSecurityLevel
                    Case 3
                        .Workbooks.Open(sFile, , , , "")
                    Case 2
                        .Workbooks.Open(sFile, , , , "<EXCEL_PASSWORD_LEVEL2>")
                    Case 1
                        .Workbooks.Open(sFile, , , , "<EXCEL_PASSWORD_LEVEL1>")
                End Select

                'Makros starten
                .ActiveWorkbook.RunAutoMacros(Microsoft.Office.Interop.Excel.XlRunAutoMacro.xlAutoOpen)

                ' The Auto_Open macros are run explicitly before saving, because Excel does not
                ' run them on its own when a workbook is opened through automation.
                .ActiveWorkbook.SaveAs(sReadonlyExcelFile, , "")
                .ActiveWorkbook.Close(False)
                .DisplayAlerts = True
            End With

            ' Collecting twice and waiting for finalizers releases the interop references before
            ' Quit, so that the Excel process can end.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
            GC.WaitForPendingFinalizers()
            oXL.Quit()
            Try
                Runtime.InteropServices.Marshal.ReleaseComObject(oXL)
            Catch
            Finally
                oXL = Nothing
            End Try

            cIO.OpenFile(sReadonlyExcelFile)
        Catch ex As Exception
            ' The culture is restored first, so that it is reset even if the cleanup below fails.
            Try : Threading.Thread.CurrentThread.CurrentCulture = ciCurrentThreadCulture : Catch : End Try

            Try : oXL.ActiveWorkbook.Close(False) : Catch : End Try
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
            GC.WaitForPendingFinalizers()
            Try : oXL.Quit() : Catch : End Try
            Try
                Runtime.InteropServices.Marshal.ReleaseComObject(oXL)
            Catch
            Finally
                oXL = Nothing
            End Try

            cIO.ShowMessage(ex.Message, "ERROR - Excel", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        Try : Threading.Thread.CurrentThread.CurrentCulture = ciCurrentThreadCulture : Catch : End Try
    End Sub
    '###############################################################
    Private Shared Sub CallNumber(ByVal sDialNumber As String)
        ' Writes "DIAL|<number>" as one line on the shared TAPI stream. Failures, and a missing
        ' connection, are silently ignored.
        Try
            If Not streamw Is Nothing Then
                streamw.WriteLine("DIAL|" & sDialNumber)
                streamw.Flush()
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Decodes one hex field of a request. The hex text becomes bytes, which are AES-decrypted
    ''' (128-bit block, ECB mode, no padding). Only Base64 alphabet characters of the result are
    ''' kept, and they are Base64-decoded to UTF-8 text. Invalid hex yields "". A Base64 failure is
    ''' logged and also yields "".
    ''' </summary>
    Private Shared Function DCPD(ByVal sHexText As String) As String
        Dim Crypt As New System.Security.Cryptography.RijndaelManaged()

        Dim CRS As System.Security.Cryptography.CryptoStream
        Dim b() As Byte
        Dim sDecryptedRaw As String
        Dim numBytes As Integer

        Dim iCharCode As Integer
        Dim decrypted As String

        Dim bytes() As Byte

        ' HexToBytes returns Nothing for odd-length or non-hex input, which makes the field empty,
        ' and ProcessData then ignores the request.
        bytes = HexToBytes(sHexText)
        If bytes Is Nothing Then Return ""

        Dim key As String = "YOUR-16-CHAR-KEY"

        ' With PaddingMode.None, the input must be a whole number of 16-byte blocks.
        Crypt.BlockSize = 128
        Crypt.Mode = System.Security.Cryptography.CipherMode.ECB
        Crypt.Key = System.Text.Encoding.UTF8.GetBytes(key)
        Crypt.Padding = System.Security.Cryptography.PaddingMode.None

        Dim encryptor As System.Security.Cryptography.ICryptoTransform = Crypt.CreateDecryptor()
        Dim inStream As New System.IO.MemoryStream(bytes)
        CRS = New System.Security.Cryptography.CryptoStream(inStream, encryptor, System.Security.Cryptography.CryptoStreamMode.Read)

        ' One Read call fills a buffer the size of the input. NUL characters in the decoded text
        ' are skipped below, so trailing zero bytes do not affect the result.
        ReDim b(bytes.Length - 1)
        numBytes = CRS.Read(b, 0, b.Length)
        sDecryptedRaw = System.Text.Encoding.UTF8.GetString(b)

        For i As Integer = 0 To sDecryptedRaw.Length - 1
            If sDecryptedRaw(i) <> Chr(0) Then
                iCharCode = Asc(sDecryptedRaw(i))

                ' Keeps '+' (43), '=' (61), '/' and the digits (47–57), and the letters A–Z and
                ' a–z. Every other character is dropped before the Base64 decode.
                If iCharCode = 43 Or iCharCode = 61 Or (iCharCode > 46 And iCharCode < 58) Or (iCharCode > 64 And iCharCode < 91) Or (iCharCode > 96 And iCharCode < 123) Then
                    decrypted &= sDecryptedRaw(i)
                End If
            End If
        Next

        inStream.Close()

        CRS.Close()
        encryptor.Dispose()
        Crypt = Nothing

        'Ausgabe Base64 decodieren
        Dim sEnc As String = ""
        Dim sResult As String

        Try
            ' If every character was filtered out, decrypted is still Nothing, FromBase64String
            ' throws, and the field becomes "".
            sEnc = System.Text.Encoding.UTF8.GetString(System.Convert.FromBase64String(decrypted))
            sResult = sEnc
        Catch ex As Exception
            RaiseEvent RefreshStatus("Fehler bei Base64-Decodierung: " & decrypted)
            sResult = ""
        End Try

        Return sResult
    End Function
    ''' <summary>
    ''' Converts pairs of hex digits to bytes. For example, "0AFF" gives {10, 255}. The pair count
    ''' is Length / 2 rounded, so odd lengths either run past the end or lose a digit. For example,
    ''' "ABC" gives 2 pairs, and the failing Substring returns Nothing. Any non-hex pair also
    ''' returns Nothing.
    ''' </summary>
    Private Shared Function HexToBytes(ByVal strInput As String) As Byte()
        Dim bytes() As Byte
        Dim hexChar As Integer
        Dim stringPlace As Integer
        Dim strByte As String
        Dim bytePlace As Integer

        Try
            bytePlace = CType(strInput.Length / 2, Integer)
            ReDim bytes(bytePlace - 1)

            For stringPlace = 0 To bytePlace - 1
                strByte = strInput.Substring(stringPlace * 2, 2)
                hexChar = Convert.ToInt32(strByte, 16)
                bytes(stringPlace) = Convert.ToByte(hexChar)
            Next

            Return bytes
        Catch
            Return Nothing
        End Try
    End Function
    '###############################################################
#Region "Messages"
    ''' <summary>
    ''' After shutdown, messages pass straight through. A session-end query sets bOnShutdown, so
    ''' that FormClosing no longer cancels, then closes the form and exits. A caption change is
    ''' handled normally first, and if the caption matches the check text, the connector closes
    ''' without the prompt.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If bOnShutdown = True Then
            MyBase.WndProc(m)
            Exit Sub
        End If

        If m.Msg = WM_QUERYENDSESSION Then
            'Endet beim Herunterfahren von Windows
            bOnShutdown = True

            MyBase.WndProc(m)
            Me.Close()
            Application.Exit()
            End
        ElseIf m.Msg = WM_SETTEXT Then
            MyBase.WndProc(m)
            ' CloseApplication skips the confirmation dialog because bOnShutdown is already True.
            If Me.Text = cAllgemein.sWindowsTextCharToCheck Then
                bOnShutdown = True
                MyBase.WndProc(m)
                CloseApplication()
            End If
            Exit Sub
        End If

        MyBase.WndProc(m)
    End Sub
#End Region
    Private Shared bTeamViewerIsStarting As Boolean
    ''' <summary>
    ''' Starts the remote-viewer executable named by sTeamViewerFileName from the application
    ''' folder, showing a status form while it starts. A static flag drops any call made while a
    ''' start is in progress. The executable only starts if cAllgemein.CloseTeamViewerInstances
    ''' returns True.
    ''' </summary>
    Private Shared Sub StartTeamViewer()
        If bTeamViewerIsStarting = True Then Exit Sub
        bTeamViewerIsStarting = True

        sOpenFileTeamViewer = Application.StartupPath & "\" & sTeamViewerFileName
        If System.IO.File.Exists(sOpenFileTeamViewer) = True Then
            'Startformular öffnen
            Dim formOnlineviewerStatus As New frmOnlineViewerStatus
            formOnlineviewerStatus.lblStatus.Text = "Online-Viewer wird gestartet..."
            formOnlineviewerStatus.Show()
            formOnlineviewerStatus.TopMost = False
            formOnlineviewerStatus.TopMost = True
            ' Toggling TopMost off and on, then showing and activating the form, brings the status
            ' form in front of the browser.
            cIO.ShowWindow(formOnlineviewerStatus.Handle, 1)
            formOnlineviewerStatus.BringToFront()
            formOnlineviewerStatus.Activate()

            'Prüfen, ob laufendes TeamViewer weitergeleitet wurde und beenden
            If cAllgemein.CloseTeamViewerInstances(formOnlineviewerStatus, sTeamViewerFileName) = True Then
                Try
                    Dim proOnlineStart As System.Diagnostics.ProcessStartInfo
                    proOnlineStart = New System.Diagnostics.ProcessStartInfo
                    With proOnlineStart
                        .FileName = sOpenFileTeamViewer
                    End With
                    Dim prgOnlineViewer As System.Diagnostics.Process

                    Dim i2 As Integer
                    Try
                        prgOnlineViewer = System.Diagnostics.Process.Start(proOnlineStart)

                        ' Polls for up to 40 × 500 ms = 20 seconds. The form stops being topmost
                        ' after the sixth poll (3 s), and polling ends early once the viewer
                        ' process exits.
                        For i2 = 1 To 40
                            Threading.Thread.Sleep(500)
                            If i2 > 5 Then formOnlineviewerStatus.TopMost = False
                            If prgOnlineViewer.HasExited = True Then Exit For
                        Next i2
                    Catch
                    End Try
                Catch
                End Try
            End If

            formOnlineviewerStatus.Close()
            formOnlineviewerStatus.Dispose()
        End If

        ' The guard is cleared on every path, including when the executable is missing, so later
        ' calls can try again.
        bTeamViewerIsStarting = False
    End Sub

    Private Sub butAusblenden_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles butAusblenden.Click
        Me.Close()
    End Sub
    Private Sub butBeenden_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butBeenden.Click
        ' bDoNotClose is cleared first, so that CloseApplication goes on to the confirmation
        ' instead of consuming the flag.
        bDoNotClose = False
        CloseApplication()
    End Sub
    Private Sub butOnlineViewer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butOnlineViewer.Click
        ' The window is hidden through the usual close path before the viewer start, which blocks
        ' this thread.
        butAusblenden_Click(Nothing, Nothing)
        StartTeamViewer()
    End Sub
    ''' <summary>
    ''' Copies update_client.exe and update_client_UAC.exe from the update folder to the local INI
    ''' path. A file is copied when it is missing locally or when the update folder copy is newer.
    ''' Copy errors are ignored.
    ''' </summary>
    Private Sub CopyUpdate_EXE()
        Dim sFiles(2) As String
        sFiles(0) = "update_client.exe"
        sFiles(1) = "update_client_UAC.exe"

        If System.IO.Directory.Exists(sUpdatePath) = False Then Exit Sub
        ' The backslash is appended to the sUpdatePath field itself, not to a local copy.
        sUpdatePath &= "\"

        For i As Integer = 0 To 1
            If System.IO.File.Exists(sUpdatePath & sFiles(i)) = True Then
                If System.IO.File.Exists(sLocalINIPath & sFiles(i)) = True Then
                    If System.IO.File.GetLastWriteTime(sUpdatePath & sFiles(i)) > System.IO.File.GetLastWriteTime(sLocalINIPath & sFiles(i)) Then
                        Try
                            System.IO.File.Copy(sUpdatePath & sFiles(i), sLocalINIPath & sFiles(i), True)
                        Catch ex As Exception
                        End Try
                    End If
                Else
                    Try
                        System.IO.File.Copy(sUpdatePath & sFiles(i), sLocalINIPath & sFiles(i), True)
                    Catch ex As Exception
                    End Try
                End If
            End If
        Next i
    End Sub
    ''' <summary>
    ''' An update counts as pending when the update folder holds a usInterfaces.dll newer than the
    ''' installed one, or when update.err exists. The periodic check stops, and the user is asked.
    ''' Yes runs the updater and closes the application. No sets bUpdateAborted, so the prompt comes
    ''' back the next time the window is opened from the tray.
    ''' </summary>
    Private Sub CheckUpdate(ByVal bOnStart As Boolean)
        If System.IO.Directory.Exists(sUpdatePath) = True AndAlso _
           System.IO.File.Exists(sUpdatePath & "\usInterfaces.dll") = True AndAlso _
           (System.IO.File.GetLastWriteTime(sUpdatePath & "\usInterfaces.dll") > System.IO.File.GetLastWriteTime(sAppPath & "usInterfaces.dll") Or _
            System.IO.File.Exists(sAppPath & "update.err") = True) Then
            'Es liegt ein Update vor
            tmrUpdate.Enabled = False
            tmrUpdate.Stop()

            ' Clearing bStart_tmrUpdate keeps InitAfterLogin from re-enabling the timer after an
            ' update was offered.
            bStart_tmrUpdate = False
            bUpdateAborted = False

            Me.TopMost = True
            Me.BringToFront()
            Me.Activate()
            Me.BringToFront()
            If MessageBox.Show(Me, cLanguage.GetLngString(2529, Nothing) & vbNewLine & cLanguage.GetLngString(2530, Nothing), cLanguage.GetLngString(2523, Nothing), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                cAllgemein.StartUpdate = True

                CopyUpdate_EXE()

                Try
                    Diagnostics.Process.Start(sLocalINIPath & "update_client.exe", cAllgemein.StartArguments & "|AUTOMATIC")
                Catch ex As Exception
                    MessageBox.Show(ex.Message, cLanguage.GetLngString(266, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End Try

                CloseApps()
                CloseApp()
            Else
                'No - abort
                bUpdateAborted = True
                ' The timer stays off after a refusal. Only ni_Click asks again.
                Me.TopMost = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sends close requests to the related windows by their titles, with no executable name and
    ''' without the check mode.
    ''' </summary>
    Private Sub CloseApps()
        cAllgemein.CloseProcess("selnoTor Connector 4VX Update-Installation", "", False)
        cAllgemein.CloseProcess("selnoTor Connector 4VX-Einstellungen", "", False)
        cAllgemein.CloseProcess("selnoTor TAPI", "", False)
        cAllgemein.CloseProcess("selnoTor SYNC", "", False)
        cAllgemein.CloseProcess("selnoTor Dokumente", "", False)
    End Sub
    Private Sub tmrUpdate_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrUpdate.Tick
        CheckUpdate(False)
    End Sub
    ''' <summary>
    ''' The tray icon is removed and disposed before End terminates the process immediately, so that
    ''' no stale icon is left in the notification area.
    ''' </summary>
    Private Sub CloseApp()
        Try
            ni.Icon = Nothing
            ni.Visible = False
            ni.Dispose()
        Catch
        End Try

        End
    End Sub
    ''' <summary>
    ''' Minimizing a visible window hides it to the tray. While the window is visible, its state and
    ''' normal-size dimensions are recorded for ni_Click to restore.
    ''' </summary>
    Private Sub frmMain_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If WindowState = FormWindowState.Minimized Then
            If Opacity = 1 Then HideWindow()
        Else
            If Opacity = 1 Then 'Verhindert, dass LastWindowHeight durch Maximierung der Statustextbox beeinflusst wird
                LastWindowState = WindowState
                If WindowState = FormWindowState.Normal Then
                    LastWindowWidth = Me.Width
                    LastWindowHeight = Me.Height
                End If
            End If
        End If
    End Sub
    Private Sub lnkDataPath_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkDataPath.LinkClicked
        Try
            If System.IO.Directory.Exists(cAllgemein.m_DataPath) Then System.Diagnostics.Process.Start(cAllgemein.m_DataPath)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub lnkTempPath_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkTempPath.LinkClicked
        Try
            If System.IO.Directory.Exists(cIO.GetPath.Temp()) Then System.Diagnostics.Process.Start(cIO.GetPath.Temp())
        Catch ex As Exception
        End Try
    End Sub
    Private Sub lnkWebsite_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkWebsite.LinkClicked
        System.Diagnostics.Process.Start("http:\\www.connector-vendor.example")
    End Sub
#Region "ConnectedClient"
    ''' <summary>
    ''' Handles one browser connection on its own background thread. It reads the request,
    ''' classifies it, runs any payload through ProcessData, writes the HTTP response, and closes
    ''' the socket. Status lines go out through its own RefreshStatus event, which TcpListenerMain
    ''' connects to the form's status log.
    ''' </summary>
    Public Class ConnectedClient
        Public Event RefreshStatus(ByVal sStatus As String)

        Private ClientSocket As System.Net.Sockets.TcpClient

        ''' <summary>
        ''' Takes ownership of the accepted socket. The worker thread closes it when done.
        ''' </summary>
        Public Sub StartClient(ByVal inClientSocket As System.Net.Sockets.TcpClient)
            ClientSocket = inClientSocket
            Dim ctThread As Threading.Thread = New Threading.Thread(AddressOf ClientThread)
            ctThread.IsBackground = True
            ctThread.Start()
        End Sub
        ''' <summary>
        ''' Reads the request in chunks into a 1025-byte buffer until no more data is waiting,
        ''' decodes it as ASCII, and builds the reply. Every error is swallowed, in which case no
        ''' response is written, but the socket is still closed.
        ''' </summary>
        Private Sub ClientThread()
            Dim stream As System.Net.Sockets.NetworkStream
            Dim request(0 To 1024) As Byte
            Dim dataToSend As String

            Dim sProcessData As String = ""

            Dim sFileNotExists As String = ""
            Dim sTheId As String = ""
            Dim sAllRead As String = ""
            Dim sSingleRead As String = ""


            Dim numberOfBytesRead As Integer
            Dim responseBytes() As Byte

            Dim uwiAnswer As UWI_Answer

            Try
                stream = ClientSocket.GetStream()

                'Read gesamter Befehl
                Do
                    ' Reading stops as soon as DataAvailable is false. Each chunk is trimmed
                    ' before it is appended.
                    numberOfBytesRead = stream.Read(request, 0, request.Length)
                    sSingleRead = System.Text.Encoding.ASCII.GetString(request, 0, numberOfBytesRead)
                    sAllRead &= sSingleRead.Trim
                Loop While stream.DataAvailable

                If sAllRead <> "" Then
                    sProcessData = ""
                    sFileNotExists = ""
                    sTheId = ""
                    uwiAnswer = UWI_Answer.NONE

                    'Es handelt sich um eine selnoTor-Webabfrage
                    Dim UwiType As UWI_Type = GetInputType(sAllRead, sProcessData)

                    ' ProcessData runs only when a payload was extracted. USVERSION requests also
                    ' pass their version text through it, and they report OK only if that text
                    ' happens to decode to a handled action.
                    If sProcessData <> "" Then
                        If ProcessData(sProcessData, sFileNotExists, sTheId) = True Then uwiAnswer = UWI_Answer.OK Else uwiAnswer = UWI_Answer.FAILED
                    End If

                    dataToSend = GetDataToSend(UwiType, uwiAnswer, sFileNotExists, sTheId)

                    ' The response is fully sent and the stream closed before anything is logged,
                    ' so status output never delays the browser.
                    If dataToSend <> "" Then
                        responseBytes = System.Text.Encoding.ASCII.GetBytes(dataToSend)
                        stream.Write(responseBytes, 0, responseBytes.Length)
                        stream.Flush()
                        stream.Close()

                        '#########################################################################
                        Select Case UwiType
                            Case UWI_Type.HTML
                                RaiseEvent RefreshStatus("gesendet: HTML")

                            Case UWI_Type.JS
                                RaiseEvent RefreshStatus("gesendet: JS")

                            Case UWI_Type.PROCESS
                                If uwiAnswer = UWI_Answer.OK Then
                                    RaiseEvent RefreshStatus("gesendet: PROCESS ...ok")
                                Else
                                    RaiseEvent RefreshStatus("gesendet: PROCESS ...failed")
                                End If

                            Case UWI_Type.PROCESSJS
                                If uwiAnswer = UWI_Answer.OK Then
                                    RaiseEvent RefreshStatus("gesendet: PROCESSJS ...ok")
                                Else
                                    RaiseEvent RefreshStatus("gesendet: PROCESSJS ...failed")
                                End If

                            Case UWI_Type.USVERSION
                                If uwiAnswer = UWI_Answer.OK Then
                                    RaiseEvent RefreshStatus("gesendet: USVERSION ...ok")
                                End If

                            Case UWI_Type.USVERSIONJS
                                If uwiAnswer = UWI_Answer.OK Then
                                    RaiseEvent RefreshStatus("gesendet: USVERSIONJS ...ok")
                                End If

                            Case UWI_Type.UNDEFINED
                                RaiseEvent RefreshStatus("gesendet: UNDEFINED")

                            Case UWI_Type.VERSION
                                RaiseEvent RefreshStatus("gesendet (Connector-Version): " & ConnectorVersion.ToString)
                        End Select
                        '#########################################################################
                    End If
                End If
            Catch ex As Exception
            End Try

            ' Closing the stream a second time after a successful send has no effect. This block
            ' matters mostly when an exception skipped the send.
            Try
                If Not stream Is Nothing Then
                    stream.Close()
                    stream = Nothing
                End If
            Catch ex As Exception
            End Try

            Try
                If Not ClientSocket Is Nothing Then
                    ClientSocket.Close()
                    ClientSocket = Nothing
                End If
            Catch ex As Exception
            End Try

            ' Logged after every connection, whether or not the request succeeded.
            RaiseEvent RefreshStatus("warte auf Datenempfang...")
        End Sub
    End Class
#End Region
End Class
