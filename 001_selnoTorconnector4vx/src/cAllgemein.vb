Public Class cAllgemein
    'Sprache (0: Spalte S001), Statusprotokoll, Zeichen für das Beenden über WM_SETTEXT
    Public Shared LanguageID As Integer = 0
    Public Shared bShowStatus As Boolean = False
    Public Shared sWindowsTextCharToCheck As String = ""
    Public Shared StartUpdate As Boolean = False

    'Datenpfad aus ustrich.ini, nur gesetzt, wenn er innerhalb von ConTimeOut Sekunden erreichbar ist
    Public Shared m_DataPath As String = ""
    Private Shared sDataPathSetting As String = ""
    Private Shared iConTimeOut As Integer = 0

    Private Const WM_SETTEXT As Integer = &HC
    Private Declare Auto Function SendMessage Lib "user32" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer

    Public Shared Function GetVersion() As String
        Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString
    End Function

    'Argumente, mit denen das Programm gestartet wurde
    Public Shared ReadOnly Property StartArguments() As String
        Get
            Dim sArgs() As String = Environment.GetCommandLineArgs()
            Return String.Join(" ", sArgs, 1, sArgs.Length - 1)
        End Get
    End Property

    ''' <summary>
    ''' bAll = True liest den Datenpfad aus der ustrich.ini, False prüft nur den bekannten Pfad.
    ''' </summary>
    Public Shared Sub ReadSettings(ByVal bAll As Boolean)
        If bAll = True Then
            Dim sIniFile As String = cSettings.GetAppDataPath() & "ustrich.ini"
            Dim sLastIniFile As String = cSettings.sINI_File

            sDataPathSetting = ""
            iConTimeOut = 0
            If System.IO.File.Exists(sIniFile) Then
                cSettings.sINI_File = sIniFile
                sDataPathSetting = cSettings.GetIniItem("DataPath", "Path")
                iConTimeOut = CType(Fix(Val(cSettings.GetIniItem("ConTimeOut", "System"))), Integer)
                cSettings.sINI_File = sLastIniFile
            End If
        End If

        m_DataPath = ""
        If sDataPathSetting <> "" Then
            'Netzwerkpfade können hängen: Prüfung in eigenem Thread, höchstens ConTimeOut Sekunden
            Dim bExists As Boolean = False
            Dim thCheck As New Threading.Thread(Sub() bExists = System.IO.Directory.Exists(sDataPathSetting))
            thCheck.IsBackground = True
            thCheck.Start()
            If iConTimeOut > 0 Then thCheck.Join(iConTimeOut * 1000) Else thCheck.Join()

            If bExists = True Then m_DataPath = sDataPathSetting
        End If
        cIO.m_DataPath = m_DataPath
    End Sub

    ''' <summary>
    ''' Sucht ein laufendes Programm über den Titel seines Hauptfensters (und den Exe-Namen, wenn angegeben).
    ''' bCheckOnly = False bittet es über WM_SETTEXT mit sWindowsTextCharToCheck, sich zu beenden.
    ''' </summary>
    Public Shared Function CloseProcess(ByVal sWindowTitle As String, ByVal sExeName As String, ByVal bCheckOnly As Boolean) As Boolean
        Dim bFound As Boolean = False
        Dim oProcesses() As Process

        If sExeName = "" Then
            oProcesses = Process.GetProcesses()
        Else
            oProcesses = Process.GetProcessesByName(System.IO.Path.GetFileNameWithoutExtension(sExeName))
        End If

        For Each oProcess As Process In oProcesses
            Try
                If oProcess.MainWindowTitle = sWindowTitle Then
                    bFound = True
                    If bCheckOnly = False Then SendMessage(oProcess.MainWindowHandle, WM_SETTEXT, 0, sWindowsTextCharToCheck)
                End If
            Catch
            End Try
        Next

        Return bFound
    End Function

    'Beendet die laufenden Prozesse der Exe (bCheckOnly: nur prüfen)
    Public Shared Function KillProcess(ByVal sExeName As String, ByVal bCheckOnly As Boolean) As Boolean
        Dim oProcesses() As Process = Process.GetProcessesByName(System.IO.Path.GetFileNameWithoutExtension(sExeName))

        If bCheckOnly = False Then
            For Each oProcess As Process In oProcesses
                Try : oProcess.Kill() : oProcess.WaitForExit(5000) : Catch : End Try
            Next
        End If

        Return oProcesses.Length > 0
    End Function

    ''' <summary>
    ''' Beendet laufende Instanzen des Online-Viewers. True, wenn keine mehr läuft.
    ''' </summary>
    Public Shared Function CloseTeamViewerInstances(ByVal frm As frmOnlineViewerStatus, ByVal sFileName As String) As Boolean
        If KillProcess(sFileName, True) = False Then Return True

        frm.lblStatus.Text = "Laufender Online-Viewer wird beendet..."
        frm.lblStatus.Refresh()
        KillProcess(sFileName, False)

        Return KillProcess(sFileName, True) = False
    End Function
End Class
